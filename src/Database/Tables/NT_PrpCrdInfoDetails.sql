CREATE TABLE dbo.NT_PrpCrdInfoDetails (InfoDetailID serial PRIMARY KEY, CardID int, CardDetailID int, ProposalID int, PlotNo varchar(100), Area varchar(100),
  PossesionCat varchar(100), DEChecked smallint);
