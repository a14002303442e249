CREATE TABLE dbo.B_SanctionUnitRooms (RmID serial PRIMARY KEY, UnitID int, RmGroup int, RmName varchar(200), RmArea numeric(18,4),
  RmWidth numeric(18,4), RmDepth numeric(18,4), RmVentilationArea numeric(18,4));
