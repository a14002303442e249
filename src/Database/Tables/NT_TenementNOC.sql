CREATE TABLE dbo.NT_TenementNOC (ProposalID int, IsNOCGivenAllTenements smallint);
