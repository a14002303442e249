CREATE TABLE dbo.NT_PlotSubdivision (DivisionID serial PRIMARY KEY, ProposalID int, DivisionDate timestamp, OutwardNo varchar(100),
  PlotArea numeric(18,4), DivisionRemarks varchar(1000));
