CREATE TABLE dbo.Post_Condition_Mapping (ID serial PRIMARY KEY, OrgID int, DeptID int, DesignID int, PostID int, Condition varchar(4000));
