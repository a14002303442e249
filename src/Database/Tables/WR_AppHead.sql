CREATE TABLE dbo.WR_AppHead (Id serial PRIMARY KEY, ProposalId int, SourceType varchar(50), ConnectionStatus varchar(50), JurisdictionId int);
