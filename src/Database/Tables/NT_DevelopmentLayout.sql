CREATE TABLE dbo.NT_DevelopmentLayout (DevLayoutID serial PRIMARY KEY, ProposalID int, DevLayoutDate timestamp, OutwardNo varchar(100),
  DevLayoutRemarks varchar(1000));
