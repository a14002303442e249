CREATE TABLE dbo.NT_ExtractHead (ExtractID serial PRIMARY KEY, ProposalID int, UtaraCount int, ExtractRemarks varchar(4000));
