-- Procedure ChallanHistory(challan id): keeps a copy of the challan's row, as it is now, in
-- B_ProposalChallansHistory (B_ProposalChallans.AddChallanHistory).
CREATE FUNCTION dbo.ChallanHistory(pChallanId bigint) RETURNS void LANGUAGE sql AS $$
  INSERT INTO dbo.B_ProposalChallansHistory
  SELECT nextval(pg_get_serial_sequence('dbo.B_ProposalChallansHistory', 'historyid')), 0, getdate(), C.*
  FROM dbo.B_ProposalChallans C WHERE C.ChallanId = pChallanId $$;

-- ChallanHistory(challan, action type) of the template challans (CALRERAChallan.MakeChallanHistory):
-- MakeChallanHistory with no user named.
CREATE FUNCTION dbo.ChallanHistory(pChallanId bigint, pActionType int) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  PERFORM dbo.MakeChallanHistory(pChallanId, 0, pActionType);
END $$;
