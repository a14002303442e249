CREATE TABLE dbo.BPTMC_BudgetMaster (ID serial PRIMARY KEY, BudgetHead varchar(100), BudgetCode bigint, Type varchar(10),
  Description varchar(500), ParentID int, IsCalculated smallint, SortID int, Rate numeric(18,4));
