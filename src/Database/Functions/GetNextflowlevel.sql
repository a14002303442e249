-- GetNextflowlevel(zone, ward, type, municipal property, department, area, plot area, org): the active workflow
-- template (lowest ID) for exactly these zone, ward, work type, municipal property, department and area whose
-- inclusive PlotArea..PlotAreaTo range holds the plot area; an org <= 0 matches any org. NULL when none matches.
CREATE FUNCTION dbo.GetNextflowlevel(pZoneID int, pWardID int, pType int, pMunicipalProperty int, pDepartmentID int,
  pAreaID int, pPlotArea numeric, pOrgID int) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT WT.ID FROM dbo.BP_WorkFlow_Template WT
  WHERE WT.ZoneID = pZoneID AND WT.WardID = pWardID AND WT.Type = pType AND WT.MunicipalProperty = pMunicipalProperty
    AND WT.DepartmentID = pDepartmentID AND WT.AreaID = pAreaID AND pPlotArea BETWEEN WT.PlotArea AND WT.PlotAreaTo
    AND (pOrgID <= 0 OR WT.OrgID = pOrgID) AND WT.IsActive = 1
  ORDER BY WT.ID LIMIT 1 $$;
