CREATE TABLE dbo.BP_DiscretionConditions (ID serial PRIMARY KEY, DiscretionID int, ConditionID int, ConditionSubType int, Remarks text,
  SUBCATEGORY varchar(500), CreatedOn timestamp, ProposalID int, AERemarks text, EERemarks text, condiAttacht int, EEIsComplied int,
  SERemarks text, AEIsComplied int, UserRemarks text, IsComplied smallint, CompliedRemarks text);
