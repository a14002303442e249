-- USP_BuildingUse(proposal id): one row per use of each sanctioned building of the proposal, with the use names
-- and the count and built-up area of the floors under that use.
CREATE FUNCTION dbo.USP_BuildingUse(ProposalId bigint) RETURNS TABLE (IsCheckBy int, BuildingId int, BuildingName varchar,
  BuildingUse varchar, BuildingSubUse varchar, No_Of_Tenements numeric, FloorCount int, FloorBUA numeric) LANGUAGE sql STABLE AS $$
  SELECT P.IsCheckBy, B.BuildingId, B.Name, MU.Description, MS.Description, U.No_Of_Tenements,
    (SELECT count(*)::int FROM dbo.B_SanctionFloors F WHERE F.BuildingUseId = U.BuildingUseId),
    (SELECT COALESCE(sum(F.FLOORBUA), 0) FROM dbo.B_SanctionFloors F WHERE F.BuildingUseId = U.BuildingUseId)
  FROM dbo.B_SanctionPlots P JOIN dbo.B_SanctionBuildings B ON B.PlotId = P.PlotId
  JOIN dbo.B_SanctionBuildingUse U ON U.BuildingId = B.BuildingId
  LEFT JOIN dbo.BP_Misc MU ON MU.ID = U.BuildingUse LEFT JOIN dbo.BP_Misc MS ON MS.ID = U.BuildingSubUse
  WHERE P.ProposalId = USP_BuildingUse.ProposalId ORDER BY P.IsCheckBy, B.BuildingId, U.BuildingUseId $$;
