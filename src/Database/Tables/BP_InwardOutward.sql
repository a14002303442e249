CREATE TABLE dbo.BP_InwardOutward (ID serial PRIMARY KEY, ProposalID bigint, InwardOutwardDate timestamp, IssuedBy int,
  Remarks varchar(4000));
