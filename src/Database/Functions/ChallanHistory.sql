-- ChallanHistory(challan, action type): MakeChallanHistory with no user named.
CREATE FUNCTION dbo.ChallanHistory(pChallanId bigint, pActionType int) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  PERFORM dbo.MakeChallanHistory(pChallanId, 0, pActionType);
END $$;
