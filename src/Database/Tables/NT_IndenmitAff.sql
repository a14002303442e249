CREATE TABLE dbo.NT_IndenmitAff (IndenmityID serial PRIMARY KEY, ULCID int, OwnerID int, OwnerName varchar(500), AffNotarized int, AffNotarizedDate timestamp,
  AffArea numeric(18,4), IndNotarized int, IndNotarizedDate timestamp, IndArea numeric(18,4), BICheck int);
