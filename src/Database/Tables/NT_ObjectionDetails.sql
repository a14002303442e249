CREATE TABLE dbo.NT_ObjectionDetails (ObjHeadID int, ObjectionID int, Remarks varchar(4000), Architectcompiled smallint DEFAULT 0,
  Officercompiled smallint DEFAULT 0, OfficerRemarks varchar(4000) DEFAULT '');
