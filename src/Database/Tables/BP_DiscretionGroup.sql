CREATE TABLE dbo.BP_DiscretionGroup (ID serial PRIMARY KEY, ProposalId int, Version int, DiscretionDate timestamp);
