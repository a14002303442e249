-- YEAR(date): the year as a number, as T-SQL's built-in gives it.
CREATE FUNCTION dbo.year(timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT extract(year FROM $1)::int $$;
