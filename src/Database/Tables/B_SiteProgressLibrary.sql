CREATE TABLE dbo.B_SiteProgressLibrary (Id serial PRIMARY KEY, ParentId int, AttachmentType int, FileName varchar(500),
  AttachmentPath varchar(1000), Direction int);
