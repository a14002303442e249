CREATE TABLE dbo.PT_AppHead (Id serial PRIMARY KEY, ProposalId int, PropertyTaxNo varchar(50), IsCurrentYearBillPaid smallint,
  ReceiptNo varchar(50), ReceiptDate timestamp, OwnerName varchar(200), Dues numeric(18,4), PaymentMode varchar(50),
  PaymentStatus varchar(50));
