CREATE TABLE dbo.NT_DevelopmentAgreement (ProposalID int, IsAgrreementReg int);
