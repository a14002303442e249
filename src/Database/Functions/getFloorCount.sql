-- getFloorCount(building id): how many sanctioned floors the building has.
CREATE FUNCTION dbo.getFloorCount(pBuildingId int) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM dbo.B_SanctionFloors WHERE BuildingId = pBuildingId $$;
