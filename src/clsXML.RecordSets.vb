' Builds empty DataTable schemas in the class-level fields rsPlotDetails, rsBuildingDetails,
' rsBuildingFloorDetails, rsOccupationDetails and rsDiscretion, and fills rsDiscretion from the
' XML document held in objXML. The schema methods only define columns and add no rows. Each call
' assigns a brand-new table to its field, so any rows in the table it replaces are no longer
' reachable through that field. CreateRecordSetForRevCaseAutoDCR and CreateRecordSet both assign
' rsPlotDetails and rsBuildingDetails with different column sets, so whichever of the two ran last
' decides which column names exist. readDESCRETIONS calls CreateRecordSetDESCRETIONS itself before
' reading, so objXML must already be loaded, but no separate schema call is needed first.
Imports System.Data.SqlClient
Imports CoUtility

Partial Public Class clsXML
    ''' <summary>
    ''' Defines the plot and building schemas used by the RevCaseAutoDCR variant. It is called for
    ''' its effect on the two fields, and the shown code never assigns its return value. The column
    ''' names must stay unique ignoring case, because DataColumnCollection.Add throws
    ''' DuplicateNameException on a repeated name.
    ''' </summary>
    Private Function CreateRecordSetForRevCaseAutoDCR()
        ' Assigning a new table here discards whatever plot rows the field held before, including
        ' any from CreateRecordSet.
        rsPlotDetails = New DataTable()
        With rsPlotDetails
            ' Type.GetType("System.String") resolves to the String type, and every column in these
            ' tables uses it, so areas, FSI values and counts are stored as text and a reader must
            ' parse them before doing arithmetic.
            .Columns.Add(New DataColumn("PLOT_USE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_STRUCTURE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("GROSS_PLOT_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NET_PLOT_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ZONE", Type.GetType("System.String")))
            ' The ten DEDUCTION_ columns and the ten ADDITION_ columns below them name the same
            ' items in the same order, from ROAD_ACQUIR_AREA through OTHER, so the deduction at
            ' position k of its group pairs with the addition at position k.
            .Columns.Add(New DataColumn("DEDUCTION_ROAD_ACQUIR_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_DP_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_EXISTS_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_RESERV_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_AMENITY_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_OPEN_SPACE_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_INTERNAL_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_PROPACCESS_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_TRANSFORMER_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_OTHER", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_ROAD_ACQUIR_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_DP_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_EXISTS_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_RESERV_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_AMENITY_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_OPEN_SPACE_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_INTERNAL_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_PROPACCESS_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_TRANSFORMER_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_OTHER", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TDR_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("EXCESS_BALCONY", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOT_PERM_BUP_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PERM_BUP_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PROP_BUP_AREA", Type.GetType("System.String")))
            ' EXISTING_BUA_AREA and EXIST_BUA_AREA further down are two separate columns. A value
            ' written to one is not visible through the other, so callers must use the exact name
            ' they mean.
            .Columns.Add(New DataColumn("EXISTING_BUA_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PERM_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTAL_BUP_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTAL_BUA_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("CONSUME_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COVERAGE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTAL_PARKING", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RECHARGING_PIT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("MEASURE_MAP", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("EXIST_BUA_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COVERAGE_PERCENTAGE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_WIDTH", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_ABUTTINGROADWIDTH", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_FRONTAGE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_COMPOUNDWALLHT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SUB_STRUCTURE_AREA_ADDITION", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_SUBUSE", Type.GetType("System.String")))
        End With
        ' The first 29 columns of this building table, ID through BLDG_SUBUSE, match the first 29
        ' built by CreateRecordSet in name and order, so code that uses those names or ordinals 0
        ' to 28 works with either variant. Only the columns after them differ.
        rsBuildingDetails = New DataTable()
        With rsBuildingDetails
            .Columns.Add(New DataColumn("ID", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NAME", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NO_OF_PWORK", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COVERAGE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("HEIGHT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TERRACE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("STAIRCASE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("LIFT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PASSAGE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NO_OF_TENEMNETS", Type.GetType("System.String")))
            ' Mixed-case names such as NO_OF_Staircases can still be looked up by name in any
            ' case, because a DataTable name lookup falls back to a case-insensitive match when
            ' only one column fits.
            .Columns.Add(New DataColumn("NO_OF_Staircases", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NO_OF_Lifts", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("REFUGE_AREA", Type.GetType("System.String")))
            ' The FSI group is ordered COMM, RESI, IND, SPECIAL, while the BAL and SLAB groups
            ' below are ordered RESI, COMM, IND, SPECIAL, so an ordinal offset that works in one
            ' group selects a different use category in another.
            .Columns.Add(New DataColumn("COMM_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_BAL", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_BAL", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_BAL", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_BAL", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FRONT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SIDE1", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SIDE2", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("REAR", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NAME_OF_PWORK", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FLOOR_NO", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_USE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_SUBUSE", Type.GetType("System.String")))
            ' These per-use SLAB columns and the BLDG_ columns after them exist only in this
            ' variant. Code that reads them fails with an unknown-column error if CreateRecordSet
            ' built the table last.
            .Columns.Add(New DataColumn("COMM_SLAB", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_SLAB", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_SLAB", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_SLAB", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_BUA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_EXIST_BUA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_FAR", Type.GetType("System.String")))
        End With
    End Function
    ''' <summary>
    ''' Defines the per-floor schema in rsBuildingFloorDetails with 18 String columns and no rows.
    ''' Neither schema method for the plot and building tables touches this field, so it is rebuilt
    ''' only when this method runs.
    ''' </summary>
    Private Function CreateRecordSetForFloorDetails()
        rsBuildingFloorDetails = New DataTable()
        With rsBuildingFloorDetails
            .Columns.Add(New DataColumn("BUILDINGNO", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FLOORNAME", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTALPROPAREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTALCARPETAREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTALBUAAREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTALBALCONYAREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTALTERRACEAREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TotalFloorHeight", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TotalSlab", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TotalStair", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TotalLift", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TotalNoOFUnits", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BuildingName", Type.GetType("System.String")))
            ' TotBUA and TotFSI sit beside TOTALBUAAREA and FLOOR_EXIST_BUA as separate text
            ' columns. Nothing here links their values, so whoever fills a row must set each one
            ' it needs.
            .Columns.Add(New DataColumn("TotBUA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TotFSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FLOOR_EXIST_BUA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ProposedUse", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ExistingUse", Type.GetType("System.String")))
        End With
    End Function
    ''' <summary>
    ''' Builds the plot, building and occupation schemas used by the variant that is not
    ''' RevCaseAutoDCR. Running it after CreateRecordSetForRevCaseAutoDCR, or the reverse, swaps the
    ''' columns available in rsPlotDetails and rsBuildingDetails.
    ''' </summary>
    Private Function CreateRecordSet()
        rsPlotDetails = New DataTable()
        Dim objCol As DataColumn
        With rsPlotDetails
            objCol = New DataColumn
            ' This plot table holds both BLDG_USE/BLDG_STRUCTURE here and PLOT_USE/PLOT_STRUCTURE
            ' further down as independent columns. It also lacks columns that the RevCaseAutoDCR
            ' plot table has, such as PERM_FSI and TOT_PERM_BUP_AREA.
            .Columns.Add(New DataColumn("BLDG_USE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_STRUCTURE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("GROSS_PLOT_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NET_PLOT_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ZONE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_SUBUSE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("AveragePlotWidth", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("AveragePlotDepth", Type.GetType("System.String")))
            ' Like the RevCaseAutoDCR variant, the deduction and addition groups list the same ten
            ' items in the same order.
            .Columns.Add(New DataColumn("DEDUCTION_ROAD_ACQUIR_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_DP_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_EXISTS_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_RESERV_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_AMENITY_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_OPEN_SPACE_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_INTERNAL_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_PROPACCESS_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_TRANSFORMER_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_OTHER", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_ROAD_ACQUIR_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_DP_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_EXISTS_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_RESERV_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_AMENITY_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_OPEN_SPACE_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_INTERNAL_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_PROPACCESS_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_TRANSFORMER_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_OTHER", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TDR_AREA", Type.GetType("System.String")))
            ' The PREV_ and PERV_ columns are separate names from the RevCaseAutoDCR ones, such as
            ' PERM_FSI and PROP_BUP_AREA, so code written for one plot schema does not find these
            ' values under the other schema's names.
            .Columns.Add(New DataColumn("PREV_EXCESS_BAL", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PREV_PERM_FLOOR_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PERM_BUP_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PERV_PROP_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("EXISTING_FLOOR_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PREV_PERM_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PREV_CONSUME_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COVERAGE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("EXCESSTENAMENT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("EXCESSCOVERAGEAREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("CLUB_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_USE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_SUBUSE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_USE_GROUP", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_STRUCTURE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RADARODACOLUMN", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RADARODABASEMENT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTAL_BUP_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("EXCESS_BALCONY", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("EXCESS_TERRACE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ABUTTING_ROAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FIRE_WATER_TANK_OVERHEAD", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FIRE_WATER_TANK_UNDERGROUND", Type.GetType("System.String")))
        End With
        ' After the 29 columns it shares with the RevCaseAutoDCR building table, this variant adds
        ' per-use groups for stair, passage, hardship, lift machine and basement. Each of those
        ' groups is ordered RESI, COMM, IND, SPECIAL, unlike the FSI group, which starts with
        ' COMM.
        rsBuildingDetails = New DataTable()
        With rsBuildingDetails
            .Columns.Add(New DataColumn("ID", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NAME", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NO_OF_PWORK", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COVERAGE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("HEIGHT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TERRACE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("STAIRCASE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("LIFT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PASSAGE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NO_OF_TENEMNETS", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NO_OF_Staircases", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NO_OF_Lifts", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("REFUGE_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_FSI", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_BAL", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_BAL", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_BAL", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_BAL", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FRONT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SIDE1", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SIDE2", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("REAR", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NAME_OF_PWORK", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FLOOR_NO", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_USE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_SUBUSE", Type.GetType("System.String")))
            ' BUILDINGTYPE, PREMIUMTERRACE and PROF_OFF have no per-use split and exist only in
            ' this variant's building table.
            .Columns.Add(New DataColumn("BUILDINGTYPE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PREMIUMTERRACE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_STAIR", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_STAIR", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_STAIR", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_STAIR", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_PASSAGE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_PASSAGE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_PASSAGE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_PASSAGE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_HARDSHIP", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_HARDSHIP", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_HARDSHIP", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_HARDSHIP", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_LIFTMACHINE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_LIFTMACHINE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_LIFTMACHINE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_LIFTMACHINE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PROF_OFF", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_BASEMENT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_BASEMENT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_BASEMENT", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_BASEMENT", Type.GetType("System.String")))
        End With
        ' The occupation table is created only by this method, so it exists only after
        ' CreateRecordSet has run. Each call replaces it with an empty table.
        rsOccupationDetails = New DataTable()
        With rsOccupationDetails
            .Columns.Add(New DataColumn("NAME", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FLOORNAME", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NO", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NETPROPAREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("CARPET_AREA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BUA", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BalconyArea", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TerraceArea", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TYPE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BUILDNAME", Type.GetType("System.String")))
        End With
    End Function

    ''' <summary>
    ''' Returns a table with one row for each REMARK child of each DISCRETION child of the first
    ''' element named psNodeName, and writes that row count into pvCount. For example, if that
    ''' element has two DISCRETION children with three and one REMARK children, the result has 4
    ''' rows and pvCount is 4. If no element matches, or no DISCRETION holds a REMARK, the result is
    ''' an empty table and pvCount is 0.
    ''' </summary>
    Public Function readDESCRETIONS(ByVal psNodeName As String, ByRef pvCount As Object) As DataTable
        Dim objParent As MSXML2.IXMLDOMNode
        Dim objChild As MSXML2.IXMLDOMNode
        Dim objAttribute As MSXML2.IXMLDOMAttribute
        Dim objParentAttribute As MSXML2.IXMLDOMAttribute
        Dim objOverallMaster As MSXML2.IXMLDOMNode
        Dim objOverallDetails As MSXML2.IXMLDOMNode
        Dim objOverallDetailsAttribute As MSXML2.IXMLDOMAttribute
        Dim objOverAllDetailsID As MSXML2.IXMLDOMAttribute
        Dim drNew As DataRow

        ' Only the first element with this tag name is read, and only its direct children are
        ' examined. Later matches and deeper nesting are ignored. If no element has this name,
        ' item(0) is Nothing and the loop below is skipped, leaving an empty table.
        objOverallMaster = objXML.getElementsByTagName(psNodeName).item(0)

        ' The table is rebuilt before reading, so a second call never adds to the first call's
        ' rows. A reference returned by an earlier call still points at the old table and keeps
        ' its old rows.
        Call CreateRecordSetDESCRETIONS()
        With rsDiscretion
            If objOverallMaster IsNot Nothing Then
            For Each objChild In objOverallMaster.childNodes
                ' UCase makes the tag test case-insensitive, so Discretion and DISCRETION both
                ' match. Any other child, including text and comment nodes, falls to Case Else and
                ' is skipped.
                Select Case UCase(objChild.nodeName)
                    Case "DISCRETION"
                        ' The attributes are taken by position, not by name: the first attribute
                        ' becomes ID and the second becomes NAME, whatever they are called, so
                        ' swapping their order in the XML swaps the columns. If either is missing,
                        ' item returns Nothing, and the failure surfaces at the .text read only
                        ' when this DISCRETION has at least one REMARK.
                        objParentAttribute = objChild.attributes.item(0)
                        objAttribute = objChild.attributes.item(1)
                        ' Each REMARK child produces its own row, and each row repeats the
                        ' parent's ID and NAME. A DISCRETION with no REMARK children adds nothing
                        ' to the table.
                        For Each objOverallDetails In objChild.childNodes
                            Select Case UCase(objOverallDetails.nodeName)
                                Case "REMARK"
                                    ' NewRow gives a detached row that already has this table's
                                    ' seven columns. Values are set by column name, so the order
                                    ' of the assignments below does not need to match the column
                                    ' order.
                                    drNew = .NewRow
                                    drNew.BeginEdit()
                                    drNew.Item("ID") = objParentAttribute.text
                                    drNew.Item("NAME") = objAttribute.text
                                    ' XML attribute names are case-sensitive, so these lookups
                                    ' need exactly Name, DESCRIPTION, REQDVAL and PROPVAL. If any
                                    ' of them is missing, getNamedItem returns Nothing and reading
                                    ' .text throws, which stops the whole read.
                                    drNew.Item("REMARKNAME") = objOverallDetails.attributes.getNamedItem("Name").text
                                    drNew.Item("DESCRIPTION") = objOverallDetails.attributes.getNamedItem("DESCRIPTION").text
                                    drNew.Item("REQDVAL") = objOverallDetails.attributes.getNamedItem("REQDVAL").text
                                    drNew.Item("PROPVAL") = objOverallDetails.attributes.getNamedItem("PROPVAL").text
                                    ' ID is the only optional REMARK attribute. For example,
                                    ' ID="12" stores "12", and a REMARK with no ID stores the text
                                    ' "0.0".
                                    If objOverallDetails.attributes.getNamedItem("ID") IsNot Nothing Then
                                        drNew.Item("AUTODCRID") = objOverallDetails.attributes.getNamedItem("ID").text
                                    Else
                                        drNew.Item("AUTODCRID") = "0.0"
                                    End If
                                    .Rows.Add(drNew)
                                    ' AcceptChanges after Add leaves the row in the Unchanged
                                    ' state rather than Added, so GetChanges on the returned table
                                    ' reports no pending rows.
                                    drNew.AcceptChanges()
                                Case Else
                            End Select
                        Next
                    Case Else
                End Select
            Next objChild
            End If
        End With
        ' The function returns the object held in rsDiscretion itself. Changes made through that
        ' field show up in the caller's table until the next call assigns a new one.
        readDESCRETIONS = rsDiscretion
        ' pvCount is ByRef As Object, so it receives the Integer row count boxed, and this is how
        ' the caller gets the count alongside the table.
        pvCount = rsDiscretion.Rows.Count
    End Function
    ''' <summary>
    ''' Defines the seven String columns that readDESCRETIONS fills. AUTODCRID comes fourth here
    ''' although it is assigned last, which is harmless because values are set by name. Code reading
    ''' by ordinal, however, sees ID, NAME, REMARKNAME, AUTODCRID, DESCRIPTION, REQDVAL, PROPVAL.
    ''' </summary>
    Private Function CreateRecordSetDESCRETIONS()
        rsDiscretion = New DataTable
        With rsDiscretion
            .Columns.Add(New DataColumn("ID", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NAME", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("REMARKNAME", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("AUTODCRID", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DESCRIPTION", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("REQDVAL", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PROPVAL", Type.GetType("System.String")))
        End With
    End Function
End Class
