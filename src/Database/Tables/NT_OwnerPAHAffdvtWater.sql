CREATE TABLE dbo.NT_OwnerPAHAffdvtWater (AffidavitID serial PRIMARY KEY, ProposalID int, AffidavitDate timestamp, OutwardNo varchar(100),
  AffidavitRemarks varchar(1000));
