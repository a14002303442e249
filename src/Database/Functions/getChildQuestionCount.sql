-- getChildQuestionCount(proposal, parent question, parent value): how many answers of the proposal to the
-- parent question hold the value that shows the child question.
CREATE FUNCTION dbo.getChildQuestionCount(pProposalID int, pParentId int, pParentValue varchar) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM dbo.BP_SiteVisitCheckList
  WHERE ProposalID = pProposalID AND SiteVisitID = pParentId AND CAST(Checked AS varchar) = pParentValue $$;
