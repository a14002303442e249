-- Counts of an architect's plinth proposals (message type 1, ProposalAppendixA.ProposalMsgTypeEnum), by architect as TargetPostId:
-- in process (status 1 / 4), rejected (2), approved (3).
CREATE VIEW dbo.VW_ArchitectPlinthCount AS
  SELECT TP.ArchitectID AS TargetPostId,
    CASE WHEN TP.ProposalStatus IN ('1', '4') THEN 1 ELSE 0 END AS InProcess,
    CASE WHEN TP.ProposalStatus = '2' THEN 1 ELSE 0 END AS Rejected,
    CASE WHEN TP.ProposalStatus = '3' THEN 1 ELSE 0 END AS Approved
  FROM dbo.ELLANO_TemplateProposals TP JOIN dbo.Message M ON M.MsgID = TP.DocID
  WHERE M.MsgTypID = 1;
