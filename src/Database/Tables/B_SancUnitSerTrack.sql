CREATE TABLE dbo.B_SancUnitSerTrack (ID serial PRIMARY KEY, UnitID int, SERClass int, SRCType int, SRCSubType int, SerRefID int,
  SerStatus int);
