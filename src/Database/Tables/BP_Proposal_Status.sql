CREATE TABLE dbo.BP_Proposal_Status (ProposalID int PRIMARY KEY);
