CREATE TABLE dbo.NT_ULCUnderSection20a1 (ULCUS20a1ID serial PRIMARY KEY, ULCOrderID int, TypeOfScheme int, IsUS84AmgSubmitted int,
  US84AmgDetails varchar(1000), InwardNo varchar(100), ApplicationDate timestamp, Village varchar(200), SurveyNo varchar(100),
  TotalSurplusArea numeric(18,4), LandDetained numeric(18,4), LandUnderScheme numeric(18,4), AreaReservation numeric(18,4),
  LandHandedOver numeric(18,4), ExemptedArea numeric(18,4), OpenSpace numeric(18,4), NetArea numeric(18,4), IsHandedFree int, BuildUpAreaSold numeric(18,4));
