-- The area a DRC was issued with: its approved baseline rows (TDR_TransactionSummary.GetAvailableDRCHolderList: TotalArea).
CREATE FUNCTION dbo.GetTotalDRCArea(pDRCNo varchar, pDRCType int) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT COALESCE(SUM(TrArea), 0) FROM dbo.TDR_TransactionSummary
  WHERE DRCNo = pDRCNo AND DRCType = pDRCType AND IsBaseline = 1 AND TrStatus = 3 $$;
