CREATE TABLE dbo.B_ProposalChallanReceipt (ID serial PRIMARY KEY, ChallanId int, ReceiptNo varchar(50),
  PaymentMode int, PayOrderNo varchar(50), BankName varchar(200), BranchName varchar(200), PaymentAmount numeric(18,4),
  PaymentDate timestamp, ReceiptStatus int, ReconcileDate timestamp, BankID int, InstrumentDate timestamp,
  ReceivedById int, RecvByName varchar(200), CounterNo varchar(50), IsReconcileReq int, IsPostedtoERP int,
  IsCustomLogic int, VerifiedBy int, IsPostedToAccounts int, AccountsGRNNum varchar(50), AccountsScrollNum varchar(50),
  AccountsGRNDate timestamp, AccountsGRNType int, ERPTrnsRefNum varchar(50), VerifiedByName varchar(200),
  PayScheduleID int);
