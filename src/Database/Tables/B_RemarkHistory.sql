CREATE TABLE dbo.B_RemarkHistory (HistoryID serial PRIMARY KEY, ID int, Remark text, ReceivedOn timestamp, DispatchedOn timestamp,
  Version int);
