CREATE TABLE dbo.Mst_ProposalMaster (Id serial PRIMARY KEY, EnumId int, EnumType int, Name varchar(200));
