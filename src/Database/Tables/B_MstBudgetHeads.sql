CREATE TABLE dbo.B_MstBudgetHeads (ID serial PRIMARY KEY, BudgetCode int, ParentID int, Iscalculated smallint, SortID int,
  Rate numeric(18,4), BudgetHead varchar(200), Type varchar(50), Description varchar(500), BudgetHeadFormula varchar(1000),
  AltText varchar(200), Flag int, DeptId int, IsPartPayAllowed smallint, ProcessId varchar(50), IsDeposit smallint, OrgID int,
  AdjSeq int, InstPercentage numeric(18,4), PostingKey varchar(50), FundKey varchar(50), VendorCode varchar(50));
