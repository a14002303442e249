CREATE TABLE dbo.BP_ProposalMessages (ProposalID int, MessageID int);
