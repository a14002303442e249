CREATE TABLE dbo.BP_SanctionDetails (ProposalID int PRIMARY KEY, CCNO varchar(50), CCDate timestamp, CertificateType int);
