CREATE TABLE dbo.B_ProposalChallanHeads (ID serial PRIMARY KEY, ChallanID int, BudgetID int, AmountByAuthority numeric(18,4),
  GrossAmount numeric(18,4), AvblForAdjustment numeric(18,4), AdjustedAmt numeric(18,4), PreviousAmount numeric(18,4),
  Remarks varchar(500), AmountBySystem numeric(18,4), ChallanFormula varchar(1000), ChallanFormulaValues varchar(1000),
  Area numeric(18,4), PaidAmount numeric(18,4), BaseRate numeric(18,4), IsModify smallint, GLCode varchar(50),
  FundCode varchar(50), ExemptedAmt numeric(18,4), IsFinal int);
