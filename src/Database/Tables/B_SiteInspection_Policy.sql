CREATE TABLE dbo.B_SiteInspection_Policy (ID serial PRIMARY KEY, PolicyNumber varchar(100), ProjectType int,
  PermissionType int, IsInspectionRequired int, NoofInspections int, CreatedDate timestamp, ValidityDate timestamp,
  CreatedBy int, IsActive smallint, OfficeID int, OrgID int);
