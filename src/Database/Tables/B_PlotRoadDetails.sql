CREATE TABLE dbo.B_PlotRoadDetails (Id serial PRIMARY KEY, RoadName varchar(200), RoadWidth numeric(18,4), Area varchar(200),
  RoadType varchar(100), RoadCode varchar(100), RoadFlag int);
