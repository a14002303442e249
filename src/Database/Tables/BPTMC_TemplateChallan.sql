CREATE TABLE dbo.BPTMC_TemplateChallan (ChallanId serial PRIMARY KEY, ProposalID int, CreatedOn timestamp,
  LastModified timestamp, CreatorClsId int, CreatorId int, ChallanNo varchar(50), Challandate timestamp,
  ChallanType varchar(50), TotalChallanAmount numeric(18,4), PaymentMode varchar(50), PayOrderNo varchar(50),
  BranchName varchar(200), BankName varchar(200), VerificationDate timestamp, ChallanStatus int,
  ChallanBudgetHeadID varchar(100), TotalAmountBySystem numeric(18,4), PrevPaidAmount numeric(18,4),
  PrevPaymentDate timestamp, PrevReceiptNo varchar(50), FileNo varchar(50), ArchitectName varchar(200),
  OwnerName varchar(500), OwnerAddress varchar(1000), AssignID int, FirmId int, IsAttemptedOnline smallint,
  IsRecepitAutomatic smallint);
