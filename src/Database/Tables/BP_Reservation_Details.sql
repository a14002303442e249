CREATE TABLE dbo.BP_Reservation_Details (ReservationID serial PRIMARY KEY, Reservation_Type int, Reservation_No varchar(100),
  Old_AcquiredArea smallint, VPNo varchar(50), SectorNo int, VillageName varchar(200), Reservation_Area numeric(18,4),
  S_No_H_No varchar(100), OwnerShip_Land varchar(200), App_Authority varchar(200), Res_Plot_Status smallint,
  Development_Status varchar(200), CRZ_Details varchar(500), Remarks varchar(1000), SNo_DP_Report bigint,
  MarketValue numeric(18,4), SiteAreaSurrendered numeric(18,4), TDRDate timestamp, AreaUtilized numeric(18,4), OrgID int,
  Flag smallint);
