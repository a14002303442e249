CREATE TABLE dbo.NT_JointChiefNOC (JCFireNOCID serial PRIMARY KEY, ProposalID int, OutwardNo varchar(100), JCFireNOCDate timestamp,
  JCFireNOCRemarks varchar(1000));
