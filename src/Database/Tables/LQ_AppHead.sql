CREATE TABLE dbo.LQ_AppHead (Id serial PRIMARY KEY, ProposalId int, IsAnyacqland smallint, LandAcqStatus int,
  IsPlanedRoadwidening smallint, TypeOfPlan int, IsDPReservation smallint, TypeOfReservation varchar(200));
