-- getMsgFlowMsgid(ProposalId, MsgTypId, MsgSubTypId): the latest message of that type and sub-type in the proposal's thread.
CREATE FUNCTION dbo.getMsgFlowMsgid(int, int, int) RETURNS int LANGUAGE sql STABLE AS
  $$ SELECT max(M.MsgID) FROM dbo.Message M JOIN dbo.B_ProjectDetails BP ON BP.ThreadId = M.ThreadId
     WHERE BP.ProposalId = $1 AND M.MsgTypID = $2 AND M.MsgSubTypID = $3 $$;
