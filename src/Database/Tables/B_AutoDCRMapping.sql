CREATE TABLE dbo.B_AutoDCRMapping (ID serial PRIMARY KEY, VersionID int, PersonID int, PostID int, DesignationID int);
