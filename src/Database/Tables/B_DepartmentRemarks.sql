CREATE TABLE dbo.B_DepartmentRemarks (ID serial PRIMARY KEY, ProposalID int, DepartmentID int, ReceivedOn timestamp,
  DispatchedOn timestamp, Remark text, Status int, PostID int, DeptName varchar(200), AddressTo varchar(500));
