-- GetBuildingUse(building-use row id): the use name (BP_Misc master row) of that B_SanctionBuildingUse row.
CREATE FUNCTION dbo.GetBuildingUse(pBuildingUseId int) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT M.Description FROM dbo.B_SanctionBuildingUse U JOIN dbo.BP_Misc M ON M.ID = U.BuildingUse
  WHERE U.BuildingUseId = pBuildingUseId $$;
