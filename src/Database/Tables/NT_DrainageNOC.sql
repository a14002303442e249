CREATE TABLE dbo.NT_DrainageNOC (ProposalID int, DrainageNOCDate timestamp);
