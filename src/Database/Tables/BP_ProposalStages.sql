CREATE TABLE dbo.BP_ProposalStages (StageId serial PRIMARY KEY, ProposalId bigint, StageType int, CreatedOn timestamp,
  ModifiedOn timestamp, CreatedbyPostID bigint, Remarks varchar(4000), MessageId int, UserRemarks varchar(4000),
  IsPostedtoExtApp int, DataXferToApp text);
