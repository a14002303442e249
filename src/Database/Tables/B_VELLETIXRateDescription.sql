CREATE TABLE dbo.B_VELLETIXRateDescription (Id serial PRIMARY KEY, ProposalId int, PersonId int, IsOCPanelty smallint,
  Resi_Area numeric(18,4), NonResi_Area numeric(18,4), IsConstructionStart smallint, ConstructionArea numeric(18,4),
  ConstructionFloor int, RegulizationFeeFector int, IsPaidBettermentCharges smallint, BettermentRate numeric(18,4),
  IsDepositBettermentCharges smallint, DepositRate numeric(18,4), DepositFactor int, PaidFSI numeric(18,4),
  Interest numeric(18,4), ResiUnitAbove100 numeric(18,4), ResiUnitBelow100 numeric(18,4), CreatedOn timestamp, ModifiedOn timestamp);
