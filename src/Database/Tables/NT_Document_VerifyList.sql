CREATE TABLE dbo.NT_Document_VerifyList (DocVerifyID serial PRIMARY KEY, ProposalID bigint, DocumentID bigint, SentOn timestamp,
  ReceivedOn timestamp, Remarks varchar(1000));
