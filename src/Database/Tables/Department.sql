CREATE TABLE dbo.Department (DeptID serial PRIMARY KEY, DeptShortName varchar(50), DeptName varchar(200),
  DeptCode varchar(50));
