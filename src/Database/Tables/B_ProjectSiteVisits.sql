CREATE TABLE dbo.B_ProjectSiteVisits (Id serial PRIMARY KEY, ProposalID int, ActionId int, Status int);
