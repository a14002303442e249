CREATE TABLE dbo.B_ProjectBuildings (BuildingId serial PRIMARY KEY, PlotId int, ProposalId int, BuildingDetailName varchar(500),
  BuildingName varchar(500), BuildingUse int, BuildingSubUse bigint, BuildingType int, SeatingCapacity numeric(18,4),
  Margin_Front numeric(18,4), Margin_Rear numeric(18,4), Margin_Side1 numeric(18,4), Margin_Side2 numeric(18,4),
  BuildingHeight numeric(18,4), NoofFloors bigint, BasementArea numeric(18,4), RequiredParking numeric(18,4), GiftParking numeric(18,4),
  PermissibleBasement numeric(18,4), RefugeFloorLevel numeric(18,4), FireConnection numeric(18,4), WalkWayConnection numeric(18,4),
  PorchProjection numeric(18,4), BuiltUpArea numeric(18,4), TerraceArea numeric(18,4), NoOfWCs int, BuildingStructure int,
  NoOfCellar_Floor int, NoOfStilt_Floor int, NoOfGround_Floor int, NoOfMezzanine_Floor int, NoOfUpper_Floor int,
  BuildHeightWithParking numeric(18,4), BuildHeightWithGroundLevel numeric(18,4), ParentId int, AreaZone int, BuildingCategory int);
