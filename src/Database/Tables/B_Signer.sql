CREATE TABLE dbo.B_Signer (ID serial PRIMARY KEY, ProposalID int, CertificateType int, ConditionID int, BoxType int,
  BoxHeight numeric(18,4), BoxWidth numeric(18,4), XPosition numeric(18,4), YPosition numeric(18,4), AuthorityID int,
  Name varchar(200), DesignName varchar(200), DesignID int, ImageName varchar(200), FieldName varchar(200),
  IsMultiple smallint, Location varchar(200), ValidFrom timestamp, ValidTo timestamp, Text varchar(4000), IsSigned smallint,
  DocumentId int, MessageId int, RecordId int, PageNo int, IsPosVerified smallint);
