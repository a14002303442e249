CREATE TABLE dbo.NT_SEAppointLetter (SEAppointmentID serial PRIMARY KEY, ProposalID int, SEAppointmentDate timestamp, SEID int,
  IsSiteAddressMentioned int, SEAppointmentRemarks varchar(1000));
