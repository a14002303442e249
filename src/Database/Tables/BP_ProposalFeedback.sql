CREATE TABLE dbo.BP_ProposalFeedback (ID serial PRIMARY KEY, ProposalID int, Type smallint, SourceID int, Name varchar(200),
  Address varchar(500), PhoneNo varchar(20), LocationID int, FileNo varchar(100), Subject varchar(500), Remarks varchar(1000),
  TargetPostID int, Status smallint, ResolvedRemarks varchar(1000), CreatedOn timestamp, MeetingOn timestamp);
