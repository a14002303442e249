CREATE TABLE dbo.NT_ExtrctAttorDetails (AttornyDetailID serial PRIMARY KEY, ExtractID int, ExtractDetailID int, HolderName varchar(500), BIChecked smallint, Area numeric(18,4), RegNo varchar(100),
  ProposalID int, GivenByName varchar(500));
