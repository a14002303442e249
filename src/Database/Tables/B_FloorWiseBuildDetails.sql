CREATE TABLE dbo.B_FloorWiseBuildDetails (Id serial PRIMARY KEY, ProposalId bigint, FloorName varchar(200), BuildingName varchar(500),
  FloorBUArea numeric(18,4), FloorFSI numeric(18,4));
