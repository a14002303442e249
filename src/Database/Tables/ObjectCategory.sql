CREATE TABLE dbo.ObjectCategory (CategoryID serial PRIMARY KEY, CategoryName varchar(200), CategoryShortName varchar(50),
  Description varchar(500), ParentID int, OrgID int);
