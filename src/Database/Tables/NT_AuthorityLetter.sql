CREATE TABLE dbo.NT_AuthorityLetter (ProposalID int, LetterDate timestamp);
