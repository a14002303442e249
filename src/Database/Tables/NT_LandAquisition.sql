CREATE TABLE dbo.NT_LandAquisition (ProposalID int, RoadWideningMap smallint, ReservationMap smallint);
