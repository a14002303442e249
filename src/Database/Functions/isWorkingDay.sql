-- isWorkingDay(date): the first day from the given date on that is not a holiday (Mst_Holiday), at midnight.
CREATE FUNCTION dbo.isWorkingDay(pDate timestamp) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT min(d)::timestamp FROM generate_series(pDate::date, pDate::date + 366, interval '1 day') AS d
  WHERE d::date NOT IN (SELECT HolidayDate FROM dbo.Mst_Holiday WHERE HolidayDate IS NOT NULL) $$;
