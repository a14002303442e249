CREATE TABLE dbo.Mst_Circular (Id serial PRIMARY KEY, CircularDesc varchar(500), CircularDate timestamp, FileName varchar(200),
  PhysicalPath varchar(500), Type int);
