CREATE TABLE dbo.BPMST_Conditions (ConditionID serial PRIMARY KEY, CategoryType int, SubCategoryType int, Description text,
  CreatedOn timestamp, ModifiedOn timestamp, CreatedbyPostID int, ParentID int, CONDITIONS_SR_No int, DocumentId varchar(100),
  Status smallint DEFAULT 0);
