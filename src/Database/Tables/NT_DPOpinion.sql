CREATE TABLE dbo.NT_DPOpinion (ProposalID int, IsDevZonigMap int);
