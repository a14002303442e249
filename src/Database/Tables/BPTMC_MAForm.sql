CREATE TABLE dbo.BPTMC_MAForm (ID serial PRIMARY KEY, ProposalID bigint, Sector bigint, PropertyDesc varchar(1000),
  ReservationNo varchar(100), PermissionNo varchar(100), PossessionDate timestamp, RegdDate timestamp,
  InspectionDate timestamp, AreaOfLand numeric(18,4), BuildUpArea numeric(18,4), PlinthArea numeric(18,4), NoOfFloor bigint,
  Right_712_PRCard varchar(200), SNo_HNo_CSNo varchar(200), Village varchar(200), TILR_Submit_Date timestamp,
  Right_Date timestamp, CompoundWall varchar(200), PlotLevel varchar(200), Gate varchar(200),
  OtherConstruction varchar(1000), Finalized_Purpose varchar(1000), Verified smallint);
