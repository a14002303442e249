CREATE TABLE dbo.ELLANO_TemplateProposals (ProposalID serial PRIMARY KEY, DocId int, BCPNO varchar(50), TempNo varchar(50), InwardDate timestamp);
