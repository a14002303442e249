CREATE TABLE dbo.ELLANO_TemplateProposals (ProposalID serial PRIMARY KEY, DocID int, BCPNO varchar(50), TempNo varchar(50),
  InwardDate timestamp, ArchitectID int, ReservationID int, PlotNo varchar(50), CaseType varchar(10), RevNo varchar(50),
  FinalPlotNo varchar(50), HissaNo varchar(50), CTSNo varchar(50), TikaNo varchar(50), GutNo varchar(50),
  AreaCode int, DeveloperName varchar(200), OwnerPeth varchar(200), ProposalStatus int, ArchitectTypeName varchar(200),
  ApplicantName varchar(500), ApplicantAddress varchar(1000));
