CREATE TABLE dbo.NT_CharityRegistration (ProposalID int, RegDate timestamp);
