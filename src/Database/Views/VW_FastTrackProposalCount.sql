-- Counts of an architect's fast-track proposals (FastTrackNo given): in process (status 1 / 4), on hold (5),
-- plan approved (enDwgVerifyState 2), approved (3).
CREATE VIEW dbo.VW_FastTrackProposalCount AS
  SELECT TP.ArchitectID AS ArchitectId,
    CASE WHEN TP.ProposalStatus IN ('1', '4') THEN 1 ELSE 0 END AS InProcess,
    CASE WHEN TP.ProposalStatus = '5' THEN 1 ELSE 0 END AS OnHold,
    CASE WHEN BPS.DwgVerifyState = 2 THEN 1 ELSE 0 END AS PlanApproved,
    CASE WHEN TP.ProposalStatus = '3' THEN 1 ELSE 0 END AS Approved
  FROM dbo.ELLANO_TemplateProposals TP LEFT JOIN dbo.BP_Proposal_Status BPS ON BPS.ProposalID = TP.ProposalID
  WHERE COALESCE(TP.FastTrackNo, '') <> '';
