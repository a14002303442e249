CREATE TABLE dbo.BPTMC_BuildingDetails (BuildingID serial PRIMARY KEY, BuildingHeadID bigint, BuildingName varchar(500),
  BuildingUse varchar(200), BuildingSubUse varchar(200), BuildingType varchar(200), BedsSeatingCapacity int, BuildingHeight numeric(18,4),
  BuildingFloors int, Description varchar(4000), Front numeric(18,4), Rear numeric(18,4), Side1 numeric(18,4), Side2 numeric(18,4));
