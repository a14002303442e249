CREATE TABLE dbo.B_SanctionBuildingUse (BuildingUseId serial PRIMARY KEY, BuildingId int, BuildingUse int, BuildingSubUse int,
  Individual_TerraceArea numeric(18,4), Total_TerraceArea numeric(18,4), Total_StaircaseArea numeric(18,4),
  Paid_StaircaseArea numeric(18,4), Total_LiftArea numeric(18,4), Paid_Passage numeric(18,4), Total_Passage numeric(18,4),
  LiftMachineRoomArea numeric(18,4), AHU_Area numeric(18,4), Enclosed_Balcony_Area numeric(18,4), Total_Balcony_Area numeric(18,4),
  No_Of_Tenements numeric(18,4), Balcony_Area numeric(18,4), FSI numeric(18,4), Paid_LiftArea numeric(18,4), WCNo int,
  BLDG_BUA numeric(18,4), BLDG_EXISTINGFSI numeric(18,4), BLDG_ACTUALPROPFSI numeric(18,4), NoOfBalcony numeric(18,4),
  NoOfFlowerbeds numeric(18,4), NoOfCupboards numeric(18,4), NO_OF_FLOORS varchar(100));
