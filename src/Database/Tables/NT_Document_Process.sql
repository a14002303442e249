CREATE TABLE dbo.NT_Document_Process (DocumentID int, DocumentProcessID int, DeptID int, DocumentType int,
  SpecialProjectType int, Type int, SubType int, CaseType int, PlotUse int, BuildingUse int, PlotAreaMin numeric(18,4),
  PlotAreaMax numeric(18,4), IOMODE int, FormType int, OrgID int, Initiator int, IntitiatedByDesgID int);
