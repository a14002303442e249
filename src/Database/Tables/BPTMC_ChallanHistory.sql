CREATE TABLE dbo.BPTMC_ChallanHistory (HistoryID serial PRIMARY KEY, ChallanId int, ProposalID int, ActionType int,
  ModifiedBy int, HistoryDate timestamp, Challan jsonb, BudgetDetails jsonb);
