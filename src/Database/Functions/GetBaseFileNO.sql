-- The file number (BCPNO) of the proposal whose sanction issued the DRC, looked up as TDR_TransactionSummary.GetFolioNo does
-- (GetAvailableDRCHolderList: FileNO).
CREATE FUNCTION dbo.GetBaseFileNO(pDRCNo varchar, pDRCType int) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT BP.BCPNO FROM dbo.ELLANO_TemplateProposals BP INNER JOIN dbo.BP_SanctionDetails SD ON SD.ProposalID = BP.ProposalID
  WHERE SD.CCNO = pDRCNo AND SD.CertificateType = pDRCType LIMIT 1 $$;
