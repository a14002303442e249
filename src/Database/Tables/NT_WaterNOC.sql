CREATE TABLE dbo.NT_WaterNOC (ProposalID int, WaterNOCDate timestamp);
