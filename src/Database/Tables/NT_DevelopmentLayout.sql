CREATE TABLE dbo.NT_DevelopmentLayout (ProposalID int, DevLayoutDate timestamp);
