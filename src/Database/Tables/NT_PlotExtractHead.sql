CREATE TABLE dbo.NT_PlotExtractHead (PlotExtactID serial PRIMARY KEY, ProposalID int, ExtractType int, NoOfPlot int, NoOfExtract int);
