-- Copies of B_ProposalChallans rows taken by the ChallanHistory procedure.
CREATE TABLE dbo.B_ProposalChallansHistory (HistoryId serial PRIMARY KEY, ActionType int, HistoryOn timestamp,
  LIKE dbo.B_ProposalChallans);
