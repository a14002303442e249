CREATE TABLE dbo.B_SanctionFloors (FloorId serial PRIMARY KEY, BuildingId int, FloorName varchar(200), SlabArea numeric(18,4),
  FloorHeight numeric(18,4), NoOfUnits int, DeleteStatus smallint, BuildingUseId int, ACTUALPROPFSIAREA numeric(18,4),
  EXISTINGFSIAREA numeric(18,4), FLOORBUA numeric(18,4), IND_BAL_AREA varchar(500), FloorType int, FloorUse int,
  FloorSequenceId int, FloorParking numeric(18,4), IsFloorExists smallint, ComnStairWidth numeric(18,4),
  FireStairWidth numeric(18,4), RESIDENDIAL_RCC numeric(18,4), COMMERCIAL_RCC numeric(18,4), INDUSTRIAL_RCC numeric(18,4),
  SPECIAL_RCC numeric(18,4), ExistingBUA numeric(18,4), PrevSanctionFSIArea numeric(18,4));
