CREATE TABLE dbo.Message_Flow_Attachments (MsgID int);
