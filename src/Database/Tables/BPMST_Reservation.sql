CREATE TABLE dbo.BPMST_Reservation (Id serial PRIMARY KEY, ResShortName varchar(50));
