CREATE TABLE dbo.NT_AuthorityLetter (AuthorityLetterID serial PRIMARY KEY, ProposalID int, LetterDate timestamp, IsStampProper smallint,
  LetterGivenBy varchar(500), ArchitectID int, LetterRemarks varchar(1000));
