CREATE TABLE dbo.NT_NAOrder (ProposalID int, NAOrderDate timestamp);
