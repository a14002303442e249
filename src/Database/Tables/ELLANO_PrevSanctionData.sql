CREATE TABLE dbo.ELLANO_PrevSanctionData (PrevSanctionID serial PRIMARY KEY, ProposalID int, ProposedFloorArea numeric(18,4),
  GrossPlotAreaMini numeric(18,4), ConsideredMinAreaOfPlot numeric(18,4));
