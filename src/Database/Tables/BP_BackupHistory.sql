CREATE TABLE dbo.BP_BackupHistory (SrNo serial PRIMARY KEY, ProposalID int, Status int, BackupDate timestamp);
