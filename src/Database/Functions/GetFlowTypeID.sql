-- GetFlowTypeID(document): the flow type of the template SP_GetFlowTemplateID picks, with no type, flow type or
-- department filter, for the proposal whose message is the document. NULL when none matches.
CREATE FUNCTION dbo.GetFlowTypeID(pDocID int) RETURNS int LANGUAGE plpgsql STABLE AS $$
BEGIN
  RETURN (SELECT WT.FlowType FROM dbo.ELLANO_TemplateProposals P, dbo.SP_GetFlowTemplateID(P.ProposalID, -1, -1, -1) T
          INNER JOIN dbo.BP_WorkFlow_Template WT ON WT.ID = T.TemplateID
          WHERE P.DocID = pDocID LIMIT 1);
END $$;
