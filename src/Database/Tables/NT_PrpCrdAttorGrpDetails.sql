CREATE TABLE dbo.NT_PrpCrdAttorGrpDetails (CardID int, CardDetailID int, ProposalID int, OwnerIDs varchar(500), BIChecked smallint);
