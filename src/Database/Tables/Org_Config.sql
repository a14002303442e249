-- Office working hours that clsConfiguration.GetInwardDate reads: WorkStart and WorkEnd as 'hh:mm' text (AM / PM may follow).
CREATE TABLE dbo.Org_Config (ID serial PRIMARY KEY, WorkStart varchar(20), WorkEnd varchar(20));
