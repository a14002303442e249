CREATE TABLE dbo.Record$Location (LocationID serial PRIMARY KEY, LocationFlag int, category int);
