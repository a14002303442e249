CREATE TABLE dbo.B_SiteInformation (ProposalId int PRIMARY KEY, Field1 varchar(500), Field2 varchar(500), Field3 varchar(500),
  Field4 varchar(500), Field5 varchar(500), Field6 varchar(500), Field7 varchar(500), PinCode varchar(10), Field8 varchar(500),
  Field9 varchar(500), Field10 varchar(500), Field11 varchar(500), Field12 varchar(500), Field13 varchar(500),
  Field14 varchar(500), Field15 varchar(500), Field16 varchar(500), Field17 varchar(500), Field18 varchar(500),
  Field19 varchar(500), Siteaddress varchar(1000));
