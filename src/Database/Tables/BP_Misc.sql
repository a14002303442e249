CREATE TABLE dbo.BP_Misc (ID serial PRIMARY KEY, Description varchar(500), OrgID int, Code varchar(100));
