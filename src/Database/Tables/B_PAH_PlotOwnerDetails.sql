CREATE TABLE dbo.B_PAH_PlotOwnerDetails (Id serial PRIMARY KEY, ProposalId int, PlotId int, OwnerName varchar(200),
  PAHStatus smallint, PAHDetails varchar(1000), Remarks varchar(1000));
