-- GetCaseType(ProposalId): the case type recorded on the proposal.
CREATE FUNCTION dbo.GetCaseType(int) RETURNS varchar LANGUAGE sql STABLE AS
  $$ SELECT CaseType FROM dbo.ELLANO_TemplateProposals WHERE ProposalID = $1 $$;
