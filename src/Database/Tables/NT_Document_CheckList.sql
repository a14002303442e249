CREATE TABLE dbo.NT_Document_CheckList (DocumentId int, ProposalId int, AttachedFlag smallint);
