-- SP_WorkflowTemplateDetails(org, document, department, level, type): the steps at this level of the template that
-- SP_GetFlowTemplateID picks for the proposal whose message is the document (any flow type); an org <= 0 matches any org.
CREATE FUNCTION dbo.SP_WorkflowTemplateDetails(pOrgID bigint, pDocID int, pDeptID int, pLevel int, pType int)
RETURNS SETOF dbo.BP_Flow_TemplateDetails LANGUAGE sql STABLE AS $$
  SELECT FD.* FROM dbo.BP_Flow_TemplateDetails FD INNER JOIN dbo.BP_WorkFlow_Template WT ON WT.ID = FD.ParentID
  WHERE FD.CurrentLevel = pLevel AND (pOrgID <= 0 OR WT.OrgID = pOrgID)
    AND FD.ParentID = (SELECT T.TemplateID FROM dbo.ELLANO_TemplateProposals P,
                         dbo.SP_GetFlowTemplateID(P.ProposalID, pType, -1, pDeptID) T WHERE P.DocID = pDocID LIMIT 1)
  ORDER BY FD.ID $$;
