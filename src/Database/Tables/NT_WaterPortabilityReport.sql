CREATE TABLE dbo.NT_WaterPortabilityReport (ProposalID int, ReportDate timestamp);
