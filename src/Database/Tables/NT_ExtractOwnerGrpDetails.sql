CREATE TABLE dbo.NT_ExtractOwnerGrpDetails (GroupDetailID serial PRIMARY KEY, ExtractID int, ExtractDetailID int, OwnerIDs varchar(500), DEChecked smallint, GroupArea numeric(18,4), ProposalID int);
