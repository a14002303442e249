CREATE TABLE dbo.NT_CharityRegistration (CharityRegID serial PRIMARY KEY, ProposalID int, RegDate timestamp, TrustRegNo varchar(100),
  RegUnder varchar(200), ExtraFSIDemand smallint, NOCAttached smallint, AimsObjectAttached smallint, CharityRegRemarks varchar(1000));
