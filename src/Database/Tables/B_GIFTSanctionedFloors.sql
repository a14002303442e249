CREATE TABLE dbo.B_GIFTSanctionedFloors (FloorId serial PRIMARY KEY, BuildingId int, FloorName varchar(200), ComArea numeric(18,4),
  ResiArea numeric(18,4), InstArea numeric(18,4), TotalBUArea numeric(18,4), DeductArea numeric(18,4), ServiceArea numeric(18,4));
