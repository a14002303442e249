CREATE TABLE dbo.BP_PrintingDetails (PrintID serial PRIMARY KEY, ProposalID bigint, NoOfSheets smallint,
  AutoDCRKey varchar(100), CreatedOn timestamp);
