CREATE TABLE dbo.NT_StructuralStability (ProposalID int, ReportDate timestamp);
