CREATE TABLE dbo.BP_Flow_TemplateDetails (ID serial PRIMARY KEY, ParentID int, DesignationID int, PostID int, CurrentLevel int,
  Active smallint, WorkFlowActor int, Action varchar(500), OrgID int, LetterEnums varchar(500), DueDays int, HasFlowPolicy int);
