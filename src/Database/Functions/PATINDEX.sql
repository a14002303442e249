-- PATINDEX(pattern, text) as in T-SQL: where the LIKE pattern first matches (1-based), 0 where it doesn't.
-- Leading / trailing % mean "anywhere"; the other % and _ match as in LIKE, [..] as a character class.
CREATE FUNCTION dbo.patindex(pattern text, expression text) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT COALESCE(regexp_instr(expression, CASE WHEN left(pattern, 1) = '%' THEN '' ELSE '^' END
    || replace(replace(regexp_replace(trim(both '%' from pattern), '([.+*?^$(){}|\\])', '\\\1', 'g'), '%', '.*'), '_', '.')
    || CASE WHEN right(pattern, 1) = '%' THEN '' ELSE '$' END), 0) $$;
