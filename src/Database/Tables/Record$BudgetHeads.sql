CREATE TABLE dbo.Record$BudgetHeads (ID serial PRIMARY KEY, LocationID int, BudgetHead varchar(100));
