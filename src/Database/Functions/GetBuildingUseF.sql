-- GetBuildingUseF(use code): the name of a building use, from the BP_Misc master row with that ID.
CREATE FUNCTION dbo.GetBuildingUseF(pBuildingUse int) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT Description FROM dbo.BP_Misc WHERE ID = pBuildingUse $$;
