CREATE TABLE dbo.BPTMC_Discr_RuleStatus (ProposalID int, RuleID int, ApprovalStatus varchar(1));
