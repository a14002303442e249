CREATE TABLE dbo.B_TitleSurveyDetails (Id serial PRIMARY KEY, ParentId int, DocumentType int, Area numeric(18,4),
  DocumentNumber varchar(200), DocumentDate timestamp);
