CREATE TABLE dbo.ELLANO_CHALLANBUDGETDETAIL (ValueID serial PRIMARY KEY, ChallanID int, BudgetID int, Amount numeric(18,4));
