CREATE TABLE dbo.B_CLUTemplate (Id serial PRIMARY KEY, ProposalID int, ProjectBrief varchar(1000), PlotNumber varchar(100),
  SurveyNumber varchar(100), TypeOfIndustry int, LandUseFrom int, LandUseTo int, LineOfActivity varchar(500),
  AreaCategory int, SiteAbuttingRoadWidth numeric(18,4), NatureOfTheRoad int, Extent numeric(18,4), HorsePower numeric(18,4),
  ExistingDevelopmentInSite varchar(1000), DevelopmentAroundTheSite varchar(1000), FatherName varchar(200),
  NameOfIndustry varchar(200), Circle int, Villages int, MunicipalityVillage int, Locality int, LocationType int);
