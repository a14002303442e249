CREATE TABLE dbo.NT_AllotmentLetterSociety (AllotmentLetterID serial PRIMARY KEY, ProposalID int, NameOfSociety varchar(500),
  AllotmentDate timestamp, Address varchar(1000), Area varchar(100), PersonToAllot varchar(500), ConditionInLetter varchar(4000),
  AllotmentLetterRemarks varchar(4000));
