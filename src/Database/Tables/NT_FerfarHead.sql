CREATE TABLE dbo.NT_FerfarHead (FerfarID serial PRIMARY KEY, ProposalID int, NoOfFerfar int, FerfarRemarks varchar(4000));
