CREATE TABLE dbo.TR_AppHead (Id serial PRIMARY KEY, ProposalId int, NoOfTreePlanted int, NoOfTreeCut smallint,
  ReasonForTreeCut varchar(500), NoOfTreeKeptAs int, NoOfTreeAvailableOnSite int, PrabhagId int);
