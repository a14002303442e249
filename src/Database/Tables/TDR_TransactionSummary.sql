CREATE TABLE dbo.TDR_TransactionSummary (TrID serial PRIMARY KEY, FirmID int, ProposalID int, TrNo varchar(50), TrDate timestamp,
  TrVerificationDate timestamp, TrType int, TrRemarks varchar(1000), TrArea numeric(18,4), TrStatus int, DRCNo varchar(50),
  DRCType int, ApplicationType int, IsBaseline smallint, ValidityDate timestamp, IsRevalidate smallint, AvailableArea numeric(18,4),
  ReservationID int, OwnershipLand varchar(500), CurrentMarketRate numeric(18,4), MRateCrtDate timestamp, ReadyRecRate numeric(18,4),
  CertificateFilePath varchar(500));
