CREATE TABLE dbo.BP_SanctionDetails (ProposalID int, CCNO varchar(50), CCDate timestamp, CertificateType int,
  CertificateID serial PRIMARY KEY, FSIResidential numeric(18,4), FSINonResidential numeric(18,4), ResiTenaments numeric(18,4),
  ResiProffOffices numeric(18,4), NonResiShops numeric(18,4), NonResiOffices numeric(18,4), NonResiUnits numeric(18,4),
  TotalResi_NonResi numeric(18,4), PlinthArea numeric(18,4), ValidUpto timestamp, Remarks varchar(4000), CC_Pemit_Flag int,
  SanctionBy varchar(200), XCoordinate numeric(18,4), YCoordinate numeric(18,4), LastSignedOn timestamp,
  XCoordinate1 numeric(18,4), YCoordinate1 numeric(18,4), LastSignedOn1 timestamp);
