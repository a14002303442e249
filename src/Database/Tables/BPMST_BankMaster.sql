CREATE TABLE dbo.BPMST_BankMaster (Bank_Id serial PRIMARY KEY, Bank_Name varchar(200), BankStatus int, OrgId int,
  Code varchar(50), BankAlias varchar(100));
