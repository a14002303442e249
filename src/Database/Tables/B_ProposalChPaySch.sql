CREATE TABLE dbo.B_ProposalChPaySch (ID serial PRIMARY KEY, ReceiptID int, ProposalId int, ChallanId int, InstrumentType int,
  InstrumentNo varchar(50), InstrumentDate timestamp, Amount numeric(18,4), IssuingBank varchar(200), IssueBranch varchar(200),
  InstallmentNo int, Description varchar(500), DueDate timestamp, BudgetID varchar(200), SchType int, Level1 int, PayStatus int,
  CreatedBy int, CreatedOn timestamp, AcceptedByLevel1 int, IsLocked int, IsAdvance int, InstallmentType int,
  CalculationFormula varchar(1000), PaidAmount numeric(18,4), Level2 int, AcceptedByLevel2 int, Principle numeric(18,4),
  InterestRate numeric(18,4), InterestAmt numeric(18,4), TotalSDRRRate numeric(18,4), PenaltyAmt numeric(18,4));
