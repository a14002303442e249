CREATE TABLE dbo.B_UtilityStatementBuilding (Id serial PRIMARY KEY, ProposalID bigint, BuArea numeric(18,4), FireWater numeric(18,4),
  PotableWater numeric(18,4), FlushingWater numeric(18,4), TotalSewerageGen numeric(18,4), Ewaste numeric(18,4),
  OrganicWaste numeric(18,4), InertWaste numeric(18,4), RecyclableWast numeric(18,4));
