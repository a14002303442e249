CREATE TABLE dbo.NT_DPOpinion (DPOpinoinID serial PRIMARY KEY, ProposalID int, IsDevZonigMap int, OutWardNo varchar(100), DPopnoinDate timestamp,
  PropertyAddress varchar(1000), Zone varchar(100), IsAffectedResrvation int, TypeOfReservation varchar(500), IsAffectedRoad int,
  DPRoadWidth varchar(50), RPRoadWidth varchar(50), DP205RoadWidth varchar(50), DP215RoadWidth varchar(50), IsFromSanctionLayout int,
  PlotDimensions varchar(200), IsPlotDimensionMatch int, IsRevisedLayoutReq int, IsSubAmalgmationLayout int, SanctionNo varchar(100),
  SanctionDate timestamp, IsSpecialCondition int, IsTownPlannigScheme int, FinalPlotNo varchar(100), IsBettermentChrgPaid int,
  DPopnionRemarks varchar(1000), IsRevisedLayout int);
