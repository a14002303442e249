CREATE TABLE dbo.GlobalFSI_GARRATEC (ID serial PRIMARY KEY, RegulPer numeric(18,4), AreaFlag int);
