CREATE TABLE dbo.BP_ProposalActions (ProposalActionID serial PRIMARY KEY, ProposalID bigint, MsgType bigint, StageType int,
  NoofDays int, NoofHour int, Noofminute int, Iterations int, GenerateFlag int);
