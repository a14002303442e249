CREATE TABLE dbo.B_ConsultantDetails (Id serial PRIMARY KEY, ProposalId int, ConsultantId int, ConsultantName varchar(200),
  Address varchar(500), Email varchar(100), MobileNumber varchar(50), Expirydate timestamp, ResidentialAddress varchar(500),
  RegistrationNumber varchar(50), LicenseDate timestamp, ValidUpTo timestamp, PANCardNo varchar(20), AadharCardNo varchar(20),
  ConsultantType int, LocalBodyType int, LocalBodyName varchar(200), MessageId int, ConsIdnCode varchar(50));
