CREATE TABLE dbo.BP_ProposalActionDetails (DetailID serial PRIMARY KEY, ProposalActionID bigint, StartDate timestamp,
  EndDate timestamp, StageType int, VerifyFlag int, FileNo varchar(50), ValidTillDate timestamp);
