CREATE TABLE dbo.Config_OrgEnumConfig (ID serial PRIMARY KEY, BaseEnumValue int, MemberValue int, Description varchar(500),
  OrgID int, ActiveforOrg smallint, ShortDesc varchar(200), ParentID int, IsDeleted smallint DEFAULT 0, ExtAppCode varchar(50),
  CatlogIdnCode varchar(50));
