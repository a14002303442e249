CREATE TABLE dbo.Mst_ScrutinyFlowTemplate (ID serial PRIMARY KEY, ScrutinyStatus int, Stages int, DesignationId int, PersonId int,
  PostId int, OfficeCategory int, Flag int);
