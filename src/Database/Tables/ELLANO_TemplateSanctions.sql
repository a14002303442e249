CREATE TABLE dbo.ELLANO_TemplateSanctions (ProposalID int PRIMARY KEY, CCNo varchar(50), CCDate timestamp,
  CoverageArea numeric(18,4), BuildingHeight numeric(18,4), ResidentialArea numeric(18,4), NonResidentialArea numeric(18,4),
  Tenaments numeric(18,4), ProfOffices numeric(18,4), Shops numeric(18,4), Offices numeric(18,4), Units numeric(18,4),
  TotalArea numeric(18,4), AutoDCRKey varchar(100), NoOfSheet int, AuthorityName varchar(200));
