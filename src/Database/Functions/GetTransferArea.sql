-- The area a holder has transferred away from a DRC: its approved transfer debits, as a positive figure
-- (TDR_TransactionSummary.GetAvailableDRCHolderList: TransferArea).
CREATE FUNCTION dbo.GetTransferArea(pDRCNo varchar, pDRCType int, pFirmID int) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT COALESCE(-SUM(TrArea), 0) FROM dbo.TDR_TransactionSummary
  WHERE DRCNo = pDRCNo AND DRCType = pDRCType AND FirmID = pFirmID AND ApplicationType = 1 AND TrArea < 0 AND TrStatus = 3 $$;
