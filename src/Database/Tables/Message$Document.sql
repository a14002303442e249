CREATE TABLE dbo.Message$Document (DocId int PRIMARY KEY, CurrentSequence int);
