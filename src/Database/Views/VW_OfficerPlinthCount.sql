-- Counts of the plinth proposals (message type 1, ProposalAppendixA.ProposalMsgTypeEnum) sent to an officer's post:
-- in process (status 1 / 4), rejected (2), approved (3).
CREATE VIEW dbo.VW_OfficerPlinthCount AS
  SELECT MT.TargetPostId AS TargetPostId,
    CASE WHEN TP.ProposalStatus IN ('1', '4') THEN 1 ELSE 0 END AS InProcess,
    CASE WHEN TP.ProposalStatus = '2' THEN 1 ELSE 0 END AS Rejected,
    CASE WHEN TP.ProposalStatus = '3' THEN 1 ELSE 0 END AS Approved
  FROM dbo.ELLANO_TemplateProposals TP JOIN dbo.Message M ON M.MsgID = TP.DocID
  JOIN dbo.Message_Flow_Target MT ON MT.MsgID = M.MsgID
  WHERE M.MsgTypID = 1;
