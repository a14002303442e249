CREATE TABLE dbo.B_GlobalSanctionData (Id serial PRIMARY KEY, ProposalId int, EWS_Area numeric(18,4), LIG_Area numeric(18,4),
  Plotted_Area numeric(18,4), Amenity_Area numeric(18,4));
