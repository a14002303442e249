-- GetUnPaidInstallment(challan id): the challan's unpaid instalments (B_ProposalChPaySch, PayStatus 0) as text,
-- 'No: amount' in instalment order; NULL when none is unpaid.
CREATE FUNCTION dbo.GetUnPaidInstallment(pChallanId int) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT string_agg(InstallmentNo || ': ' || round(Amount, 2), ', ' ORDER BY InstallmentNo)::varchar
  FROM dbo.B_ProposalChPaySch WHERE ChallanId = pChallanId AND PayStatus = 0 $$;
