CREATE TABLE dbo.B_ProposalGEODistance (ID serial PRIMARY KEY, ProposalID int, StartId int, EndId int, DisplayText varchar(200),
  Length numeric(18,4));
