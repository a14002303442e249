CREATE TABLE dbo.ELLANO_TemplateProposals (ProposalID serial PRIMARY KEY, DocID int, BCPNO varchar(50), TempNo varchar(50),
  InwardDate timestamp, ArchitectID int, ReservationID int, PlotNo varchar(50), CaseType varchar(10), RevNo varchar(50),
  FinalPlotNo varchar(50), HissaNo varchar(50), CTSNo varchar(50), TikaNo varchar(50), GutNo varchar(50),
  OwnerFName varchar(100), OwnerMName varchar(100), OwnerLName varchar(100), PahFName varchar(100), PahMName varchar(100),
  PahLName varchar(100), ArchitectTypeName varchar(200), OwnerAddrress varchar(500), FormNo varchar(50), AreaCode int,
  DeveloperName varchar(200));
