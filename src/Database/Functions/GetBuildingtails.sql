-- GetBuildingtails(proposal id): the setbacks of the buildings on the proposal's authority plot (IsCheckBy 2), four rows
-- per building (front, rear, side 1, side 2): required margin as Permisible, plain margin as Proposed, approved margin
-- and its remarks.
CREATE FUNCTION dbo.GetBuildingtails(ProposalID bigint) RETURNS TABLE (BuldingId int, Name varchar, PName varchar,
  Permisible numeric, Proposed numeric, Approved numeric, Remarks varchar) LANGUAGE sql STABLE AS $$
  SELECT B.BuildingId, B.Name, S.PName, S.Permisible, S.Proposed, S.Approved, S.Remarks
  FROM dbo.B_SanctionBuildings B JOIN dbo.B_SanctionPlots P ON P.PlotId = B.PlotId
  CROSS JOIN LATERAL (VALUES (1, 'Front Set Back'::varchar, B.ReqFrontMargin, B.FrontMargin, B.AppFrontMargin, B.FrontMarginRemarks),
    (2, 'Rear Set Back', B.ReqRearMargin, B.RearMargin, B.AppRearMargin, B.RearMarginRemarks),
    (3, 'Side1 Set Back', B.ReqSide1Margin, B.Side1Margin, B.AppSide1Margin, B.Side1MarginRemarks),
    (4, 'Side2 Set Back', B.ReqSide2Margin, B.Side2Margin, B.AppSide2Margin, B.Side2MarginRemarks))
    AS S (Seq, PName, Permisible, Proposed, Approved, Remarks)
  WHERE P.IsCheckBy = 2 AND P.ProposalId = GetBuildingtails.ProposalID ORDER BY B.BuildingId, S.Seq $$;
