CREATE TABLE dbo.BP_Misc (ID serial PRIMARY KEY, Description varchar(500), OrgID int, ParentID int, Type int, Code varchar(50),
  ShortName varchar(100), IsDescriptionRequired smallint, IsBadSeatRequired smallint, EnumConfigValue int, RefBaseEnumValue int,
  ByAppeal smallint, Category varchar(100), IsDeleted smallint DEFAULT 0, ExtAppCode varchar(50), CatlogIdnCode varchar(50));
