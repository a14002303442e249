CREATE TABLE dbo.BP_SiteVisitCheckList (ProposalID int, SiteVisitID int, Checked smallint, Remarks varchar(4000),
  VerifiedFlag smallint, Value varchar(4000), SiteRecordId int, SiteVisitNo int, PMActivityId int,
  ViolationArea numeric(18,4), ViolationRate numeric(18,4), ViolationCharges numeric(18,4), DocPath varchar(1000));
