CREATE TABLE dbo.NT_DevelopmentZoneDetails (ZoneMapDetailID serial PRIMARY KEY, ZoneMapID int, OutwardNo varchar(100),
  OutwardDate timestamp, RoadWideningEffect smallint, ZoneDetails varchar(1000), ZoneMapDetails varchar(1000));
