CREATE TABLE dbo.Config_OrgEnumConfig (ID serial PRIMARY KEY, BaseEnumValue int, MemberValue int, Description varchar(500),
  OrgID int);
