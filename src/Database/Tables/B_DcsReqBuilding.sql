CREATE TABLE dbo.B_DcsReqBuilding (Id serial PRIMARY KEY, ProposalID bigint, BuArea numeric(18,4), CoolingArea numeric(18,4),
  CoolingVolume numeric(18,4), VentiltionVolume numeric(18,4), TotlRequirement numeric(18,4));
