CREATE TABLE dbo.ELLANO_PlotDetails (ProposalID int, AreaZone varchar(100), Generating_TDR_Zone varchar(100),
  Receiving_TDR_Zone varchar(100), NoOfRccColumn bigint, ProposalCategory varchar(100), LocationType varchar(100),
  North varchar(200), North_Value varchar(200), South varchar(200), South_Value varchar(200), West varchar(200),
  West_Value varchar(200), East varchar(200), East_Value varchar(200), IndexValue numeric(18,4), ReadyRecValue numeric(18,4),
  SizeofFootingforColumn numeric(18,4), SizeofFootingforBasement numeric(18,4));
