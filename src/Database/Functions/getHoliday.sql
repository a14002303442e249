-- getHoliday(from, to): how many holidays (Mst_Holiday) fall on the days from one date to the other, either way round.
CREATE FUNCTION dbo.getHoliday(pFrom timestamp, pTo timestamp) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM dbo.Mst_Holiday
  WHERE HolidayDate BETWEEN least(pFrom, pTo)::date AND greatest(pFrom, pTo)::date $$;
