-- CountPendingDays(from, to): the days from one date to the other, less the holidays (Mst_Holiday) among them.
CREATE FUNCTION dbo.CountPendingDays(pFrom timestamp, pTo timestamp) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT (pTo::date - pFrom::date) - (SELECT count(*)::int FROM dbo.Mst_Holiday
    WHERE HolidayDate > pFrom::date AND HolidayDate <= pTo::date) $$;
