-- getFloorFlatCount(floor id): how many sanctioned units the floor has.
CREATE FUNCTION dbo.getFloorFlatCount(pFloorId int) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM dbo.B_SanctionUnits WHERE FloorId = pFloorId $$;
