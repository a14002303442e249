-- Pre-approval counts of an architect's proposals: one row per proposal, flags by its status
-- (clsEnums.enProposalStatus: 1 Pending / 4 UnderReview in process, 2 Rejected), scrutiny done, drawing verified
-- (clsEnums.enDwgVerifyState 2 Approved).
CREATE VIEW dbo.VW_ProposalCount AS
  SELECT TP.ArchitectID AS ArchitectId,
    CASE WHEN TP.ProposalStatus IN ('1', '4') THEN 1 ELSE 0 END AS InProcess,
    CASE WHEN TP.ProposalStatus = '2' THEN 1 ELSE 0 END AS Rejected,
    CASE WHEN BPS.ScrutinyDoneDate > '1900-01-01' THEN 1 ELSE 0 END AS ScrutinyDone,
    CASE WHEN BPS.DwgVerifyState = 2 THEN 1 ELSE 0 END AS DrawingVerified
  FROM dbo.ELLANO_TemplateProposals TP LEFT JOIN dbo.BP_Proposal_Status BPS ON BPS.ProposalID = TP.ProposalID;
