CREATE TABLE dbo.Message$Document (DocId int PRIMARY KEY, Remarks varchar(500));
