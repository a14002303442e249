CREATE TABLE dbo.NT_PrpCrdAttorDetails (AttornyDetailID serial PRIMARY KEY, CardID int, CardDetailID int, HolderName varchar(500), BIChecked smallint, Area numeric(18,4), RegNo varchar(100),
  ProposalID int, GivenByName varchar(500));
