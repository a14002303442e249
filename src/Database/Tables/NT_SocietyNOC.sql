CREATE TABLE dbo.NT_SocietyNOC (SocietyNOCID serial PRIMARY KEY, ProposalID int, SocietyNOCDate timestamp, NameOfSociety varchar(500),
  AddressInNOC varchar(1000), AreaInNOC varchar(100), ToWhomNOCGiven varchar(500), ConditionsInNOC varchar(4000), SocietyNOCRemarks varchar(4000),
  NOCFeeAmount numeric(18,4), TotalArea numeric(18,4), ChallanDate timestamp);
