CREATE TABLE dbo.NT_ObjectionMaster (ObjectionID serial PRIMARY KEY, ObjectionDesciption varchar(1000), DocumentID int,
  DocumentName varchar(500));
