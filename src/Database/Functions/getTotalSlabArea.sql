-- getTotalSlabArea(proposal id): the slab area of every sanctioned floor of the proposal's plots (0 when none).
CREATE FUNCTION dbo.getTotalSlabArea(pProposalId int) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT COALESCE(sum(F.SlabArea), 0) FROM dbo.B_SanctionFloors F
  JOIN dbo.B_SanctionBuildings B ON B.BuildingId = F.BuildingId
  JOIN dbo.B_SanctionPlots P ON P.PlotId = B.PlotId WHERE P.ProposalId = pProposalId $$;
