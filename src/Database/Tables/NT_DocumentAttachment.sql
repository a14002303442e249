CREATE TABLE dbo.NT_DocumentAttachment (AttachID serial PRIMARY KEY, ProposaID int, DocumentId int, AttachmentPath varchar(1000),
  AttachmentSize varchar(50), Extension varchar(20), AttachedOn timestamp, AttachedFileName varchar(500), Remark varchar(1000),
  VirtualPath varchar(1000), Type int, CMSPath varchar(1000), Status smallint, Version int, MessageID int, DocChkID int);
