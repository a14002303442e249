CREATE TABLE dbo.Message_Flow_Target (FlowID int, MsgID int, TargetClsId int, TargetSubClsId int, TargetId int, TargetPostId int, TargetType int, SentDate timestamp, ResponderActive varchar(5));
