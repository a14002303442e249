CREATE TABLE dbo.BP_ColonyRateMaster (CrId serial PRIMARY KEY, ColonyId int, LandUse int, Rate numeric(18,4), ChallanType int);
