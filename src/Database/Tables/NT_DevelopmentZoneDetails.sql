CREATE TABLE dbo.NT_DevelopmentZoneDetails (ZoneMapID int, OutwardNo varchar(100));
