CREATE TABLE dbo.Record$Location (LocationId serial PRIMARY KEY, ParentLocationId int, OfficeCode varchar(50));
