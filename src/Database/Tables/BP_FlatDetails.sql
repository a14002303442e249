CREATE TABLE dbo.BP_FlatDetails (FlatID serial PRIMARY KEY, ProposalID bigint, BuildingName varchar(500), FloorName varchar(200),
  FlatNo varchar(100), ProposedArea numeric(18,4), CarpetArea numeric(18,4), BuildUpArea numeric(18,4), BalconyArea numeric(18,4),
  Flag smallint, FlatType smallint, CertificateID bigint, TerraceArea numeric(18,4), UnitID int);
