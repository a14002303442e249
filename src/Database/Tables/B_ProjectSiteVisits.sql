CREATE TABLE dbo.B_ProjectSiteVisits (ID serial PRIMARY KEY, ProposalID int, ActionId int, DueDate timestamp,
  VisitedOn timestamp, Status int, VisitedBy int, SIName varchar(200), Remarks varchar(4000), SiteVisitNumber int,
  VisitedByPostId int, FlowID int, PublishDate timestamp, VisitType int, Category int, IsArchived smallint,
  InspectionType int);
