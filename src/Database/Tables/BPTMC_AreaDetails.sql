CREATE TABLE dbo.BPTMC_AreaDetails (Id serial PRIMARY KEY, ProposalID bigint, ExtractArea_7_12 numeric(18,4), PopertyCardArea numeric(18,4),
  B_FormArea numeric(18,4), ULC_Area numeric(18,4), Conveyance_Deed_Area numeric(18,4), PAH_Area numeric(18,4), TILR_Measuring_Map numeric(18,4),
  Mutation_Area numeric(18,4), PlotID bigint, PlotName varchar(200), PlotExtractID bigint, PartPlan_ZoningArea numeric(18,4),
  Old_SanctionArea numeric(18,4), SketchArea numeric(18,4), OWNERNAME varchar(500), PLOTDETAILS varchar(1000), OWNERSHIPTYPE varchar(100),
  REMARKS varchar(1000), EncumbranceCertificate numeric(18,4), DevelopmentAgreement numeric(18,4), SaleAgreement numeric(18,4),
  TenementCertificate numeric(18,4), TitleDeed numeric(18,4), Namuna numeric(18,4), EstateSketch numeric(18,4), GHBSketch numeric(18,4),
  DocumentNo varchar(100), PlotUse int, Physical_Area numeric(18,4), Plot_Area numeric(18,4), ECDocNo varchar(100), ECDate timestamp,
  ULCDocNo varchar(100), ULCDate timestamp, AreaType int);
