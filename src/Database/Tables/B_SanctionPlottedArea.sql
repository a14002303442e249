CREATE TABLE dbo.B_SanctionPlottedArea (INDPlotID serial PRIMARY KEY, SancPlotID int, Area numeric(18,4), Width numeric(18,4),
  Depth numeric(18,4), AbutRoad varchar(200), Landuse int, PworkName varchar(200), BldgName varchar(200), INDPlotNo int,
  PlotCode varchar(100), GrossPlotArea numeric(18,4), NetPlotArea numeric(18,4));
