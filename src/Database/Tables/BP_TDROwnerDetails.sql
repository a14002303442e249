CREATE TABLE dbo.BP_TDROwnerDetails (OwnerGroupID serial PRIMARY KEY, ProposalID int, OwnerNames varchar(1000), OwnerAddress varchar(1000),
  TotalArea numeric(18,4), ParentID int, TransferArea numeric(18,4), DCRNO varchar(50), ApplicationType int, DRCType int, DRCZone int,
  FirmId int);
