CREATE TABLE dbo.B_ChallanReceiptHeads (Id serial PRIMARY KEY, ReceiptId int, BdHeadId int, PaidAmount numeric(18,4),
  ChallanId int, GLCode varchar(50), FundCode varchar(50));
