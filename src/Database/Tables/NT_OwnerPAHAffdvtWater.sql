CREATE TABLE dbo.NT_OwnerPAHAffdvtWater (ProposalID int, AffidavitDate timestamp);
