CREATE TABLE dbo.Misc_DocumentProcess (Id serial PRIMARY KEY, DocumentId int, ProcessId int, Type int, Process_Description varchar(1000),
  AttachedFlag smallint, VarifiedFlag smallint, VarifiedRemarks varchar(1000), ValidateFlag smallint, ValidateRemarks varchar(1000),
  DeptId int, VerifiedDate timestamp, ValidateDate timestamp, PageNoFrom int, PageNoTo int, PostId int, IsFinal smallint,
  IsComplied smallint, Remarks varchar(1000), ParentId int);
