CREATE TABLE dbo.B_ProjectPriorApprovals (APID serial PRIMARY KEY, PropID int, MsgID int, ServClassification varchar(200),
  SanctionNum varchar(100), SanctionDate timestamp, SanctionBy varchar(200), Remarks varchar(1000), Attachment varchar(500));
