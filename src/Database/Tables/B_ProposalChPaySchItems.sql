CREATE TABLE dbo.B_ProposalChPaySchItems (ItemID serial PRIMARY KEY, SchID int, BudgetID int, Description varchar(500),
  InstallmentNo int, Principal numeric(18,4), InterestRate numeric(18,4), Penalty numeric(18,4), TotalAmount numeric(18,4));
