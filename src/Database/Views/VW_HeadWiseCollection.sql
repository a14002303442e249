-- Amounts collected per budget head: each challan head of a paid receipt, with the head's department and
-- the proposal's location (joined as the income-wise report joins them).
CREATE VIEW dbo.VW_HeadWiseCollection AS
  SELECT B.DeptId, RL.LocationName, B.BudgetHead, H.AmountByAuthority, BP.AreaCode, R.PaymentDate
  FROM dbo.B_ProposalChallanHeads H
  JOIN dbo.B_MstBudgetHeads B ON B.Id = H.BudgetId
  JOIN dbo.B_ProposalChallans C ON C.ChallanId = H.ChallanId
  JOIN dbo.B_ProposalChallanReceipt R ON R.ChallanId = C.ChallanId
  JOIN dbo.ELLANO_TemplateProposals BP ON BP.ProposalId = C.ProposalId
  JOIN dbo.Record$Location RL ON RL.LocationId = BP.AreaCode;
