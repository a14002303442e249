CREATE TABLE dbo.CategoryMapping (CategoryID int, DeptID int, Severity int, Nature int);
