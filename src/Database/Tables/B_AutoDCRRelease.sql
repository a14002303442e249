CREATE TABLE dbo.B_AutoDCRRelease (VersionID serial PRIMARY KEY, VersionName varchar(100), URL varchar(500), ToolTip varchar(500),
  ImagePath varchar(500), DisplayName varchar(200), ReleaseDate timestamp, ReleaseType int, ReleaseFlag int);
