CREATE TABLE dbo.ELLANO_BudgetMaster (ID serial PRIMARY KEY, BudgetHead varchar(100), BudgetCode bigint, Type varchar(10),
  Description varchar(500));
