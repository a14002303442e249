-- GetObjectionListData(proposal): the public objections and suggestions recorded against a proposal, oldest first.
CREATE FUNCTION dbo.GetObjectionListData(pProposalID int) RETURNS TABLE (ID int, ProposalID int, Name varchar, Address varchar,
  Objection varchar, Suggestion varchar, CreatedOn timestamp, Type int, SubType int) LANGUAGE sql STABLE AS $$
  SELECT CP.ID, CP.ProposalID, CP.Name, CP.Address, CP.Objection, CP.Suggestion, CP.CreatedOn, CP.Type, CP.SubType
  FROM dbo.CN_PermitIssue CP WHERE CP.ProposalID = pProposalID ORDER BY CP.ID $$;
