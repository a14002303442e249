-- DeleteProcess(message): removes a process, i.e. its message with the message's flow targets, flows, attachments and
-- document row (the tables ProposalAppendixA.DeleteMessages clears) and its link to the proposal. Returns the number
-- of Message rows removed.
CREATE FUNCTION dbo.DeleteProcess(pMsgID int) RETURNS int LANGUAGE plpgsql AS $$
DECLARE liCount int;
BEGIN
  DELETE FROM dbo.Message_Flow_Target WHERE MsgID = pMsgID;
  DELETE FROM dbo.Message_Flow WHERE MsgID = pMsgID;
  DELETE FROM dbo.Message_Flow_Attachments WHERE MsgID = pMsgID;
  DELETE FROM dbo.Message$Document WHERE DocId = pMsgID;
  DELETE FROM dbo.BP_ProposalMessages WHERE MessageID = pMsgID;
  DELETE FROM dbo.Message WHERE MsgID = pMsgID;
  GET DIAGNOSTICS liCount = ROW_COUNT;
  RETURN liCount;
END $$;
