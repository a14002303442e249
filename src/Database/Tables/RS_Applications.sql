CREATE TABLE dbo.RS_Applications (ID serial PRIMARY KEY, RefId int, Status smallint, PayStatus smallint);
