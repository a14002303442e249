CREATE TABLE dbo.BPM_FlowPolicyGroup (ID serial PRIMARY KEY, PolicyID int, DesignationID int, AuthID int, AuthPostID int,
  IsAlloted smallint, IsActive smallint, TotalReceived int, Priority smallint);
