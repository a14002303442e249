CREATE TABLE dbo.WR_AppChildDetails (Id serial PRIMARY KEY, ParentId int, ConnectionType int, ConsumerNo varchar(50),
  HolderName varchar(200), UsageType int, ConnectionSize numeric(18,4), ConnectionStatus int, CurrentBillStatus int,
  PendingAmount numeric(18,4), IsConnectionClose smallint);
