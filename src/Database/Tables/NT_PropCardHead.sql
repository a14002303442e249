CREATE TABLE dbo.NT_PropCardHead (CardID serial PRIMARY KEY, ProposalID int, CardCount int, CardRemarks varchar(4000));
