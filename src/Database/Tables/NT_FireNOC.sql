CREATE TABLE dbo.NT_FireNOC (FireNOCID serial PRIMARY KEY, ProposalID int, OutwardNo varchar(100), FireNOCDate timestamp,
  FireNOCRemarks varchar(1000), OverHeadTank numeric(18,4), UnderGroundTank numeric(18,4), In_OutletTank numeric(18,4),
  NOCFeeAmount numeric(18,4), ChallanNo varchar(100), ChallanDate timestamp, FireNOCChallanDate varchar(50), FireNOCFee varchar(50),
  ApprovedHeight varchar(50), FireExtinguishCapacity varchar(100), BuiltupArea varchar(50), Occupancy varchar(200), NoOfFloors int,
  IsFireFightingSystem smallint, RiserCum numeric(18,4), OHBoosterPump numeric(18,4), UGMainPump numeric(18,4),
  JockeyPump numeric(18,4), DiesalPump numeric(18,4), TokenNo varchar(100), TokenDate timestamp, UGSTANDBYPump numeric(18,4));
