CREATE TABLE dbo.NT_US19Detail (ULCOrderID int, Exemptions int, Area numeric(18,4));
