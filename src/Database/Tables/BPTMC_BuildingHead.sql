CREATE TABLE dbo.BPTMC_BuildingHead (BuildingHeadID serial PRIMARY KEY, ProposalID bigint, CreatedOn timestamp, LastModified timestamp,
  AreaZone varchar(200), NoOfBuldings int, IsViciAerodromes int, DistanceFromAerodromes numeric(18,4), IsViciBibiKaMaqbara int);
