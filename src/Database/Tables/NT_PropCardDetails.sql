CREATE TABLE dbo.NT_PropCardDetails (CardDetailID serial PRIMARY KEY, CardID int, ProposalID int, CardNo varchar(100), CardDate timestamp, BIChecked smallint, CumulativeArea numeric(18,4), AreaDivision int, OwnerCount int, PAHGroupCount int,
  SurveyNo varchar(100), SheetNo varchar(100), AreaGroupCount int, PAHCount int, PlotID int);
