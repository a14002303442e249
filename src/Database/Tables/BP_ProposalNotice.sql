CREATE TABLE dbo.BP_ProposalNotice (Id serial PRIMARY KEY, ProposalId int, MsgID int, Publisher varchar(200), PublishOn timestamp,
  PublishBy int, CreatedOn timestamp, NotificationNo varchar(100), NotificationDate timestamp, Size numeric(18,4),
  Rate numeric(18,4), Amount numeric(18,4));
