CREATE TABLE dbo.ELLANO_SubNocDetails (Id serial PRIMARY KEY, ParentId int, HolderName varchar(200), Conn_Category int,
  Conn_Type int, Remarks varchar(500), ConnSize numeric(18,4), Conn_Condition smallint, Bill_Status smallint,
  Balance_Amount numeric(18,4), Conn_Status smallint);
