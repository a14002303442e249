CREATE TABLE dbo.ELLANO_TemplateChallan (ChallanId serial PRIMARY KEY, BCP_No varchar(50), Area varchar(100),
  Owner_Name varchar(500), Architect_Name varchar(200), Address varchar(1000), DeptType varchar(10), ProposalID int,
  CreatedOn timestamp, LastModified timestamp, CreatorClsId int, CreatorId int, ChallanNo varchar(50),
  Challandate timestamp, ChallanType varchar(50), TotalChallanAmount numeric(18,4), TotalRadaRodaCharges numeric(18,4),
  PaymentMode varchar(50), ChqDDNo varchar(50), BranchName varchar(200), BankName varchar(200), PaymentDate timestamp,
  ChallanStatus int);
