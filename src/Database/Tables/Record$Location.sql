CREATE TABLE dbo.Record$Location (LocationID serial PRIMARY KEY, ParentLocationId int, OfficeCode varchar(50), LocationFlag int, category int,
  LocationName varchar(200));
