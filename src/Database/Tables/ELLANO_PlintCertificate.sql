CREATE TABLE dbo.ELLANO_PlintCertificate (PlinthCertificateID serial PRIMARY KEY, ProposalID int, CreatedOn timestamp,
  LastModifiedOn timestamp, InwardNo varchar(50), ApplicationDate timestamp, ApplicationType int, PartNo varchar(50),
  PartDesc varchar(500), PlinthArea numeric(18,4), CertificateType int, PCCNo varchar(50), PCCDate timestamp,
  StructEngrID int, ApplicantID int, ApplicantType smallint, NumOfFloors varchar(50), CFOCertNum varchar(50),
  CFOCertDate timestamp, MemberName varchar(200), MemLicenseNo varchar(100), MessageId int, CCPermitNum varchar(50),
  CCPermitDate timestamp);
