CREATE TABLE dbo.B_SiteProgress (Id serial PRIMARY KEY, ProposalId int, MessageId int, Type int, SubType int, SerialNo int,
  AttachDate timestamp, AttachBy int, Status int, Remarks varchar(4000), PlannedDate timestamp, ActualDate timestamp,
  DeptIDs varchar(500), ThirdPartyID int, Recommendation int, InspectionType int, FlowID int, InspectionTeam varchar(1000));
