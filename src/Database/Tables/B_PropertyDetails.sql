CREATE TABLE dbo.B_PropertyDetails (Id serial PRIMARY KEY, ProposalId int, PropertyId varchar(100), Status int,
  VerifyDate timestamp, Remarks varchar(1000), VerifiedBy int);
