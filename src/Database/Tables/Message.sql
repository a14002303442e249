CREATE TABLE dbo.Message (MsgId serial PRIMARY KEY, State int);
