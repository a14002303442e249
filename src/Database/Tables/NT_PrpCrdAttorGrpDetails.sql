CREATE TABLE dbo.NT_PrpCrdAttorGrpDetails (GroupDetailID serial PRIMARY KEY, CardID int, CardDetailID int, ProposalID int, OwnerIDs varchar(500), BIChecked smallint,
  GroupNo int, PAHSigned smallint);
