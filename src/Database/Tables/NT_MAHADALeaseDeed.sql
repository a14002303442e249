CREATE TABLE dbo.NT_MAHADALeaseDeed (ProposalID int, LeaseEndDate timestamp);
