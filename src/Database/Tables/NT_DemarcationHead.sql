CREATE TABLE dbo.NT_DemarcationHead (DemarcationID serial PRIMARY KEY, ProposalID int, NoOfDemarcations int, SubmissionDate timestamp,
  DemarcationRemarks varchar(1000));
