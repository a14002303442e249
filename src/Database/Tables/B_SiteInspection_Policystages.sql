CREATE TABLE dbo.B_SiteInspection_Policystages (ID serial PRIMARY KEY, PolicyID int, DesignationID int, Stages int,
  Remark varchar(500), AuthorityID int, AuthPostID int, TotalReceived int, IsAlotted smallint, IsActive smallint);
