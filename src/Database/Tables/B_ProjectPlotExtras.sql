CREATE TABLE dbo.B_ProjectPlotExtras (ID serial PRIMARY KEY, PlotID int, IsPlotUnderReservation int, NameofReservation varchar(500),
  ReservationType varchar(200), ReservationArea varchar(100), IsReservationBoundTallies int, IsPlotNotInPossesion int,
  IsPhysicallyTally int, IsPlotBoundriesTally int, NoOfTreesOnSite int, NoOfTreesAffected int, IsAnyExistingStructure int,
  NoOfExistingStructures int, IsStructAreaTalliesDrwg int, StructuresDemolished varchar(500), IsHighTensionLocMatchDrwg int,
  IsDrwgTallyDPRemark int, IsOccupantTenentsTallies int, IsTreesShownCorrectly int, IsReqRoadFrmCenterOfLane int,
  NoOfRccColumn int, SizeofFootingforColumn numeric(18,4), SizeofFootingforBasement numeric(18,4), IsPropHeritage smallint,
  HeritageRemarks varchar(1000), IsPropForest smallint, ForestFull varchar(100), ForestPart varchar(100), IsPropKharland smallint,
  IsKharlandFull varchar(100), IsKharlandPart varchar(100), IsReservationAreaTally int, IsProposedChangeInFlowNalla int,
  IsPropTaxDocSubmitted int, IsPlotPartlyInReservation int, IsShiftingOfreservationReq int, RearSide numeric(18,4));
