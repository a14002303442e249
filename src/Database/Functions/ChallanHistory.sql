-- Procedure ChallanHistory(challan id [, action type]): keeps a copy of the challan's row, as it is now,
-- in B_ProposalChallansHistory.
CREATE FUNCTION dbo.ChallanHistory(pChallanId bigint, pActionType int DEFAULT 0) RETURNS void LANGUAGE sql AS $$
  INSERT INTO dbo.B_ProposalChallansHistory
  SELECT nextval(pg_get_serial_sequence('dbo.B_ProposalChallansHistory', 'historyid')), pActionType, getdate(), C.*
  FROM dbo.B_ProposalChallans C WHERE C.ChallanId = pChallanId $$;
