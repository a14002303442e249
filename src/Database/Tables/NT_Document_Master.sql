CREATE TABLE dbo.NT_Document_Master (DocumentID int PRIMARY KEY, DocumentGroupID int, SortID int, Status int,
  DocumentName varchar(500), DocDescription varchar(1000), TypeOfForm int, IsFomAttached int, FormPath varchar(500),
  OtherLang_Name varchar(500), IsDocDetailsReq smallint, DeptCode varchar(50), Identifier varchar(100), Alias varchar(100),
  ParentID int, VerificationAuthority varchar(100), IntegrationID varchar(100));
