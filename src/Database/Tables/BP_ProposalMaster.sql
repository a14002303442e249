CREATE TABLE dbo.BP_ProposalMaster (ID int PRIMARY KEY, ParentID int, Type varchar(50), Description varchar(500),
  Remarks varchar(500), Width numeric(18,4), SortId int);
