CREATE TABLE dbo.LocationMapping (Id serial PRIMARY KEY, CategoryId int, LocationId int, LocMapId int);
