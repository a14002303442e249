CREATE TABLE dbo.NT_SEAppointLetter (ProposalID int, SEAppointmentDate timestamp);
