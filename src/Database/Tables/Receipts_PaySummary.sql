CREATE TABLE dbo.Receipts_PaySummary (ID serial PRIMARY KEY, ReceiptID int, ChallanID int, PaymentMode int,
  InstrumentNo varchar(50), BankName varchar(200), BranchName varchar(200), Amount numeric(18,4), ReceiptDate timestamp);
