CREATE TABLE dbo.Message (MsgID serial PRIMARY KEY, MsgTypID int, MsgSubTypID int, State int, MessageNo varchar(50));
