CREATE TABLE dbo.ELLANO_PlotCheckList (ProposalID int, PlotCheckValue int, Checked smallint);
