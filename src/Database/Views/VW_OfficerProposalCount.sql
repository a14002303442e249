-- Counts of the proposals sent to an officer's post (Message_Flow_Target.TargetPostId), by message type:
-- in process (status 1 / 4), rejected (2), plan approved (enDwgVerifyState 2), approved (3).
CREATE VIEW dbo.VW_OfficerProposalCount AS
  SELECT MT.TargetPostId, M.MsgTypID AS MsgTypId, M.MsgSubTypID AS MsgSubTypId,
    CASE WHEN TP.ProposalStatus IN ('1', '4') THEN 1 ELSE 0 END AS InProcess,
    CASE WHEN TP.ProposalStatus = '2' THEN 1 ELSE 0 END AS Rejected,
    CASE WHEN BPS.DwgVerifyState = 2 THEN 1 ELSE 0 END AS PlanApproved,
    CASE WHEN TP.ProposalStatus = '3' THEN 1 ELSE 0 END AS Approved
  FROM dbo.ELLANO_TemplateProposals TP JOIN dbo.Message M ON M.MsgID = TP.DocID
  JOIN dbo.Message_Flow_Target MT ON MT.MsgID = M.MsgID
  LEFT JOIN dbo.BP_Proposal_Status BPS ON BPS.ProposalID = TP.ProposalID;
