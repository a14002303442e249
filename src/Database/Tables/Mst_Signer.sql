CREATE TABLE dbo.Mst_Signer (ID serial PRIMARY KEY, CertificateType int, ConditionID int, BoxType int, BoxHeight numeric(18,4),
  BoxWidth numeric(18,4), XPosition numeric(18,4), YPosition numeric(18,4), AuthorityID int, Name varchar(200),
  DesignName varchar(200), DesignID int, ImageName varchar(200), FieldName varchar(200), IsMultiple smallint, DocumentId int);
