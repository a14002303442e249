CREATE TABLE dbo.Message (MsgID serial PRIMARY KEY, MsgTypID int, MsgSubTypID int, State int, StartDate timestamp,
  MsgSrcId int, MsgSrcClsId int, MsgClsId int, MsgSubClsId int, ThreadId int, Subject varchar(500),
  LastAccessed timestamp, AlarmSent smallint, Rating int, CategoryId int, MsgMedium int, MsgPriority int,
  MsgCreateDt timestamp, LastModified timestamp, Resolved smallint, StatusReason int, BillStatus int);
