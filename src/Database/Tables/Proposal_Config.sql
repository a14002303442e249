CREATE TABLE dbo.Proposal_Config (ConfigID serial PRIMARY KEY, Prefix varchar(50), CurrentIncount bigint, LocId int, Type int, FromDate timestamp, ToDate timestamp, DeptID int);
