CREATE TABLE dbo.NT_BForm (ProposalID int, ChallanNo varchar(100), ChallanDate timestamp, IsBettermentReq smallint);
