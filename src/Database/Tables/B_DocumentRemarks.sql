CREATE TABLE dbo.B_DocumentRemarks (ID serial PRIMARY KEY, DocumentID int, ProposalID int, Remarks text, RemarkBy int,
  RemarkDate timestamp, MsgID int, FlowID int, IsComplied smallint);
