CREATE TABLE dbo.BP_WorkFlow_Template (ID serial PRIMARY KEY, ZoneID int, WardID int, Type int, MunicipalProperty int,
  CreatedOn timestamp, DepartmentID int, AreaID int, PlotArea numeric(18,4), PlotAreaTo numeric(18,4), FlowType int, OrgID int,
  RandomSeedIndex int, Condition varchar(4000), CertifyingOrgID int, Description varchar(500), FlowVer int, IsActive smallint);
