CREATE TABLE dbo.NT_WaterYieldReport (ProposalID int, ReportDate timestamp);
