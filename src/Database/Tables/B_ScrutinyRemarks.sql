CREATE TABLE dbo.B_ScrutinyRemarks (ID serial PRIMARY KEY, ProposalId int, NoType int, Remarks text, RemarksDate timestamp,
  AuthorityId int, AuthName varchar(200), LanguageId int, Description text, Attachment varchar(500), Status int, MessageId int,
  Remarks1 text, Description1 text, FlowId int);
