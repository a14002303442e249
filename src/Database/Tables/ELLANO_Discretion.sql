CREATE TABLE dbo.ELLANO_Discretion (DiscretionID serial PRIMARY KEY, ProposalID int, DiscretionName varchar(200), RemarkName varchar(200),
  Description text, Required varchar(100), Proposed varchar(100), Remarks text, ConcessionBy int, Status int, ApprovedBy int,
  AutoDCRID varchar(50), Flag smallint, Version int, ParentId int, DeleteStatus int, OtherStatus int);
