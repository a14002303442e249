CREATE TABLE dbo.Mst_Post (ID serial PRIMARY KEY, PostName varchar(200));
