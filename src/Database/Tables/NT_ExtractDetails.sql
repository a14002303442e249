CREATE TABLE dbo.NT_ExtractDetails (ExtractDetailID serial PRIMARY KEY, ExtractID int, ProposalID int, UtaraNo int,
  SurveyNo varchar(100), HissaNo varchar(100), UtaraDate timestamp, PossesionCategory varchar(100), OwnerCount int,
  UtaraArea numeric(18,4), AreaDivision int, AreaGroupCount int, PAHCount int, PAHGroupCount int, BIChecked smallint, PlotID int);
