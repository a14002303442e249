CREATE TABLE dbo.NT_ExtrctOwnerDetails (OwnerDetailID serial PRIMARY KEY, ExtractID int, ExtractDetailID int, ProposalID int,
  OwnerName varchar(500), IsProposer smallint, IndivisualArea numeric(18,4), OwnerGroupNo varchar(50), OwnerGroupStatus int,
  Encumbrances varchar(500), EncumbranceDetails varchar(4000), BIChecked smallint, ULCStatus int);
