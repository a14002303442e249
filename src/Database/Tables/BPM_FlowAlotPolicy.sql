CREATE TABLE dbo.BPM_FlowAlotPolicy (ID serial PRIMARY KEY, SerCls int, SerType int, SerSubType int, PName varchar(200),
  Condition varchar(4000), CreatedOn timestamp, ValidityDate timestamp, CreatedBy int, OrgID int, IsActive smallint, CurIterNum int);
