CREATE TABLE dbo.PM_ActivitySchedule (ID serial PRIMARY KEY, ProposalID int, RefID int);
