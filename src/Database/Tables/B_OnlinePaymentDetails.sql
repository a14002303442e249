CREATE TABLE dbo.B_OnlinePaymentDetails (Id serial PRIMARY KEY, ChallanId int, FirstName varchar(100), LastName varchar(100),
  EmailId varchar(200), Address1 varchar(500), City varchar(100), mobileNo varchar(20), TransactionID varchar(100),
  pgRespCode varchar(50), authIdCode varchar(50), paymentMode varchar(50), TxGateway varchar(50), cardType varchar(50),
  CardNumber varchar(50), OriginalAmount numeric(18,4), TransactionDate timestamp, TxMsg varchar(1000), PinCode varchar(20),
  Status int, ReceiptId int, RefID varchar(100), PGIToken varchar(1000));
