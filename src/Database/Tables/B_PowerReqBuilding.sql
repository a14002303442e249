CREATE TABLE dbo.B_PowerReqBuilding (Id serial PRIMARY KEY, ProposalID bigint, LightLoad numeric(18,4), PowerLoad numeric(18,4),
  WaterpumpLoad numeric(18,4), LiftescLoad numeric(18,4), VentillationcoLoad numeric(18,4), MiscpowerReq numeric(18,4),
  TotalpowerReq numeric(18,4), CarpetArea numeric(18,4), BuiltUpArea numeric(18,4));
