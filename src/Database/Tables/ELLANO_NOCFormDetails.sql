CREATE TABLE dbo.ELLANO_NOCFormDetails (Id serial PRIMARY KEY, ProposalId int, PlotStatus int, BuildHeight numeric(18,4),
  NoOfTreesAtSite int, NoOfTreePlanted int, NoOfTreesCut int, NoOfTreesKept int, ReasonForTreeCutting varchar(500),
  WaterConnCategoty int, WaterConn_HolderName varchar(200), WaterConnType int, WaterConnDetails varchar(500),
  WaterConnCondition int, IsCurrentBillPaid int, WaterCharges numeric(18,4), IsConnectionClose int, PropertyTaxNo varchar(50),
  IsPropTaxBillPaid int, IsAcquisitionOfLand int, IsRoadWidening int, IsDPReservation int, ReservationType varchar(200),
  LandAquisitionStatus int, LandPlanningType int, ReceiptNo varchar(50), ReceiptDate timestamp);
