CREATE TABLE dbo.Designation (DesignationID serial PRIMARY KEY, DesignationName varchar(200));
