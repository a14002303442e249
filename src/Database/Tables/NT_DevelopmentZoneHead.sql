CREATE TABLE dbo.NT_DevelopmentZoneHead (ZoneMapID serial PRIMARY KEY, ProposalID int, ZoneMapRemarks varchar(1000));
