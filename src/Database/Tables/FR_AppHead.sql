CREATE TABLE dbo.FR_AppHead (Id serial PRIMARY KEY, ProposalId int, PlotStatus varchar(50), BuildingHeight numeric(18,4));
