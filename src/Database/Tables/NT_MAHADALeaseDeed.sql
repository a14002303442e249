CREATE TABLE dbo.NT_MAHADALeaseDeed (MahadaID serial PRIMARY KEY, ProposalID int, LeaseEndDate timestamp, MahadaRemark varchar(1000));
