CREATE TABLE dbo.B_Colony_Plots2 (Plot2ID serial PRIMARY KEY, PlotID int, DevlpmntPlanID varchar(100), DevlpmntPlanName varchar(200),
  LayoutType smallint, LayoutName varchar(200), LayoutSanctionNum varchar(100), LayoutSanctionDate timestamp, IsLayoutVerified smallint,
  PlotDepth numeric(18,4), PermBUA numeric(18,4), PermFSIFactor numeric(18,4), PermCoverage numeric(18,4), PermRoadWideningArea numeric(18,4),
  PermRecreationalArea numeric(18,4), PermAmenityArea numeric(18,4), IsCommonParkingAvbl smallint, CommonParkingArea numeric(18,4),
  MarginFront numeric(18,4), MarginRear numeric(18,4), MarginSide1 numeric(18,4), MarginSide1Front numeric(18,4), MarginSide2 numeric(18,4),
  MarginSide2Front numeric(18,4), MarginProjections numeric(18,4));
