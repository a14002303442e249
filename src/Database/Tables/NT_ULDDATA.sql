CREATE TABLE dbo.NT_ULDDATA (ULDID serial PRIMARY KEY, CaseNo varchar(100), ULDYear int, Name varchar(500), Village varchar(200), SGatNo varchar(100),
  Area varchar(100), ULCDocID int, DocType int);
