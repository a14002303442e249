CREATE TABLE dbo.Record_Attachments (AttachID serial PRIMARY KEY, ProposalId int, ReferenceId int, Attachment text,
  AttachedFileName varchar(500), VirtualPath varchar(1000), Extension varchar(20), RecordType int, RecordSubType int,
  AttachedOn timestamp, Longitude numeric(18,8), Latitude numeric(18,8), Version int, Remarks varchar(1000));
