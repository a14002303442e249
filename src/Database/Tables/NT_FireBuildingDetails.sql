CREATE TABLE dbo.NT_FireBuildingDetails (ID serial PRIMARY KEY, ProposalId int, BuildingNo varchar(100), Height numeric(18,4),
  BuiltupArea numeric(18,4), NoOfFloors int, OccType varchar(200), BuildingUse int, BuildingName varchar(200), FloorName varchar(200),
  Rate numeric(18,4), Amount numeric(18,4), Remarks varchar(1000));
