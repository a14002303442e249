CREATE TABLE dbo.CN_PermitIssue (ID serial PRIMARY KEY, ProposalID int, Name varchar(500), Address varchar(1000), EmailID varchar(200),
  Mobile varchar(50), Mandal int, Village int, Zone int, District int, Objection varchar(4000), Suggestion varchar(4000),
  CreatedOn timestamp, Reference varchar(500), Field1 varchar(500), Field2 varchar(500), Field3 varchar(500), SubType int,
  MsgID int, Class int, Type int, ModifiedOn timestamp, OrgId int, PersonId int);
