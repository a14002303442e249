CREATE TABLE dbo.BP_Project_AnnexureC (ProposalId int, PermissibleArea75 numeric(18,4), PermissibleArea numeric(18,4),
  IsBasement smallint, GroundPermissible numeric(18,4), GroundProposed numeric(18,4), FrontMargin numeric(18,4),
  SideMargin1 numeric(18,4), SideMargin2 numeric(18,4), RearMargin numeric(18,4), MinFloorHeight numeric(18,4),
  MaxFloorHeight numeric(18,4), StaircaseWidth numeric(18,4), IsDuctsize smallint, CommercialArea numeric(18,4),
  ResidentialArea numeric(18,4), RoadWidth numeric(18,4), NoOfTenementsPre numeric(18,4));
