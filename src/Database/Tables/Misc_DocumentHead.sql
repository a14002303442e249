CREATE TABLE dbo.Misc_DocumentHead (Id serial PRIMARY KEY, ProposalId bigint, DocDate timestamp, Status int, AcceptBy int,
  AttachBy int, AcceptDate timestamp, MsgId int, VerNum int, EnteredBy int);
