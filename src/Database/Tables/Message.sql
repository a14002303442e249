CREATE TABLE dbo.Message (MsgID serial PRIMARY KEY, MsgTypID int, MsgSubTypID int, State int, StartDate timestamp, MsgSrcId int,
  MsgSrcClsId int, MsgClsId int, MsgSubClsId int, MsgCreateDt timestamp, LastModified timestamp, Resolved smallint, MessageMode int);
