CREATE TABLE dbo.LocationEnumMapping (ID serial PRIMARY KEY, OrgID int, LocationID int, FlagType smallint, FlagValue int);
