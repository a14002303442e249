CREATE TABLE dbo.NT_PrpCrdAttorDetails (CardID int, CardDetailID int, HolderName varchar(500), BIChecked smallint, Area numeric(18,4), RegNo varchar(100));
