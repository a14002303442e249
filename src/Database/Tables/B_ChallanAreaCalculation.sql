CREATE TABLE dbo.B_ChallanAreaCalculation (ID serial PRIMARY KEY, ChallanId int, PlotUse int, Area numeric(18,4), Type int);
