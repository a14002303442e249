CREATE TABLE dbo.BPM_PolicyGrpAllocation (ID serial PRIMARY KEY, PGroupID int, ProposalID int, MessageID int, FlowID int,
  AllotDate timestamp, IterationNum int, LoadBeforeAllot varchar(50), LoadAfterAllot varchar(50));
