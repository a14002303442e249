CREATE TABLE dbo.NT_TaxClearanceHead (CertificateID serial PRIMARY KEY, ProposalID int, ExtractID int, CertificateRemarks varchar(4000));
