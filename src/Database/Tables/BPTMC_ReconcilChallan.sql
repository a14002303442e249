CREATE TABLE dbo.BPTMC_ReconcilChallan (SrNo serial PRIMARY KEY, ChallanId int, ProposalID int, ChallanNo varchar(50),
  ReceiptNo varchar(50), PaymentMode varchar(50), PayOrderNo varchar(50), BankName varchar(200), BranchName varchar(200),
  ChallanAmount numeric(18,4), ChallanDate timestamp, ReconcileDate timestamp, DeptType varchar(50), ReceivedBy int,
  ReconcilAmmount numeric(18,4), IsReconcil smallint);
