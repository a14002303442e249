-- SaveSanctionDetails(old proposal, new proposal): copies the old proposal's sanctioned plots with their buildings,
-- building uses, floors (those under a use) and units to the new proposal, each copy under the copy of its parent.
CREATE FUNCTION dbo.SaveSanctionDetails(pOldProposalId bigint, pNewProposalId bigint) RETURNS void LANGUAGE plpgsql AS $$
DECLARE lPlot record; lBuilding record; lUse record; lFloor record; liPlot int; liBuilding int; liUse int; liFloor int;
BEGIN
  FOR lPlot IN SELECT * FROM dbo.B_SanctionPlots WHERE ProposalId = pOldProposalId ORDER BY PlotId LOOP
    INSERT INTO dbo.B_SanctionPlots SELECT (jsonb_populate_record(NULL::dbo.B_SanctionPlots, to_jsonb(lPlot) ||
      jsonb_build_object('plotid', nextval(pg_get_serial_sequence('dbo.b_sanctionplots', 'plotid')), 'proposalid', pNewProposalId))).*
      RETURNING PlotId INTO liPlot;
    FOR lBuilding IN SELECT * FROM dbo.B_SanctionBuildings WHERE PlotId = lPlot.PlotId ORDER BY BuildingId LOOP
      INSERT INTO dbo.B_SanctionBuildings SELECT (jsonb_populate_record(NULL::dbo.B_SanctionBuildings, to_jsonb(lBuilding) ||
        jsonb_build_object('buildingid', nextval(pg_get_serial_sequence('dbo.b_sanctionbuildings', 'buildingid')), 'plotid', liPlot))).*
        RETURNING BuildingId INTO liBuilding;
      FOR lUse IN SELECT * FROM dbo.B_SanctionBuildingUse WHERE BuildingId = lBuilding.BuildingId ORDER BY BuildingUseId LOOP
        INSERT INTO dbo.B_SanctionBuildingUse SELECT (jsonb_populate_record(NULL::dbo.B_SanctionBuildingUse, to_jsonb(lUse) ||
          jsonb_build_object('buildinguseid', nextval(pg_get_serial_sequence('dbo.b_sanctionbuildinguse', 'buildinguseid')),
                             'buildingid', liBuilding))).*
          RETURNING BuildingUseId INTO liUse;
        FOR lFloor IN SELECT * FROM dbo.B_SanctionFloors WHERE BuildingId = lBuilding.BuildingId AND BuildingUseId = lUse.BuildingUseId ORDER BY FloorId LOOP
          INSERT INTO dbo.B_SanctionFloors SELECT (jsonb_populate_record(NULL::dbo.B_SanctionFloors, to_jsonb(lFloor) ||
            jsonb_build_object('floorid', nextval(pg_get_serial_sequence('dbo.b_sanctionfloors', 'floorid')), 'buildingid', liBuilding,
                               'buildinguseid', liUse))).*
            RETURNING FloorId INTO liFloor;
          INSERT INTO dbo.B_SanctionUnits SELECT (jsonb_populate_record(NULL::dbo.B_SanctionUnits, to_jsonb(U) ||
            jsonb_build_object('unitid', nextval(pg_get_serial_sequence('dbo.b_sanctionunits', 'unitid')), 'floorid', liFloor))).*
            FROM dbo.B_SanctionUnits U WHERE U.FloorId = lFloor.FloorId ORDER BY U.UnitId;
        END LOOP;
      END LOOP;
    END LOOP;
  END LOOP;
END $$;
