CREATE TABLE dbo.B_PropAllotmentDetails (Id serial PRIMARY KEY, ParentId int, ProposalId int, FileNo varchar(100),
  InwardDate timestamp, OutwardDate timestamp, TotalDays int, TotalMinutes int, TotalHrs int, Status int);
