CREATE TABLE dbo.Person_RateCard (Id serial PRIMARY KEY, PersonID int, Rate numeric(18,4), ValidFrom timestamp, ValidTo timestamp);
