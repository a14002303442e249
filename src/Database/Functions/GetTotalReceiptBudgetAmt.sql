-- GetTotalReceiptBudgetAmt(challan id, receipt id), written from its callers (B_OnlinePaymentDetails.GePaymentDetails):
-- what the receipt paid to the challan's budget heads (B_ChallanReceiptHeads.PaidAmount), 0 when none; the receipt's
-- PaymentAmount less this is the amount left over.
CREATE FUNCTION dbo.GetTotalReceiptBudgetAmt(pChallanId int, pReceiptId int) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT COALESCE(sum(PaidAmount), 0) FROM dbo.B_ChallanReceiptHeads WHERE ChallanId = pChallanId AND ReceiptId = pReceiptId $$;
