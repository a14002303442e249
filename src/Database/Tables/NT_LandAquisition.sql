CREATE TABLE dbo.NT_LandAquisition (LandAcqID serial PRIMARY KEY, ProposalID int, RoadWideningMap smallint, ReservationMap smallint,
  OutwardNo varchar(100), AcqDate timestamp, IsAffectedRoadWidening smallint, RoadWdnOutwardNo varchar(100), RoadWdnOutwardDate timestamp,
  IsAffectedResrv smallint, ResrvOutwardNo varchar(100), ResrvOutwardDate timestamp, IsAcqInitiated smallint, AcqArea numeric(18,4),
  PurposeAcqProceed varchar(500), AcqProceedDate timestamp, GBStandingResoNo varchar(100), ResolutionDate timestamp, PresentStage varchar(500),
  AwardNo varchar(100), CompensationGiven varchar(500), PossesionOfLand varchar(500), IsLORRETORNameAdded smallint, LandAcqRemarks varchar(1000),
  AwardDate timestamp, MonumentDistance numeric(18,4), bounderyWall numeric(18,4), MaxHieght numeric(18,4), MonumentLimit varchar(200),
  StateName varchar(100), ProximityStatus varchar(200), Status varchar(100), ResponseTime timestamp, Remarks varchar(1000),
  NocFileUrl varchar(1000), NodeId int, BuildingActivity varchar(500), NoOfStory varchar(50), CommencementDate timestamp,
  Duration varchar(100), BuildingHtWithWST numeric(18,4), BuildingHtWithoutWST numeric(18,4), BasementDetails varchar(1000));
