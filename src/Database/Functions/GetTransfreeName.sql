-- The owner names that a proposal's TDR owner groups of that application type carry (TDR_TransactionSummary lists: OwnerName).
CREATE FUNCTION dbo.GetTransfreeName(pProposalID int, pTrType int, pApplicationType int) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT string_agg(OwnerNames, ', ' ORDER BY OwnerGroupID)::varchar FROM dbo.BP_TDROwnerDetails
  WHERE ProposalID = pProposalID AND ApplicationType = pApplicationType $$;
