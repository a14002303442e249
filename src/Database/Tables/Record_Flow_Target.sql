CREATE TABLE dbo.Record_Flow_Target (FlowId int, TargetClsId int, TargetSubClsId int, TargetId int, TargetPostID int,
  ResponderActive varchar(5), TargetType int, SentDate timestamp);
