CREATE TABLE dbo.NT_DevelopmentZoneHead (ZoneMapID serial PRIMARY KEY, ProposalID int);
