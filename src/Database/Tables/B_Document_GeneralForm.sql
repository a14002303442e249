CREATE TABLE dbo.B_Document_GeneralForm (ID serial PRIMARY KEY, ProposalId int, OrderNo varchar(100), OrderDate timestamp,
  Type int, DocumentId int, Remarks varchar(1000));
