CREATE TABLE dbo.B_SiteInspection_PolicyAllocation (ID serial PRIMARY KEY, ProposalID int, PolicyID int,
  ProposalDate timestamp, AuthorityID int, InspectionDate timestamp, StageID int);
