CREATE TABLE dbo.NT_ArchOrLERegistration (RegistrationID serial PRIMARY KEY, ProposalID int, ArchOrEngrSelected smallint,
  ArchOrEngrID int, RegistrationRemarks varchar(1000));
