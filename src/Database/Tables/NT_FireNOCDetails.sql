CREATE TABLE dbo.NT_FireNOCDetails (ID serial PRIMARY KEY, ProposalID int, PlotArea numeric(18,4), NoofBuilding varchar(100),
  ClassificationBuilding varchar(200), BuiltUpArea numeric(18,4), HeightofBuilding numeric(18,4), LengthofBuilding numeric(18,4),
  MargnSpaceArudBuildFront numeric(18,4), MargnSpaceArudBuildSides numeric(18,4), MargnSpaceArudBuildRear numeric(18,4),
  TotalFSIAllotted numeric(18,4), FSIConsumedActually numeric(18,4), AbuttingRoadWidth numeric(18,4), ApproachRoadWidth numeric(18,4),
  BasementArea numeric(18,4), BasementUtility varchar(500), EntrGateWidth numeric(18,4), EntrGateHeight numeric(18,4),
  StaircasesWidth varchar(100), NoOfLifts int, ProvisionFireLifts int, isRefugeArea int, RefugeLocation varchar(500),
  isAssemblyPointProvided int, AsemblyLocation varchar(500), OHTanksCapacity numeric(18,4), NoOfOHTanks int, UGTanksCapacity numeric(18,4),
  NoOfUGTanks int, isStormwaterProvision int, ZoneID varchar(100), Reservationofland varchar(500), isGoathonArea int,
  ProposedHeight varchar(100), FireNOCIssueDate timestamp, IsDevelopmentZone smallint, IsFloodLine smallint);
