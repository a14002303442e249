CREATE TABLE dbo.OrgPerson__Info (Id int, ClsId int, Name varchar(200));
