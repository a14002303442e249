-- Written from its caller, CommonSqlFunctions.Make_BP_CallingHistory: the rows the procedure Make_BP_CallingHistory adds.
CREATE TABLE dbo.BP_CallingHistory (ID serial PRIMARY KEY, ProposalID bigint, ProposalStatus int, CalledFromDesignID int,
  CalledFromPostID int, DesignationID int, PostID int, IsCalled int, CallingDate timestamp);
