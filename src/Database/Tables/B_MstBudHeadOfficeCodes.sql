CREATE TABLE dbo.B_MstBudHeadOfficeCodes (Id serial PRIMARY KEY, BudgetId int, OfficeId int, GLCode varchar(50),
  FundCode varchar(50), IsActive smallint);
