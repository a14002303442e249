CREATE TABLE dbo.BP_TDRSurveyReport (SurveyID serial PRIMARY KEY, StageID int, RecordRightAttachID int, PossessionReceiptAttachID int,
  TILRJMPlanAttachID int, PhotographAttachID int, OwnerName varchar(500), ApplicantName varchar(500), AppReservation varchar(200),
  AreaTransfer numeric(18,4), ZoneType int, DetailsofLand varchar(1000), PossesionReceiptNo varchar(50), FSICredit numeric(18,4),
  ULCOrderNo varchar(50), IsCompoundWallGate smallint, CompoundWallRemarks varchar(500), IsInfoBoardDispaly smallint, IsPlotLevel smallint,
  IsPlotLevelRemarks varchar(500), JointMeasureDate timestamp, PublicDate timestamp, ClearanceDate timestamp, CreatedByPostID int,
  CreatedOn timestamp, ProposalID int, GovernmentIssueNo varchar(200));
