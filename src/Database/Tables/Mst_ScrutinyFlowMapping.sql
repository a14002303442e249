CREATE TABLE dbo.Mst_ScrutinyFlowMapping (ID serial PRIMARY KEY, OfficeId int, ScrutinyFlowId int);
