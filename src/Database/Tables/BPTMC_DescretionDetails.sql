CREATE TABLE dbo.BPTMC_DescretionDetails (ProposalID int, DesignationID int, RuleID int, PersonID int, CreatedOn timestamp,
  LastModified timestamp, DiscretionRemarks text);
