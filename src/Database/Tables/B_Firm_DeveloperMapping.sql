CREATE TABLE dbo.B_Firm_DeveloperMapping (Id serial PRIMARY KEY, FirmId int, DeveloperId int, Status smallint);
