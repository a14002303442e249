CREATE TABLE dbo.ELLANO_PlotAreaDetails (Id serial PRIMARY KEY, ProposalId int, ExistingBuildingArea numeric(18,4),
  ExistingCoverageArea numeric(18,4), IsRoadwidening smallint, RoadWideningArea numeric(18,4), IsDPRoad smallint, DPRoadArea numeric(18,4),
  IsExistingRoad smallint, ExistingRoadArea numeric(18,4), IsReservation smallint, ReservationArea numeric(18,4), IsTransformer smallint,
  TransformerArea numeric(18,4), IsInternalRoad smallint, InternalRoadArea numeric(18,4), IsProposedroad smallint,
  ProposedAccessRoad numeric(18,4), IsAmenitySpace smallint, AmenitySpaceArea numeric(18,4), IsOpenSpace smallint, OpenSpaceArea numeric(18,4),
  NDZArea numeric(18,4), LayoutDPRoadArea numeric(18,4), LayoutInternalRoadArea numeric(18,4), COPArea numeric(18,4), IsCommonAmenity smallint,
  CommonAmenityArea numeric(18,4), RESVRecieptNo varchar(100), RWrecieptNo varchar(100), AddFSIFactor varchar(100),
  AddFSIRemarks varchar(1000), Extstructurearea numeric(18,4), Extcoveragearea numeric(18,4), ItoR smallint);
