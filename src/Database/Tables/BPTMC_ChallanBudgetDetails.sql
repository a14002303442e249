CREATE TABLE dbo.BPTMC_ChallanBudgetDetails (ChallanID int, BudgetID int, Amount numeric(18,4), Area numeric(18,4),
  PreviousAmt numeric(18,4), Remarks varchar(1000), AmountBySystem numeric(18,4), HelpLogic varchar(4000),
  PRIMARY KEY (ChallanID, BudgetID));
