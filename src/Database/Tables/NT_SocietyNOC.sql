CREATE TABLE dbo.NT_SocietyNOC (ProposalID int, SocietyNOCDate timestamp);
