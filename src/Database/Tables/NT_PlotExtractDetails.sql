CREATE TABLE dbo.NT_PlotExtractDetails (PlotID serial PRIMARY KEY, PlotExtactID int, PlotDesc varchar(500),
  NoOfExtract int, OwnerName varchar(500));
