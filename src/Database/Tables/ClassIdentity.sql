CREATE TABLE dbo.ClassIdentity (ClsId int PRIMARY KEY, TableName varchar(100), Id bigint);
