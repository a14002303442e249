CREATE TABLE dbo.NT_NAOrder (NAOrderID serial PRIMARY KEY, ProposalID int, NAOrderDate timestamp, NAOrderNO varchar(100), LandArea numeric(18,4),
  AreaForNAOrder varchar(100), ResiArea numeric(18,4), CommercailArea numeric(18,4), NAOrderRemarks varchar(1000));
