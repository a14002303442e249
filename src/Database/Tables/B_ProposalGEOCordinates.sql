CREATE TABLE dbo.B_ProposalGEOCordinates (Id serial PRIMARY KEY, ProposalId int, PlotId int, Corner varchar(50),
  Latitude numeric(18,8), Longitude numeric(18,8), CapturedBy int, Remarks varchar(1000), LatitudeMM numeric(18,4), LatitudeSS numeric(18,4),
  LongitudeMM numeric(18,4), LongitudeSS numeric(18,4), PropBldgID int);
