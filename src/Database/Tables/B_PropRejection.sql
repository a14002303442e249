CREATE TABLE dbo.B_PropRejection (Id serial PRIMARY KEY, ProposalId int, MessageId int, RejectionType int, RejectionNo varchar(50),
  RejectionDate timestamp, RejectBy int, VerifyBy int, ValidateBy int, RejectionRemarks text, Version int);
