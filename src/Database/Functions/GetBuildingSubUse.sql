-- GetBuildingSubUse(sub-use code): the name of a building sub-use, from the BP_Misc master row with that ID.
CREATE FUNCTION dbo.GetBuildingSubUse(pBuildingSubUse int) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT Description FROM dbo.BP_Misc WHERE ID = pBuildingSubUse $$;
