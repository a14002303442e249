-- PostgreSQL stand-in for the SQL Server database: schema dbo, and the T-SQL built-ins and catalog
-- objects that the project's SQL calls, written as PostgreSQL can take them.
CREATE SCHEMA IF NOT EXISTS dbo;
SET search_path = dbo, public;
DO $$ BEGIN
  EXECUTE format('ALTER DATABASE %I SET search_path = dbo, public', current_database());
  EXECUTE format('ALTER DATABASE %I SET datestyle = ''ISO, MDY''', current_database());
END $$;

CREATE FUNCTION dbo.getdate() RETURNS timestamp LANGUAGE sql AS $$ SELECT localtimestamp(3) $$;
CREATE FUNCTION dbo.len(text) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT length(rtrim($1)) $$;
CREATE FUNCTION dbo.charindex(text, text, int DEFAULT 1) RETURNS int LANGUAGE sql IMMUTABLE AS
  $$ SELECT CASE WHEN strpos(substr($2, $3), $1) = 0 THEN 0 ELSE strpos(substr($2, $3), $1) + $3 - 1 END $$;

-- DATEDIFF / DATEADD with the unit as text (the stand-in quotes the unit word).
CREATE FUNCTION dbo.datediff(unit text, a timestamp, b timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE lower(unit)
    WHEN 'year' THEN extract(year FROM b)::int - extract(year FROM a)::int
    WHEN 'yy' THEN extract(year FROM b)::int - extract(year FROM a)::int
    WHEN 'month' THEN (extract(year FROM b)::int - extract(year FROM a)::int) * 12 + extract(month FROM b)::int - extract(month FROM a)::int
    WHEN 'mm' THEN (extract(year FROM b)::int - extract(year FROM a)::int) * 12 + extract(month FROM b)::int - extract(month FROM a)::int
    WHEN 'hour' THEN (extract(epoch FROM date_trunc('hour', b) - date_trunc('hour', a)) / 3600)::int
    WHEN 'minute' THEN (extract(epoch FROM date_trunc('minute', b) - date_trunc('minute', a)) / 60)::int
    WHEN 'second' THEN extract(epoch FROM date_trunc('second', b) - date_trunc('second', a))::int
    ELSE b::date - a::date END $$;
CREATE FUNCTION dbo.dateadd(unit text, n int, d timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
  SELECT d + CASE lower(unit)
    WHEN 'year' THEN make_interval(years => n) WHEN 'yy' THEN make_interval(years => n)
    WHEN 'month' THEN make_interval(months => n) WHEN 'mm' THEN make_interval(months => n) WHEN 'm' THEN make_interval(months => n)
    WHEN 'hour' THEN make_interval(hours => n) WHEN 'minute' THEN make_interval(mins => n)
    WHEN 'second' THEN make_interval(secs => n)
    ELSE make_interval(days => n) END $$;

-- '+' joins text, as in T-SQL.
CREATE FUNCTION dbo.textplus(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1 || $2 $$;
CREATE OPERATOR dbo.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = dbo.textplus);
-- A unary '+' before text leaves it as it is (T-SQL takes + ' x' after ELSE).
CREATE FUNCTION dbo.textplus(text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1 $$;
CREATE OPERATOR dbo.+ (RIGHTARG = text, FUNCTION = dbo.textplus);

-- Text compared with a number is read as a number ('' as 0), as in T-SQL.
CREATE FUNCTION dbo.text_eq_int(text, int) RETURNS boolean LANGUAGE sql IMMUTABLE AS
  $$ SELECT CASE WHEN trim($1) = '' THEN 0 ELSE $1::numeric END = $2 $$;
CREATE FUNCTION dbo.int_eq_text(int, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$ SELECT dbo.text_eq_int($2, $1) $$;
CREATE OPERATOR dbo.= (LEFTARG = text, RIGHTARG = int, FUNCTION = dbo.text_eq_int, COMMUTATOR = OPERATOR(dbo.=));
CREATE OPERATOR dbo.= (LEFTARG = int, RIGHTARG = text, FUNCTION = dbo.int_eq_text);

-- sysobjects: the tables and views of schema dbo (type U / V).
CREATE VIEW dbo.sysobjects AS
  SELECT c.relname::varchar AS name, CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END::varchar AS type, c.oid::int AS id
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
  WHERE n.nspname = 'dbo' AND c.relkind IN ('r', 'v');

-- FN_Split(list, delimiter): one row per item.
CREATE FUNCTION dbo.FN_Split(list text, delimiter text DEFAULT ',') RETURNS TABLE (Value varchar) LANGUAGE sql IMMUTABLE AS
  $$ SELECT trim(s)::varchar FROM unnest(string_to_array(list, delimiter)) AS s WHERE trim(s) <> '' $$;
-- FN_Split(number): a number handed for the list is its text, as SQL Server converts it.
CREATE FUNCTION dbo.FN_Split(list int, delimiter text DEFAULT ',') RETURNS TABLE (Value varchar) LANGUAGE sql IMMUTABLE AS
  $$ SELECT list::varchar $$;

-- DECODE(x, k, v), as Oracle's: v where x equals k, else NULL; it keeps v's type.
CREATE FUNCTION dbo.decode(x anycompatible, k anycompatible, v anyelement) RETURNS anyelement LANGUAGE sql IMMUTABLE AS
  $$ SELECT CASE WHEN x = k THEN v END $$;
