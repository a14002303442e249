CREATE TABLE dbo.B_ProjectAffidavits (Id serial PRIMARY KEY, ProposalId int, Years int, QuarterType int, IsArchitect smallint,
  IsDeveloper smallint, IsSitePhoto smallint, FinalStatus smallint);
