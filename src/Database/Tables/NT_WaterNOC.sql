CREATE TABLE dbo.NT_WaterNOC (WaterNOCID serial PRIMARY KEY, ProposalID int, WaterNOCDate timestamp, OutwardNo varchar(100),
  WaterNOCRemarks varchar(1000), OverHeadTank numeric(18,4), UnderGroundTank numeric(18,4));
