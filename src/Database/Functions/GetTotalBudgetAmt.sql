-- GetTotalBudgetAmt(challan id), written from its callers (B_OnlinePaymentDetails.GePaymentDetails, GeGenerateCSVReport):
-- the challan's budget heads (B_ProposalChallanHeads.AmountBySystem) added up, 0 when none; a payment less this is the
-- amount left over.
CREATE FUNCTION dbo.GetTotalBudgetAmt(pChallanId int) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT COALESCE(sum(AmountBySystem), 0) FROM dbo.B_ProposalChallanHeads WHERE ChallanId = pChallanId $$;
