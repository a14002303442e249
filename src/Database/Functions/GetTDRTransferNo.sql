-- The TrNo of the first ledger row that a proposal wrote against a DRC (BP_TDROwnerDetails.GetDRCNORecords: TransferNo).
CREATE FUNCTION dbo.GetTDRTransferNo(pProposalID int, pDRCNo varchar, pDRCType int) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT TrNo FROM dbo.TDR_TransactionSummary WHERE ProposalID = pProposalID AND DRCNo = pDRCNo AND DRCType = pDRCType
  ORDER BY TrID LIMIT 1 $$;
