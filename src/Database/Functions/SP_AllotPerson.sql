-- SP_AllotPerson(proposal, message, designations): the members of active allocation policies that are free in the
-- current round (IsAlloted = 1) and active, whose designation is one of the comma-separated designations.
-- BPM_FlowAlotPolicy.GetFlowPolicyGroup picks one of these rows at random. The proposal and message are not read.
CREATE FUNCTION dbo.SP_AllotPerson(pProposalID int, pMessageID int, pDesignationID varchar) RETURNS SETOF dbo.BPM_FlowPolicyGroup
LANGUAGE sql STABLE AS $$
  SELECT FPG.* FROM dbo.BPM_FlowPolicyGroup FPG INNER JOIN dbo.BPM_FlowAlotPolicy AP ON AP.ID = FPG.PolicyID
  WHERE AP.IsActive = 1 AND FPG.IsActive = 1 AND FPG.IsAlloted = 1
    AND CAST(FPG.DesignationID AS varchar) IN (SELECT Value FROM dbo.FN_Split(pDesignationID, ','))
  ORDER BY FPG.ID $$;
