CREATE TABLE dbo.TDR_Advertisement (Id serial PRIMARY KEY, FirmId int, DRCType int, DRCNo varchar(50), Selling_Type int,
  Selling_Area numeric(18,4), OfferDate timestamp, Offer_ValidityDate timestamp, Remarks varchar(1000), Status int);
