CREATE TABLE dbo.Message (MsgID serial PRIMARY KEY, MsgTypID int, MsgSubTypID int, State int, StartDate timestamp,
  MsgSrcId int, MsgSrcClsId int, MsgClsId int, MsgSubClsId int, ThreadId int, Subject varchar(500),
  LastAccessed timestamp, AlarmSent smallint, Rating int, CategoryId int, MsgMedium int, MsgPriority int,
  MsgCreateDt timestamp, LastModified timestamp, Resolved smallint, StatusReason int, MessageMode int,
  MessageNo varchar(50), PrevMsgId int, OriginatorActive int, TotalTimeSpend int, messagebody text, MsgSrcPostId int,
  LastAttachOrder int, CurrentDesignationID int, DraftState int, SubmittedON timestamp, FirstSubmitDate timestamp,
  IsAssign int, BillStatus int);
