CREATE TABLE dbo.BP_Proposal_AnnexureA2 (ID serial PRIMARY KEY, ProposalId int, ProposalFloorArea numeric(18,4));
