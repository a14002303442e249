-- MakeChallanHistory(challan, modified by, action type): keeps the CALRERA challan as it stands now, with its
-- budget-head rows, as one history row (action type: CALRERAChallan.enChallanHistoryType, 1 Delete, 2 Update).
CREATE FUNCTION dbo.MakeChallanHistory(pChallanId bigint, pModifyBy bigint, pActionType int) RETURNS void LANGUAGE sql AS $$
  INSERT INTO dbo.BPTMC_ChallanHistory (ChallanId, ProposalID, ActionType, ModifiedBy, HistoryDate, Challan, BudgetDetails)
  SELECT C.ChallanId, C.ProposalID, pActionType, pModifyBy, localtimestamp(3), to_jsonb(C),
    (SELECT COALESCE(jsonb_agg(to_jsonb(B) ORDER BY B.BudgetID), '[]'::jsonb) FROM dbo.BPTMC_ChallanBudgetDetails B
      WHERE B.ChallanID = C.ChallanId)
  FROM dbo.BPTMC_TemplateChallan C WHERE C.ChallanId = pChallanId;
$$;
