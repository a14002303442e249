CREATE TABLE dbo.BP_Proposal_AnnexureA1 (ProposalID int);
