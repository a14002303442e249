CREATE TABLE dbo.NT_ObjectionHead (ObjHeadID serial PRIMARY KEY, ProposalID int, ObjectionDate timestamp, CreatedByID int,
  Remarks1 varchar(1000) DEFAULT '', Remarks2 varchar(1000) DEFAULT '');
