CREATE TABLE dbo.Person (PersonId serial PRIMARY KEY, Name varchar(200), Mobile varchar(20), DeptID int, DesignID int, PostID int, SiteVisitLastAssignee smallint, RegistrationNo varchar(50));
