CREATE TABLE dbo.BP_Proposal_Status (ProposalID int PRIMARY KEY, DwgStatus int, DwgSubStatus int, DocStatus int, DocSubStatus int,
  SiteStatus int, SiteSubStatus int, PaymentStatus int, PaymentSubStatus int, OtherStatus int, OtherSubStatus int,
  DocReceiveDate timestamp);
