-- BP_ColonyPlots.SavePlotHistory inserts with no column list (INSERT INTO ... SELECT), which SQL Server
-- matches to the columns after the identity. PostgreSQL matches the first columns, so here the key ID
-- comes LAST and the other columns follow the order of that SELECT.
CREATE TABLE dbo.BP_Colony_PlotsHistory (PlotId int, ColonyID int, PlotName varchar(200), FloorAreaRatio int,
  FAR numeric(18,4), BuiltupArea numeric(18,4), Rear numeric(18,4), Side1 numeric(18,4), Side2 numeric(18,4),
  GroundCoverage numeric(18,4), HeightOfbuildings numeric(18,4), AreaOfRoad numeric(18,4), GroundArea numeric(18,4),
  AmenityArea numeric(18,4), LandUse int, MeansofAccess numeric(18,4), NetPlotArea numeric(18,4),
  ExistingBuiltUpArea numeric(18,4), LandSubUse int, PlotType int, VerifiedFlag smallint, VerifiedOn timestamp,
  VerifiedByID int, ActivePlot int, IsTypeDesignPlot int, IsAdditionalParkingCheckReq smallint, IsStaircaseChkreq smallint,
  PlotSantioned int, IsPlotCheckByArea int, IsIrregularPlot int, PlotStatus int, IsApprovedPlot smallint,
  ApprovedBy int, ApprovedByName varchar(200), UpdatedOn timestamp, NarmadaRate numeric(18,4), EwsLig varchar(50),
  PlotDepth numeric(18,4), PlotWidth numeric(18,4), GrossPlotArea numeric(18,4), FrontageArea numeric(18,4),
  Controlled_Area numeric(18,4), Mortgaged int, PlotZone varchar(50), IsMixedUseAllowed smallint, PlotRoadId int,
  CreatedBy int, ModifiedBy int, VerifiedByName varchar(200), Remarks varchar(1000), UniqueNo varchar(50),
  LPNO varchar(50), RSNO varchar(50), WardNo varchar(50), NTSNo varchar(50), PlotCreationDate timestamp,
  PlotModifedDate timestamp, BlockNo varchar(50), ID serial PRIMARY KEY);
