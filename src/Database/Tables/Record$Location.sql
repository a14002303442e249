CREATE TABLE dbo.Record$Location (LocationID serial PRIMARY KEY, ParentLocationId int, OfficeCode varchar(50),
  LocationFlag int, category int, LocationShortName varchar(50), LocationName varchar(200), LocNumber varchar(50),
  LocationType int);
