CREATE TABLE dbo.BP_MahadaDetails (ID serial PRIMARY KEY, ProposalID int, FloorNo int, RoomNo varchar(100), NameofTenants varchar(500),
  NameofOccupants varchar(500), UserType smallint, ExistingcarpetArea numeric(18,4), ExistingBUA numeric(18,4), CarpetArea numeric(18,4),
  BuiltupArea numeric(18,4), BalanceArea numeric(18,4), TotalBUA numeric(18,4));
