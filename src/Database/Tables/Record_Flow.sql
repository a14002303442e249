CREATE TABLE dbo.Record_Flow (FlowId serial PRIMARY KEY, RecId int, InwardNo varchar(50), OutwardNo varchar(50), InwardDate timestamp,
  OutwardDate timestamp, FlowType int, FlowOrder int, OriginatorState int, ResponderState int, PrevFlowId int, MsgFlowSrcId int, FlowStatus int);
