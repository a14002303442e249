CREATE TABLE dbo.Mst_SurveyMaster (ID serial PRIMARY KEY, VillageId int, CategoryType int, Name varchar(100), Flag smallint);
