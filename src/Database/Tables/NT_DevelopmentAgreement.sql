CREATE TABLE dbo.NT_DevelopmentAgreement (DevAgreementID serial PRIMARY KEY, ProposalID int, IsAgrreementReg int, AreaMentioned numeric(18,4),
  NameOfDeveloper varchar(500), AddressOfDeveloper varchar(1000), DevAgreementRemarks varchar(1000));
