-- ISNULL(column, 'text') as T-SQL reads it: the result has the column's type and the text is converted to it,
-- '' giving 0 for numbers and 1900-01-01 for dates (the stand-in's rewrite calls this for that form).
CREATE FUNCTION dbo.tsql_isnull(pValue anyelement, pDefault text) RETURNS anyelement LANGUAGE plpgsql STABLE AS $$
DECLARE lResult pValue%TYPE;
BEGIN
  IF pValue IS NOT NULL THEN RETURN pValue; END IF;
  IF trim(pDefault) = '' AND pg_typeof(pValue)::text IN ('smallint', 'integer', 'bigint', 'numeric', 'real', 'double precision') THEN
    pDefault := '0';
  ELSIF trim(pDefault) = '' AND pg_typeof(pValue)::text LIKE 'timestamp%' THEN
    pDefault := '1900-01-01';
  END IF;
  EXECUTE format('SELECT CAST(%L AS %s)', pDefault, pg_typeof(pValue)) INTO lResult;
  RETURN lResult;
END $$;
