CREATE TABLE dbo.NT_DrainageNOC (DrainageNOCID serial PRIMARY KEY, ProposalID int, DrainageNOCDate timestamp, OutwardNo varchar(100),
  IsBasement smallint, DrainageNOCRemarks varchar(1000));
