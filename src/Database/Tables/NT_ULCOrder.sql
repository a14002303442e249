CREATE TABLE dbo.NT_ULCOrder (ULCOrderID serial PRIMARY KEY, ULCID int, UnderSection int, OrderNo varchar(100), Remarks varchar(4000), BICheck int, ULDDATAVerified int, GroupNo int);
