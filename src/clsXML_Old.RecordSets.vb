' Builds the empty, all-text DataTable layouts that this class fills from a building-plan report,
' and reads the report's discretion remarks into one of them. Each builder assigns new tables to
' class fields: rsPlotDetails, rsBuildingDetails, rsOccupationDetails, rsBuildingFloorDetails and
' rsDiscretion. Any rows already in a replaced table are no longer reachable through the field.
' CreateRecordSet and CreateRecordSetForRevCaseAutoDCR both assign rsPlotDetails and
' rsBuildingDetails, so whichever ran last decides which column names those tables offer.
' readDESCRETIONS runs CreateRecordSetDESCRETIONS before it fills rsDiscretion from elements
' already loaded in objXML.
Option Strict Off
Option Explicit On
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports MSXML2

Partial Public Class clsXML_Old

    ''' <summary>
    ''' Assigns new plot and building tables to rsPlotDetails and rsBuildingDetails. It leaves
    ''' rsOccupationDetails and rsBuildingFloorDetails unchanged. No value is returned, so callers
    ''' read the fields afterwards. Its plot layout has 41 columns, against the 50 that
    ''' CreateRecordSet builds. Code that writes columns such as TOTAL_PARKING or RECHARGING_PIT by
    ''' name needs this builder to have run, because the other plot layout has no such columns.
    ''' </summary>
    Private Function CreateRecordSetForRevCaseAutoDCR()
        'Create a Recordset for PLOT TAB
        rsPlotDetails = New DataTable
        ' PLOT_USE and PLOT_STRUCTURE sit at positions 0 and 1 here. The same two positions hold
        ' BLDG_USE and BLDG_STRUCTURE in CreateRecordSet, so a read by index gives different data
        ' depending on which builder ran.
        With rsPlotDetails
            ' Every column in this file resolves to System.String, so areas, FSI values and counts
            ' are stored as text. Any arithmetic on them has to convert the values first.
            .Columns.Add(New DataColumn("PLOT_USE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_STRUCTURE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("GROSS_PLOT_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NET_PLOT_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ZONE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_ROAD_ACQUIR_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_DP_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_EXISTS_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_RESERV_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_AMENITY_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_OPEN_SPACE_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_INTERNAL_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_PROPACCESS_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_TRANSFORMER_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_OTHER", System.Type.GetType("System.String")))

            ' The ten ADDITION_ columns mirror the ten DEDUCTION_ columns above, name for name and
            ' in the same order. Keeping the two lists aligned lets both sides be handled with the
            ' same suffixes.
            .Columns.Add(New DataColumn("ADDITION_ROAD_ACQUIR_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_DP_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_EXISTS_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_RESERV_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_AMENITY_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_OPEN_SPACE_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_INTERNAL_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_PROPACCESS_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_TRANSFORMER_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_OTHER", System.Type.GetType("System.String")))

            ' From here on are the plot totals. These names differ from the PREV_-prefixed set in
            ' CreateRecordSet, so field names written by one path are not valid in the other.
            .Columns.Add(New DataColumn("TDR_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("EXCESS_BALCONY", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOT_PERM_BUP_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PERM_BUP_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PROP_BUP_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("EXISTING_BUA_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PERM_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTAL_BUP_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("CONSUME_FSI", System.Type.GetType("System.String")))
            ' COMM_FSI comes before RESI_FSI in this layout, while CreateRecordSet puts RESI_FSI
            ' first. Positions 33 and 34 therefore swap meaning between the two plot tables.
            .Columns.Add(New DataColumn("COMM_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COVERAGE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTAL_PARKING", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RECHARGING_PIT", System.Type.GetType("System.String")))
        End With

        'Create a Recordset for BuildingDetails
        rsBuildingDetails = New DataTable
        ' Builds 26 building columns. CreateRecordSet builds the same 26 names in the same order
        ' and then appends 21 more. Index-based access to positions 0 through 25 is therefore the
        ' same under either builder.
        With rsBuildingDetails
            .Columns.Add(New DataColumn("ID", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NAME", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NO_OF_PWORK", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COVERAGE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("HEIGHT", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TERRACE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("STAIRCASE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("LIFT", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PASSAGE", System.Type.GetType("System.String")))
            ' NO_OF_TENEMNETS has to be referenced with exactly this spelling wherever the column
            ' is read or written.
            .Columns.Add(New DataColumn("NO_OF_TENEMNETS", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_FSI", System.Type.GetType("System.String")))
            ' The _BAL columns repeat the RESI, COMM, IND and SPECIAL order of the _FSI columns
            ' just above, giving one value of each kind per use group.
            .Columns.Add(New DataColumn("RESI_BAL", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_BAL", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_BAL", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_BAL", System.Type.GetType("System.String")))

            ' FRONT, SIDE1, SIDE2 and REAR are four separate text columns, one for each side of
            ' the building.
            .Columns.Add(New DataColumn("FRONT", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SIDE1", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SIDE2", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("REAR", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NAME_OF_PWORK", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FLOOR_NO", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_USE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_SUBUSE", System.Type.GetType("System.String")))

        End With
    End Function


    ''' <summary>
    ''' Assigns a new table to rsBuildingFloorDetails only, with 15 text columns. Neither plot
    ''' builder touches this field, so it can be rebuilt without disturbing the plot or building
    ''' tables. Rows already in the old table are no longer reachable through the field.
    ''' </summary>
    Private Function CreateRecordSetForFloorDetails()
        rsBuildingFloorDetails = New DataTable
        With rsBuildingFloorDetails
            .Columns.Add(New DataColumn("BUILDINGNO", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FLOORNAME", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTALPROPAREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTALCARPETAREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTALBUAAREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTALBALCONYAREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TOTALTERRACEAREA", System.Type.GetType("System.String")))
            ' The column names switch from upper case to mixed case from here on. Name lookups
            ' elsewhere must use these names as written.
            .Columns.Add(New DataColumn("TotalFloorHeight", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TotalSlab", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TotalStair", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TotalLift", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TotalNoOFUnits", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BuildingName", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TotBUA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TotFSI", System.Type.GetType("System.String")))
        End With
    End Function


    ''' <summary>
    ''' Builds the full layouts: 50 plot columns, 47 building columns and a 10-column table in
    ''' rsOccupationDetails. It is the only builder shown that creates rsOccupationDetails, so that
    ''' field stays as it was when only CreateRecordSetForRevCaseAutoDCR has run.
    ''' </summary>
    Private Function CreateRecordSet()
        Dim objColumn As DataColumn
        'Create a Recordset for PLOT TAB
        rsPlotDetails = New DataTable
        With rsPlotDetails
            objColumn = New DataColumn
            ' BLDG_USE, BLDG_STRUCTURE and BLDG_SUBUSE are the plot table's first columns here.
            ' The PLOT_USE group is appended near the end, at positions 44 to 47.
            .Columns.Add(New DataColumn("BLDG_USE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_STRUCTURE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("GROSS_PLOT_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NET_PLOT_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ZONE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_SUBUSE", System.Type.GetType("System.String")))
            ' AveragePlotWidth and AveragePlotDepth exist only in this plot layout.
            .Columns.Add(New DataColumn("AveragePlotWidth", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("AveragePlotDepth", System.Type.GetType("System.String")))


            ' The ten deductions and ten additions keep the same names and order as in
            ' CreateRecordSetForRevCaseAutoDCR. Only their positions shift, starting at index 8
            ' instead of 5.
            .Columns.Add(New DataColumn("DEDUCTION_ROAD_ACQUIR_AREA", System.Type.GetType("System.String")))

            .Columns.Add(New DataColumn("DEDUCTION_DP_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_EXISTS_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_RESERV_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_AMENITY_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_OPEN_SPACE_AREA", System.Type.GetType("System.String")))

            .Columns.Add(New DataColumn("DEDUCTION_INTERNAL_ROAD", System.Type.GetType("System.String")))

            .Columns.Add(New DataColumn("DEDUCTION_PROPACCESS_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_TRANSFORMER_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DEDUCTION_OTHER", System.Type.GetType("System.String")))

            .Columns.Add(New DataColumn("ADDITION_ROAD_ACQUIR_AREA", System.Type.GetType("System.String")))

            .Columns.Add(New DataColumn("ADDITION_DP_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_EXISTS_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_RESERV_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_AMENITY_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_OPEN_SPACE_AREA", System.Type.GetType("System.String")))

            .Columns.Add(New DataColumn("ADDITION_INTERNAL_ROAD", System.Type.GetType("System.String")))

            .Columns.Add(New DataColumn("ADDITION_PROPACCESS_ROAD", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_TRANSFORMER_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("ADDITION_OTHER", System.Type.GetType("System.String")))


            ' From here the plot totals use PREV_-style names. PERV_PROP_AREA must be used with
            ' exactly this spelling.
            .Columns.Add(New DataColumn("TDR_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PREV_EXCESS_BAL", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PREV_PERM_FLOOR_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PERM_BUP_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PERV_PROP_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("EXISTING_FLOOR_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PREV_PERM_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PREV_CONSUME_FSI", System.Type.GetType("System.String")))
            ' RESI_FSI precedes COMM_FSI in this plot layout, the reverse of
            ' CreateRecordSetForRevCaseAutoDCR.
            .Columns.Add(New DataColumn("RESI_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COVERAGE", System.Type.GetType("System.String")))
            ' EXCESSTENAMENT, EXCESSCOVERAGEAREA and CLUB_AREA have no counterpart in the other
            ' plot layout.
            .Columns.Add(New DataColumn("EXCESSTENAMENT", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("EXCESSCOVERAGEAREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("CLUB_AREA", System.Type.GetType("System.String")))
            ' The plot's own use, sub-use, use group and structure are kept apart from the BLDG_
            ' columns at the start of the table. The two sets can therefore hold different values.
            .Columns.Add(New DataColumn("PLOT_USE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_SUBUSE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_USE_GROUP", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PLOT_STRUCTURE", System.Type.GetType("System.String")))
            ' RADARODACOLUMN and RADARODABASEMENT end the plot table at positions 48 and 49.
            .Columns.Add(New DataColumn("RADARODACOLUMN", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RADARODABASEMENT", System.Type.GetType("System.String")))
        End With

        'Create a Recordset for BuildingDetails
        rsBuildingDetails = New DataTable
        ' The first 26 columns match CreateRecordSetForRevCaseAutoDCR exactly, in name and order.
        With rsBuildingDetails
            .Columns.Add(New DataColumn("ID", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NAME", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NO_OF_PWORK", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COVERAGE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("HEIGHT", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TERRACE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("STAIRCASE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("LIFT", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PASSAGE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NO_OF_TENEMNETS", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_FSI", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_FSI", System.Type.GetType("System.String")))

            .Columns.Add(New DataColumn("RESI_BAL", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_BAL", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_BAL", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_BAL", System.Type.GetType("System.String")))

            .Columns.Add(New DataColumn("FRONT", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SIDE1", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SIDE2", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("REAR", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NAME_OF_PWORK", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FLOOR_NO", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_USE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BLDG_SUBUSE", System.Type.GetType("System.String")))


            ' The extra columns come in RESI, COMM, IND and SPECIAL groups for stair, passage,
            ' hardship and lift machine. Each group follows the same order as the _FSI and _BAL
            ' columns above.
            .Columns.Add(New DataColumn("RESI_STAIR", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_STAIR", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_STAIR", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_STAIR", System.Type.GetType("System.String")))

            .Columns.Add(New DataColumn("RESI_PASSAGE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_PASSAGE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_PASSAGE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_PASSAGE", System.Type.GetType("System.String")))

            .Columns.Add(New DataColumn("RESI_HARDSHIP", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_HARDSHIP", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_HARDSHIP", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_HARDSHIP", System.Type.GetType("System.String")))

            .Columns.Add(New DataColumn("RESI_LIFTMACHINE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_LIFTMACHINE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_LIFTMACHINE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_LIFTMACHINE", System.Type.GetType("System.String")))

            ' PROF_OFF stands alone before the basement group, which keeps the same four-way use
            ' order. It is the last column of the 47.
            .Columns.Add(New DataColumn("PROF_OFF", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("RESI_BASEMENT", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("COMM_BASEMENT", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("IND_BASEMENT", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SPECIAL_BASEMENT", System.Type.GetType("System.String")))

        End With

        'Create a recordset for Occupation Chart
        rsOccupationDetails = New DataTable

        ' The occupation table keeps FLOORNAME and BUILDNAME as plain text beside the area
        ' columns, with no key tying it to rsBuildingDetails. Callers that need to join the two
        ' tables must match on these text values.
        With rsOccupationDetails
            .Columns.Add(New DataColumn("NAME", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("FLOORNAME", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NO", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NETPROPAREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("CARPET_AREA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BUA", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BalconyArea", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TerraceArea", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TYPE", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("BUILDNAME", System.Type.GetType("System.String")))
        End With

    End Function


    ''' <summary>
    ''' Flattens discretion elements and their remark children into rsDiscretion, one row per
    ''' remark, and returns that table. The row count is written back through pvCount. Each call
    ''' first assigns a new table to the field. A table returned by an earlier call therefore keeps
    ''' its rows, and later calls do not change it. Example: a single Discretion element with three
    ''' Remark children returns three rows and sets pvCount to 3.
    ''' </summary>
    Public Function readDESCRETIONS(ByVal psNodeName As String, ByRef pvCount As Object) As System.Data.DataTable


        Dim objParentNode As IXMLDOMNode
        Dim objChildNode As IXMLDOMNode
        Dim objSubChildNode As IXMLDOMNode
        ' Only the first element named psNodeName is read, and any later element with the same tag
        ' is ignored. objXML must already hold the loaded report. When no element matches,
        ' item(0) gives Nothing and the table is returned empty.
        objParentNode = objXML.getElementsByTagName(psNodeName).item(0)
        Dim lsID, lsName As String
        Dim lsSubChildNode As String
        Dim lsNodeName As String
        Dim row As DataRow

        ' The table is rebuilt before the parent node is checked, so a call that finds no element
        ' still returns a fresh, empty table and sets pvCount to 0.
        CreateRecordSetDESCRETIONS()
        With rsDiscretion
            If objParentNode IsNot Nothing Then
            For Each objChildNode In objParentNode.childNodes
                ' Element names are upper-cased before the comparison, so Discretion, DISCRETION
                ' and discretion all match. Children with other names, and text nodes, are
                ' skipped.
                lsNodeName = VB.UCase(objChildNode.nodeName)
                If lsNodeName = "DISCRETION" Then
                    ' ID and NAME come from the first and second attributes by position, not by
                    ' attribute name. Reordering the attributes in the XML swaps what lands in
                    ' these two columns. A Discretion element needs at least two attributes for
                    ' both reads to succeed.
                    lsID = objChildNode.attributes.item(0).text
                    lsName = objChildNode.attributes.item(1).text
                    ' Every row from this element repeats the same lsID and lsName. A Discretion
                    ' element with no Remark children adds no rows.
                    For Each objSubChildNode In objChildNode.childNodes
                        lsSubChildNode = VB.UCase(objSubChildNode.nodeName)
                        If lsSubChildNode = "REMARK" Then

                            row = .NewRow
                            row.BeginEdit()
                            row("ID") = lsID
                            row("NAME") = lsName
                            ' These four attribute names are looked up exactly as written, and XML
                            ' attribute names are case-sensitive, so Name here differs from NAME.
                            ' Unlike ID, these four have no fallback. A remark missing any one of
                            ' them makes the .text read fail.
                            row("REMARKNAME") = objSubChildNode.attributes.getNamedItem("Name").text
                            row("DESCRIPTION") = objSubChildNode.attributes.getNamedItem("DESCRIPTION").text
                            row("REQDVAL") = objSubChildNode.attributes.getNamedItem("REQDVAL").text
                            row("PROPVAL") = objSubChildNode.attributes.getNamedItem("PROPVAL").text
                            ' ID is the only optional remark attribute. When it is absent, the
                            ' text 0.0 is stored so that AUTODCRID is never left empty.
                            If objSubChildNode.attributes.getNamedItem("ID") IsNot Nothing Then
                                row("AUTODCRID") = objSubChildNode.attributes.getNamedItem("ID").text
                            Else
                                row("AUTODCRID") = "0.0"
                            End If
                            .Rows.Add(row)
                            ' Accepting the row right after adding it leaves its RowState as
                            ' Unchanged rather than Added. Change-tracking calls such as
                            ' GetChanges therefore report none of these rows.
                            row.AcceptChanges()
                        End If

                    Next
                End If
            Next
            End If
        End With

        ' The value returned is the rsDiscretion field itself, so the caller and this class hold
        ' the same table until the next rebuild.
        readDESCRETIONS = rsDiscretion
        pvCount = rsDiscretion.Rows.Count

    End Function


    ''' <summary>
    ''' Builds the seven text columns that readDESCRETIONS fills by name. AUTODCRID sits at index 3,
    ''' ahead of DESCRIPTION, REQDVAL and PROPVAL, even though it is filled last. Consumers that
    ''' read by position must follow this order.
    ''' </summary>
    Private Function CreateRecordSetDESCRETIONS()
        rsDiscretion = New DataTable
        With rsDiscretion
            .Columns.Add(New DataColumn("ID", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NAME", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("REMARKNAME", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("AUTODCRID", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("DESCRIPTION", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("REQDVAL", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("PROPVAL", System.Type.GetType("System.String")))
        End With
    End Function

End Class
