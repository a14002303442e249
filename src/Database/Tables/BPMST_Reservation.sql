CREATE TABLE dbo.BPMST_Reservation (Id serial PRIMARY KEY, ResShortName varchar(50), Reservation_Name varchar(200));
