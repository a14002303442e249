CREATE TABLE dbo.NT_ULCNOC (ULCNOCID serial PRIMARY KEY, ULCID int, OwnerID int, OwnerName varchar(500), NOCArea numeric(18,4), Remarks varchar(4000),
  BICheck int, NOCNo varchar(100), ULDDATAVerified int);
