-- SP_GetFlowTemplateID(proposal, type, flow type, department): the active workflow template (lowest ID) for a
-- proposal of ELLANO_TemplateProposals: its zone (WardID), ward (AreaCode) and municipal property (Boundres) match
-- the template's ZoneID, WardID and MunicipalProperty, and its PlotArea lies in the inclusive PlotArea..PlotAreaTo
-- range. Type, flow type and department filter when not -1. No row when nothing matches.
CREATE FUNCTION dbo.SP_GetFlowTemplateID(pProposalID bigint, pType int, pFlowType int, pDepartmentID int)
RETURNS TABLE (TemplateID int) LANGUAGE sql STABLE AS $$
  SELECT WT.ID FROM dbo.BP_WorkFlow_Template WT
  INNER JOIN dbo.ELLANO_TemplateProposals P ON P.ProposalID = pProposalID
    AND WT.ZoneID = P.WardID AND WT.WardID = P.AreaCode AND WT.MunicipalProperty = P.Boundres
    AND P.PlotArea BETWEEN WT.PlotArea AND WT.PlotAreaTo
  WHERE (pType = -1 OR WT.Type = pType) AND (pFlowType = -1 OR WT.FlowType = pFlowType)
    AND (pDepartmentID = -1 OR WT.DepartmentID = pDepartmentID) AND WT.IsActive = 1
  ORDER BY WT.ID LIMIT 1 $$;
