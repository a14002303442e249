CREATE TABLE dbo.NT_WaterYieldReport (ReportID serial PRIMARY KEY, ProposalID int, ReportDate timestamp, CompanyName varchar(200),
  Quantity varchar(100), Method varchar(200), ReportRemarks varchar(1000));
