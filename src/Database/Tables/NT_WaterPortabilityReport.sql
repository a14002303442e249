CREATE TABLE dbo.NT_WaterPortabilityReport (ReportID serial PRIMARY KEY, ProposalID int, ReportDate timestamp, LabName varchar(200),
  IsPortable smallint, SpecialCondition varchar(1000), ReportRemarks varchar(1000));
