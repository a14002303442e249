CREATE TABLE dbo.NT_TPOpinion (TPOpinionID serial PRIMARY KEY, ProposalID int, TPOpinionDate timestamp, OutwardNo varchar(100),
  FinalPlotNo varchar(100), OwnerName varchar(500), IsBetterMentChg smallint, TPODetails varchar(4000), TPORemarks varchar(1000));
