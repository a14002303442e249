CREATE TABLE dbo.B_TitleSurvey (Id serial PRIMARY KEY, ProposalId int, MessageId int, SurveyNo varchar(100),
  VendorName varchar(500), VendeeName varchar(500), NoOfDocument int, Flag smallint, Remarks varchar(4000));
