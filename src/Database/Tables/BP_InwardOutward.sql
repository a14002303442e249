CREATE TABLE dbo.BP_InwardOutward (ID serial PRIMARY KEY, ProposalID bigint, InwardOutwardDate timestamp, IssuedBy int,
  Remarks varchar(4000), NoType int, Category int, InwardOutwardNo varchar(50), Version int, FileNo varchar(50),
  XCoordinate float8, YCoordinate float8, IsDigiSigned smallint, DocumentPath varchar(500), RefSourceID bigint,
  MessageId int, IssuedByName varchar(200));
