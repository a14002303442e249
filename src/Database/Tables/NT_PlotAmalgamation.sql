CREATE TABLE dbo.NT_PlotAmalgamation (AmlgID serial PRIMARY KEY, ProposalID int, AmlgDate timestamp, OutwardNo varchar(100),
  PlotArea numeric(18,4), AmlgRemarks varchar(1000));
