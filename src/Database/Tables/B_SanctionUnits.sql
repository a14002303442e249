CREATE TABLE dbo.B_SanctionUnits (UnitId serial PRIMARY KEY, FloorId int, UnitNo varchar(100), Name varchar(200), Type int,
  Carpet_Area numeric(18,4), DeleteStatus smallint, CertificateId int, UnitDetails varchar(500), IsUnitExists smallint,
  EntityType int, UnitBUA numeric(18,4), UnitType int);
