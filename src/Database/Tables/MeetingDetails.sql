CREATE TABLE dbo.MeetingDetails (ID serial PRIMARY KEY, MeetingNumber varchar(50), MeetingDate timestamp, Subject varchar(500),
  Location varchar(200), MeetingStatus int, NoticeStatus int, AgendaSubject varchar(500), AttachmentID int,
  NoticeNumber varchar(50), NoticeDate timestamp, MeetingHeldOnDate timestamp, IsSubmitted int, SentToChairman int,
  IsPreApprovalAgenda int, ChairmanRemarks varchar(500), IsCancelled int, MeetingType int);
