CREATE TABLE dbo.Mst_MiscDocument_Master (Id serial PRIMARY KEY, DocumentName varchar(500), DocDescription varchar(1000),
  CategoryId int, DocumentType int, SortId int, Status smallint, pcClass int, pcType int, pcSubType int);
