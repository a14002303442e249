CREATE TABLE dbo.ELLANO_RECONCILCHALLAN ("Sr.No" serial PRIMARY KEY, ChallanId int, ProposalID int, ChallanNo varchar(50),
  PaymentMode varchar(50), DraftChqNo varchar(50), BankName varchar(200), BranchName varchar(200), ChallanAmount numeric(18,4),
  PaymentDate timestamp, ReconcileDate timestamp, DeptType varchar(50));
