CREATE TABLE dbo.BP_ColonyMaster (ColonyID serial PRIMARY KEY, ColonyName varchar(200), NoOfPlots int, ColonyType int,
  CreatedOn timestamp, AttachmentPath varchar(500), AttachFileName varchar(200), WardId int, IsLegalType int,
  VerifiedFlag smallint, VerifiedOn timestamp, VerifiedByID int, IsApproved smallint, ColonyStatus smallint,
  IsDraftStatus smallint, OfficeCode varchar(50), IsSpecialFlow int, CreatedBy int, ModifiedBy int, PreWardId int,
  LPNO varchar(50), RSNO varchar(50), WardNo varchar(50), BlockNo varchar(50), NTSNo varchar(50), OrgID int,
  ColonySubType int, VerifiedByName varchar(200), ModifiedByName varchar(200));
