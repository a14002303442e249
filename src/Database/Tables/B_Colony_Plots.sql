CREATE TABLE dbo.B_Colony_Plots (PlotId serial PRIMARY KEY, ProposalId int, PlotArea numeric(18,4), ReadyRecValue numeric(18,4),
  PlotType int);
