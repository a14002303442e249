CREATE TABLE dbo.B_PropAllotment (Id serial PRIMARY KEY, DesignId int, PostId int, Priority int, Status smallint,
  TotalFileReceived int, TotalFileInHand int, TotalFileClear int, TotalFileOnHold int);
