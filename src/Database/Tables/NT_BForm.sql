CREATE TABLE dbo.NT_BForm (BFormID serial PRIMARY KEY, ProposalID int, ChallanNo varchar(100), ChallanDate timestamp, IsBettermentReq smallint,
  OutWordNo varchar(100), BFormDate timestamp, FinalPlotNo varchar(100), FinalPlotArea numeric(18,4), TownPlanScheme varchar(200),
  BFormRemaks varchar(1000), AppliedOn timestamp, Location varchar(500), AAIUniqueID varchar(100));
