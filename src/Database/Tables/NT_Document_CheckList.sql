CREATE TABLE dbo.NT_Document_CheckList (DocumentId int, ProposalId int, AttachedFlag smallint, VerifiedFlag smallint,
  DocumentProcessID int, PageNo int, ValidateFlag smallint, DeptID int, PageToNo int, AEStatus int,
  VerifiedRemarks varchar(1000), ValidateRemarks varchar(1000), ATTACHMENT varchar(1000),
  ATTACHMENTFILENAME varchar(500), Version int, ObjectionRequire smallint, IsApplied smallint, IsAttached smallint,
  IsActivated smallint, ReferanceNo varchar(100), ReferanceDate timestamp, MultiRefDate varchar(500), MessageId int,
  SpecialProjectType int, AppCaseType int, Id serial, DocChkID int);
