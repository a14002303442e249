CREATE TABLE dbo.B_ComplainRegister (Id serial PRIMARY KEY, RefNumber varchar(50), Name varchar(200), Address varchar(500),
  MobileNo varchar(20), EmailID varchar(100), CreatedOn timestamp, IssueDescription varchar(1000), City varchar(100),
  ResolvedOn timestamp, Status int, ResolvedBy varchar(100), Remarks varchar(500), LocationId int);
