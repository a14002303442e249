CREATE TABLE dbo.NT_TitleSearchReport (ProposalID int, ReportDate timestamp);
