CREATE TABLE dbo.NT_PlotSubdivision (ProposalID int, DivisionDate timestamp);
