CREATE TABLE dbo.NT_TPOpinion (ProposalID int, TPOpinionDate timestamp);
