CREATE TABLE dbo.NT_StructuralStability (StructStabilityID serial PRIMARY KEY, ProposalID int, ReportDate timestamp, SEID int,
  ReportSignBy varchar(200), ExistingFloorGiven smallint, ExistingFloorUnstable smallint, ReportRemarks varchar(1000));
