CREATE TABLE dbo.NT_TenementNOC (TenementNOCID serial PRIMARY KEY, ProposalID int, IsNOCGivenAllTenements smallint, TenementNOCDate timestamp,
  TenementNOCRemarks varchar(1000));
