CREATE TABLE dbo.B_SancUnitStruct (ID serial PRIMARY KEY, ParentUnitID int, ProjectID int, UnitCode varchar(100), UnitName varchar(200),
  UnitType int, SRCClass int, SRCType int, SRCSubType int, Code varchar(100), Status int);
