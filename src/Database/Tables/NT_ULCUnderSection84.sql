CREATE TABLE dbo.NT_ULCUnderSection84 (ULCUS84ID serial PRIMARY KEY, ULCOrderID int, CaseNo varchar(100), ResultDate timestamp, ApplicantName varchar(500),
  ApplicantAddress varchar(1000), NoofPlotOwnedBy int, AreaUnderOwner numeric(18,4), AreaDeduction numeric(18,4), GreenBeltLand numeric(18,4),
  SurplusArea numeric(18,4), SurveyNo varchar(100));
