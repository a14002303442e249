-- getOwnerNames(ids, mode, proposal, detail): the names, joined with ',' in list order, behind a comma-separated id list
-- of one 7/12 extract detail (modes 1, 3) or property card detail (modes 2, 4). Modes 1 and 2 take owner detail ids;
-- modes 3 and 4 take attorney group ids and name the owners of those groups.
CREATE FUNCTION dbo.getOwnerNames(pIDs text, pMode int, pProposalID bigint, pDetailID bigint) RETURNS varchar LANGUAGE sql STABLE AS $$
  WITH lOwnerIDs AS (
    SELECT s.Value AS ID, s.n FROM unnest(string_to_array(pIDs, ',')) WITH ORDINALITY AS s(Value, n) WHERE pMode IN (1, 2)
    UNION ALL
    SELECT o.Value, g.n * 1000 + o.n
    FROM unnest(string_to_array(pIDs, ',')) WITH ORDINALITY AS g(Value, n)
    JOIN (SELECT GroupDetailID, OwnerIDs, 3 AS Mode FROM NT_ExtrctAttorGrpDetails WHERE ProposalID = pProposalID AND ExtractDetailID = pDetailID
          UNION ALL
          SELECT GroupDetailID, OwnerIDs, 4 FROM NT_PrpCrdAttorGrpDetails WHERE ProposalID = pProposalID AND CardDetailID = pDetailID) a
      ON a.Mode = pMode AND a.GroupDetailID::text = trim(g.Value)
    CROSS JOIN LATERAL unnest(string_to_array(a.OwnerIDs, ',')) WITH ORDINALITY AS o(Value, n))
  SELECT string_agg(w.OwnerName, ',' ORDER BY i.n)::varchar
  FROM lOwnerIDs i
  JOIN (SELECT OwnerDetailID, OwnerName, 1 AS Kind FROM NT_ExtrctOwnerDetails WHERE ProposalID = pProposalID AND ExtractDetailID = pDetailID
        UNION ALL
        SELECT OwnerDetailID, OwnerName, 2 FROM NT_PrpCrdOwnerDetails WHERE ProposalID = pProposalID AND CardDetailID = pDetailID) w
    ON w.Kind = 2 - pMode % 2 AND w.OwnerDetailID::text = trim(i.ID)
$$;
