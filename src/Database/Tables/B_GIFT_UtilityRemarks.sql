CREATE TABLE dbo.B_GIFT_UtilityRemarks (Id serial PRIMARY KEY, ProposalId int, RemarkType int, Remarks text, AuthorityId int);
