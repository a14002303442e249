CREATE TABLE dbo.NT_PrpCrdOwnerGrpDetails (GroupDetailID serial PRIMARY KEY, CardID int, CardDetailID int, ProposalID int, OwnerIDs varchar(500), DEChecked smallint, GroupArea numeric(18,4));
