CREATE TABLE dbo.tbl_Events (Id serial PRIMARY KEY, PresonId int, EventType int, EventDate timestamp, Description varchar(500),
  Status int, ProcessId int);
