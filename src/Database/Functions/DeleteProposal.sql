-- DeleteProposal(proposal, message): removes the proposal's message as DeleteProcess does, then its annexure A1/A2/B
-- rows, its message links and the proposal row. Returns the number of proposal rows removed.
CREATE FUNCTION dbo.DeleteProposal(pProposalID int, pMsgID int) RETURNS int LANGUAGE plpgsql AS $$
DECLARE liCount int;
BEGIN
  PERFORM dbo.DeleteProcess(pMsgID);
  DELETE FROM dbo.BP_Proposal_AnnexureA1 WHERE ProposalID = pProposalID;
  DELETE FROM dbo.BP_Proposal_AnnexureA2 WHERE ProposalID = pProposalID;
  DELETE FROM dbo.BP_Proposal_AnnexureB WHERE ProposalID = pProposalID;
  DELETE FROM dbo.BP_ProposalMessages WHERE ProposalID = pProposalID;
  DELETE FROM dbo.ELLANO_TemplateProposals WHERE ProposalID = pProposalID;
  GET DIAGNOSTICS liCount = ROW_COUNT;
  RETURN liCount;
END $$;
