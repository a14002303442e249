CREATE TABLE dbo.BPTMC_PlotDetails (PlotDetailID serial PRIMARY KEY, ProposalID int, PossessionArea numeric(18,4),
  ReadyRecknorRate numeric(18,4));
