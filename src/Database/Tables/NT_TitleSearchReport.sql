CREATE TABLE dbo.NT_TitleSearchReport (ReportID serial PRIMARY KEY, ProposalID int, ReportDate timestamp, AdvFirstName varchar(100),
  AdvMiddleName varchar(100), AdvLastName varchar(100), SearchReceiptNo varchar(100), ReportRemarks varchar(1000));
