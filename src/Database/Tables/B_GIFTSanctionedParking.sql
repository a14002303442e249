CREATE TABLE dbo.B_GIFTSanctionedParking (ParkingId serial PRIMARY KEY, BuildingId int, TotalBUArea numeric(18,4),
  Park_ReqArea numeric(18,4), Park_ReqNo int, Car_Percent numeric(18,4), TW_Percent numeric(18,4), Basement_PropNo int,
  MLP_PropNo int);
