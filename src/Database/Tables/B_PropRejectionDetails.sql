CREATE TABLE dbo.B_PropRejectionDetails (Id serial PRIMARY KEY, ParentId int, ReferanceId int, ReferanceType int, Category int,
  Description text, Remarks text, DiscretionName varchar(200), RequiredValue varchar(100), ProposedValue varchar(100));
