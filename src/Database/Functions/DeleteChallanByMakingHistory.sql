-- DeleteChallanByMakingHistory(challan, deleted by): keeps the challan in history (action Delete = 1), then deletes
-- its budget-head rows and the challan.
CREATE FUNCTION dbo.DeleteChallanByMakingHistory(pChallanId bigint, pDeletedBy bigint) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  PERFORM dbo.MakeChallanHistory(pChallanId, pDeletedBy, 1);
  DELETE FROM dbo.BPTMC_ChallanBudgetDetails WHERE ChallanID = pChallanId;
  DELETE FROM dbo.BPTMC_TemplateChallan WHERE ChallanId = pChallanId;
END $$;
