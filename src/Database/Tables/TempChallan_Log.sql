CREATE TABLE dbo.TempChallan_Log (ID serial PRIMARY KEY, ProposalID int, ChallanID int, ChallanNo varchar(50),
  ChallanAmount numeric(18,4), DeleteDate timestamp);
