-- Written from its caller, CommonSqlFunctions.Make_BP_CallingHistory (EXEC with proposal, status, called-from designation
-- and post, designation, post, is-called, calling date): adds one row with these values to BP_CallingHistory.
CREATE FUNCTION dbo.Make_BP_CallingHistory(pProposalID bigint, pProposalStatus int, pCalledFromDesignID int, pCalledFromPostID int,
  pDesignationID int, pPostID int, pIsCalled int, pCallingDate timestamp) RETURNS void LANGUAGE sql AS $$
  INSERT INTO dbo.BP_CallingHistory (ProposalID, ProposalStatus, CalledFromDesignID, CalledFromPostID, DesignationID, PostID,
    IsCalled, CallingDate)
  VALUES (pProposalID, pProposalStatus, pCalledFromDesignID, pCalledFromPostID, pDesignationID, pPostID, pIsCalled, pCallingDate);
$$;
