CREATE TABLE dbo.NT_DemarcationDetails (DemarcationDetailID serial PRIMARY KEY, DemarcationID int, MeasurementRegNo varchar(100),
  MeasurementDate timestamp);
