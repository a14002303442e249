-- SP_WorkflowDesignationID(proposal, level, template): the designations of the template's steps at this level.
CREATE FUNCTION dbo.SP_WorkflowDesignationID(pProposalID bigint, pLevel int, pTemplateID int)
RETURNS TABLE (DesignationID int) LANGUAGE sql STABLE AS $$
  SELECT FD.DesignationID FROM dbo.BP_Flow_TemplateDetails FD
  WHERE FD.ParentID = pTemplateID AND FD.CurrentLevel = pLevel ORDER BY FD.ID $$;
-- SP_WorkflowDesignationID(org, document, department, level, type): the designations of the steps
-- SP_WorkflowTemplateDetails gives for the same arguments.
CREATE FUNCTION dbo.SP_WorkflowDesignationID(pOrgID bigint, pDocID int, pDeptID int, pLevel int, pType int)
RETURNS TABLE (DesignationID int) LANGUAGE plpgsql STABLE AS $$
BEGIN
  RETURN QUERY SELECT D.DesignationID FROM dbo.SP_WorkflowTemplateDetails(pOrgID, pDocID, pDeptID, pLevel, pType) D;
END $$;
