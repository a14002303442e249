-- getNoOfFloorsCount(proposal id): the most floors any sanctioned building of the proposal has (0 when none).
CREATE FUNCTION dbo.getNoOfFloorsCount(pProposalId int) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT COALESCE(max((SELECT count(*) FROM dbo.B_SanctionFloors F WHERE F.BuildingId = B.BuildingId)), 0)::int
  FROM dbo.B_SanctionBuildings B JOIN dbo.B_SanctionPlots P ON P.PlotId = B.PlotId WHERE P.ProposalId = pProposalId $$;
