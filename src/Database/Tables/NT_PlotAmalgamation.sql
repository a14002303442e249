CREATE TABLE dbo.NT_PlotAmalgamation (ProposalID int, AmlgDate timestamp);
