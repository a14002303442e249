CREATE TABLE dbo.NT_TaxClearanceDetails (ClearanceDetailID serial PRIMARY KEY, CertificateID int, OwnerDetailID varchar(500), OutwardNo varchar(100),
  OutwardDate timestamp, ExtractDetailID int, ValidTillDate timestamp, DocType int);
