CREATE TABLE dbo.NT_ULC (ULCID serial PRIMARY KEY, ProposalID int, ExtractDetailID int, DocumentStatus int, DocumentType int, GroupNo int, OwnerName varchar(500));
