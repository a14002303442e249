CREATE TABLE dbo.BP_ProposalConditions (condID serial PRIMARY KEY, ProposalID int, ConditionID int, Remarks text, Pro_COND_SR_No int,
  CreatedOn timestamp, MessageID int, ObjectionType smallint, IsComplied smallint, AERemarks text, EERemarks text, condiAttacht int,
  EEIsComplied int, SERemarks text, AEIsComplied int, Version int, PageNo varchar(50), Initiator int, CategoryName varchar(500));
