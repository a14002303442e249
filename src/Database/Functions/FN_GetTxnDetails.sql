-- Table-valued FN_GetTxnDetails(from, to): the online payment attempts made between the two dates
-- (passed as date text).
CREATE FUNCTION dbo.FN_GetTxnDetails(pFrom text, pTo text) RETURNS SETOF dbo.B_OnlinePaymentDetails LANGUAGE sql STABLE AS $$
  SELECT * FROM dbo.B_OnlinePaymentDetails WHERE TransactionDate BETWEEN pFrom::timestamp AND pTo::timestamp ORDER BY Id $$;
