CREATE TABLE dbo.B_ProjectBuildingFloors (FloorId serial PRIMARY KEY, BuildingId int, FloorName varchar(200), FloorUse int,
  FloorSubUse bigint, FloorHeight numeric(18,4), Residential_Area numeric(18,4), Commercial_Area numeric(18,4),
  Industrial_Area numeric(18,4), Special_Area numeric(18,4), TotalSlabArea numeric(18,4), ParkingArea numeric(18,4),
  ServiceArea numeric(18,4), ResiGrdNo varchar(50), CommGrdNo varchar(50), OthGrdNo varchar(50), ResiUppNo varchar(50),
  CommUppNo varchar(50), OthUppdNo varchar(50), ResiParkNo varchar(50), CommParkNo varchar(50), OthParkNo varchar(50),
  ResiUppArea numeric(18,4), CommUppArea numeric(18,4), OthUppdArea numeric(18,4), ResiParkArea numeric(18,4),
  CommParkArea numeric(18,4), OthParkArea numeric(18,4));
