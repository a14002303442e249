Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Configuration.ConfigurationManager
Imports System.Data
Imports System.Web

Imports RALNETEC.Utilities
Imports RALNETEC.Utilities.clsMSExcel

Partial Public Class clsXML


    'Purpose:This function is used to read revise case details.
    'Arguments:  psNodeName - String containing the nodename from configration file 
    'File:clsXML.vb
    'AddedOn:4012008
    Public Function readReviseCaseDetails(ByVal psNodeName As String, ByRef pvBldgCount As Object) As DataSet
        ' Reads the first element named psNodeName. Its PLOT_DETAILS child becomes one row in
        ' rsPlotDetails. Each child of a MARGIN or MARGINS element under a BLDG_DETAIL becomes one
        ' row in rsBuildingDetails. pvBldgCount receives the building table's row count, which
        ' counts margin rows, not buildings. The returned data set holds PLOTDETAILS at index 0
        ' and BUILDINGDETAILS at index 1.
        Dim lsSearchTextFr As String
        ' These three hold plain plot values: lsSearchTextTo receives ZONE, lsTrimmedSearchText
        ' receives BLDG_STRUCTURE, and lsSearchTextFr, declared just above, receives BLDG_SUBUSE.
        ' Only lsSearchTextFr is used again after the plot row is written. The building loop
        ' reuses it for each building's BLDG_SUBUSE, so its value after the plot row depends on
        ' which building is being read.
        Dim lsSearchTextTo As String
        Dim lsTrimmedSearchText As String

        ' Every value is kept as the raw element text and is never parsed or range-checked here. A
        ' variable whose element is absent stays Nothing.
        Dim strABUTTING_ROAD As String
        ' The ten deduction variables, from strROAD_ACQUIR_AREA down to strOther, are set only
        ' from children of a DEDUCTION element. They end up in the DEDUCTION_ columns of the plot
        ' row, for example strOther in DEDUCTION_OTHER and strRESERV_AREA in
        ' DEDUCTION_RESERV_AREA.
        Dim strROAD_ACQUIR_AREA As String
        Dim strDP_ROAD As String
        Dim strRESERV_AREA As String
        Dim strEXISTS_ROAD As String
        Dim strAMENITY_AREA As String
        Dim strOPEN_SPACE_AREA As String
        Dim strINTERNAL_ROAD As String
        Dim strTRANSFORMER_AREA As String
        Dim strPROPACCESS_ROAD As String
        Dim strOther As String
        ' The strADDITION_ variables match the deduction set one for one. They are filled only
        ' from children of an ADDITION element and go to the ADDITION_ columns. Keeping two sets
        ' lets the same child name, such as DP_ROAD, carry one value under DEDUCTION and a
        ' different value under ADDITION without either overwriting the other.
        Dim strADDITION_ROAD_ACQUIR_AREA As String
        Dim strADDITION_DP_ROAD As String
        Dim strADDITION_RESERV_AREA As String
        Dim strADDITION_EXISTS_ROAD As String
        Dim strADDITION_AMENITY_AREA As String
        Dim strADDITION_OPEN_SPACE_AREA As String
        Dim strADDITION_INTERNAL_ROAD As String
        Dim strADDITION_TRANSFORMER_AREA As String
        Dim strADDITION_PROPACCESS_ROAD As String
        Dim strADDITION_OTHER As String
        Dim strExcessCoverageArea As String
        ' strExcesstename is filled from the EXCESSTENAMENT element and written to the
        ' EXCESSTENAMENT column. The element and the column share that spelling, so renaming
        ' either side breaks the match.
        Dim strExcesstename As String
        Dim strClubArea As String
        ' Each variable from strTDR_AREA through strCOVERAGE takes the plot child of the same name
        ' and goes unchanged to the column of that name. strCOVERAGE is the plot-level coverage
        ' only; a building's COVERAGE goes to strBLDG_COVERAGE instead.
        Dim strTDR_AREA As String
        Dim strPREV_EXCESS_BAL As String
        Dim strPREV_PERM_FLOOR_AREA As String
        Dim strPERM_BUP_AREA As String
        Dim strPERV_PROP_AREA As String
        Dim strPREV_PERM_FSI As String
        Dim strPREV_CONSUME_FSI As String
        Dim strRESI_FSI As String
        Dim strCOMM_FSI As String
        Dim strIND_FSI As String
        Dim strSPECIAL_FSI As String
        Dim strCOVERAGE As String
        Dim strPLOT_USE As String
        Dim strPLOT_SUBUSE As String
        Dim strPLOT_USE_GROUP As String
        Dim strPLOT_STRUCTURE As String
        Dim strRADARODACOLUMN As String
        Dim strRADARODABASEMENT As String

        Dim strAveragePlotDepth As String
        Dim strAveragePlotWidth As String
        ' The building loop writes these two as strBUILDINGTYPE and strPREMIUMTERRACE. Visual
        ' Basic identifiers ignore case, so both spellings name the same two locals. The plot loop
        ' never sets them, so they only ever hold building values.
        Dim strBuildingType As String
        Dim strPremiumTerrace As String

        Dim strEXISTING_FLOOR_AREA As String
        ' strEXCESS_BALCONY, strEXCESS_TERRACE and the two fire water tank variables, together
        ' with strABUTTING_ROAD, are the five plot values checked for Nothing when the row is
        ' written. strEXISTING_FLOOR_AREA just above is written exactly as read, with no "0"
        ' fallback.
        Dim strEXCESS_BALCONY As String
        Dim strEXCESS_TERRACE As String
        Dim strFIRE_WATER_TANK_OVERHEAD As String
        Dim strFIRE_WATER_TANK_UNDERGROUND As String

        ' Gross and net plot area are kept as two separate texts. Neither is derived from the
        ' other here, and no relation between them is checked before they are written.
        Dim strGROSS_PLOT_AREA As String
        Dim strNET_PLOT_AREA As String
        ' strPLOT_BLDG_USE holds the plot's BLDG_USE. It is kept apart from strBLDG_USE, which the
        ' building loop clears and refills for every building, so that loop cannot disturb the
        ' plot value.
        Dim strPLOT_BLDG_USE As String

        'Building Element
        Dim strID As String
        ' Building variables are declared once for the whole method. They are cleared at the start
        ' of each BLDG_DETAIL element.
        Dim strNAME As String
        Dim strNAME_OF_PWORK As String

        ' strBLDG_USE and strBLDG_COVERAGE are the building-level counterparts of strPLOT_BLDG_USE
        ' and strCOVERAGE. Element names that appear at both levels land in different variables,
        ' so building values never reach the plot row.
        Dim strBLDG_USE As String
        Dim strFLOOR_No As String
        Dim strBLDG_COVERAGE As String
        Dim strBuildingHeight As String
        Dim strTERRACE As String
        Dim strProfOffice As String
        ' The four strBLDG_..._FSI variables are filled only from the PROP_FSI children of a
        ' building. The plot-level RESI_FSI and its siblings live in strRESI_FSI and the variables
        ' next to it, and the two sets go to different tables.
        Dim strBLDG_RESI_FSI As String
        Dim strBLDG_COMM_FSI As String
        Dim strBLDG_IND_FSI As String
        Dim strBLDG_SPECIAL_FSI As String
        ' strSTAIRCASE and strPASSAGE take an element's whole text when that element has at most
        ' one child node. The RESI_, COMM_, IND_ and SPECIAL_ variables below them are filled only
        ' when it has more than one.
        Dim strSTAIRCASE As String
        Dim strRESI_STAIR As String
        Dim strCOMM_STAIR As String
        Dim strIND_STAIR As String
        Dim strSPECIAL_STAIR As String
        Dim strPASSAGE As String
        Dim strRESI_PASSAGE As String

        Dim strCOMM_PASSAGE As String
        Dim strIND_PASSAGE As String
        Dim strSPECIAL_PASSAGE As String
        ' The hardship, lift machine, basement and balcony variables are filled from HARDSHIPAREA,
        ' LIFTMACHINEROOM, BASEMENTSTORE and BALCONY children. No child-count test is made for
        ' those elements, so each of them is always read as a per-use breakdown.
        Dim strRESI_HARDSHIP As String
        Dim strCOMM_HARDSHIP As String
        Dim strIND_HARDSHIP As String
        Dim strSPECIAL_HARDSHIP As String
        Dim strRESI_LIFTMACHINE As String


        Dim strCOMM_LIFTMACHINE As String
        Dim strIND_LIFTMACHINE As String
        Dim strSPECIAL_LIFTMACHINE As String
        Dim strRESI_BASEMENT As String

        Dim strCOMM_BASEMENT As String
        Dim strIND_BASEMENT As String
        Dim strSPECIAL_BASEMENT As String
        Dim strLIFT As String

        Dim strNO_OF_TENEMnets As String
        Dim strNO_OF_Staircases As String

        Dim strNO_OF_Lifts As String
        Dim strREFUGE_AREA As String

        Dim strRESI_BAL As String
        Dim strCOMM_BAL As String
        Dim strIND_BAL As String
        Dim strSPECIAL_BAL As String


        ' Holds NO_OF_PWORK after Val. The Double from Val is narrowed to Short, so a value above
        ' 32767 raises an overflow.
        Dim iLotCount As Short
        ' capture is set for each field inside a margin child. It says whether that field is one
        ' of the five names copied into the row.
        Dim capture As Boolean
        Dim capture_PROPFSI As Boolean
        ' The node variables follow nesting depth. Element walks the children of the matched node.
        ' detElement holds PLOT_DETAILS first and BLDG_DETAILS later. subDetElement walks the
        ' children of detElement or of a BLDG_DETAIL. subsubdetElement walks one level below that.
        ' subsubdetElementRow walks the fields of a single margin child.
        Dim Element As MSXML2.IXMLDOMNode
        Dim detElement As MSXML2.IXMLDOMNode
        Dim subDetElement As MSXML2.IXMLDOMNode = Nothing
        Dim subsubdetElement As MSXML2.IXMLDOMNode = Nothing
        Dim subsubdetElementRow As MSXML2.IXMLDOMNode = Nothing


        ' getElementsByTagName collects every element named psNodeName anywhere in objXML, in
        ' document order. Only item(0) is ever read, so later matches are ignored.
        Dim nodeList As MSXML2.IXMLDOMNodeList
        ' theRow is reused for the single plot row and then for every building row. Each use
        ' starts from a fresh NewRow.
        Dim theRow As DataRow

        '-Read Plot Details
        nodeList = objXML.getElementsByTagName(psNodeName)
        ' The match is case-sensitive and the loop does not exit early. If there are several
        ' PLOT_DETAILS children, the last one wins.
        For Each Element In nodeList.item(0).childNodes
            ' Only direct children of the first match are examined. A PLOT_DETAILS nested one
            ' level deeper is not found, and detElement then stays Nothing.
            If Element.nodeName = "PLOT_DETAILS" Then
                detElement = Element
            End If
        Next
        ' Runs before rsPlotDetails or rsBuildingDetails is touched below.
        Call CreateRecordSet()
        ' Starts at "0", so TOTAL_BUP_AREA is "0" when that element is absent. Most other columns
        ' get Nothing instead.
        Dim lsLotArea As String = "0"
        '================================================================
        With rsPlotDetails
            ' Exactly one plot row is written per call.
            theRow = .NewRow()
            theRow.BeginEdit()
            ' Needs a PLOT_DETAILS child; otherwise detElement was never set. If a child name
            ' repeats, the later element overwrites the earlier value.
            For Each subDetElement In detElement.childNodes
                ' UCase makes plot child names case-insensitive. Names with no Case are skipped.
                Select Case UCase(subDetElement.nodeName)
                    ' The plot's BLDG_USE goes to strPLOT_BLDG_USE, not strBLDG_USE. The building
                    ' loop resets strBLDG_USE, and that reset cannot touch this value.
                    Case "BLDG_USE"
                        strPLOT_BLDG_USE = subDetElement.text
                    ' The BLDG_STRUCTURE text is stored as is. It is not trimmed or otherwise
                    ' changed before it reaches the BLDG_STRUCTURE column.
                    Case "BLDG_STRUCTURE"
                        lsTrimmedSearchText = subDetElement.text
                    Case "GROSS_PLOT_AREA"
                        strGROSS_PLOT_AREA = subDetElement.text
                    Case "NET_PLOT_AREA"
                        strNET_PLOT_AREA = subDetElement.text
                    Case "ZONE"
                        lsSearchTextTo = subDetElement.text
                    ' The plot's BLDG_SUBUSE is kept in lsSearchTextFr. It is copied into
                    ' lsPlotSubUse before the building loop and becomes the starting BLDG_SUBUSE
                    ' for every building.
                    Case "BLDG_SUBUSE"
                        lsSearchTextFr = subDetElement.text
                    Case "AVERAGEPLOTWIDTH"
                        strAveragePlotWidth = subDetElement.text
                    Case "AVERAGEPLOTDEPTH"
                        strAveragePlotDepth = subDetElement.text
                    Case "EXCESSTENAMENT"
                        strExcesstename = subDetElement.text
                    Case "EXCESSCOVERAGEAREA"
                        strExcessCoverageArea = subDetElement.text
                    Case "CLUB_AREA"
                        strClubArea = subDetElement.text

                    Case "PLOT_USE"
                        strPLOT_USE = subDetElement.text
                    Case "PLOT_SUBUSE"
                        strPLOT_SUBUSE = subDetElement.text
                    Case "PLOT_USE_GROUP"
                        strPLOT_USE_GROUP = subDetElement.text
                    Case "PLOT_STRUCTURE"
                        strPLOT_STRUCTURE = subDetElement.text
                    Case "RADARODACOLUMN"
                        strRADARODACOLUMN = subDetElement.text
                    Case "RADARODABASEMENT"
                        strRADARODABASEMENT = subDetElement.text
                    ' Each DEDUCTION child overwrites only its own variable. If DEDUCTION appears
                    ' twice, a name present in both takes the later value, and a name present in
                    ' only one keeps that value. Children whose names are not listed are ignored.
                    Case "DEDUCTION"
                        For Each subsubdetElement In subDetElement.childNodes
                            ' Unlike ADDITION below, these names are compared without UCase, so
                            ' DEDUCTION children must be written exactly in upper case.
                            Select Case subsubdetElement.nodeName
                                Case "ROAD_ACQUIR_AREA"
                                    strROAD_ACQUIR_AREA = subsubdetElement.text
                                Case "DP_ROAD"
                                    strDP_ROAD = subsubdetElement.text

                                Case "EXISTS_ROAD"
                                    strEXISTS_ROAD = subsubdetElement.text
                                Case "RESERV_AREA"
                                    strRESERV_AREA = subsubdetElement.text
                                Case "AMENITY_AREA"
                                    strAMENITY_AREA = subsubdetElement.text
                                Case "OPEN_SPACE_AREA"
                                    strOPEN_SPACE_AREA = subsubdetElement.text
                                Case "INTERNAL_ROAD"
                                    strINTERNAL_ROAD = subsubdetElement.text
                                Case "PROPACCESS_ROAD"
                                    strPROPACCESS_ROAD = subsubdetElement.text
                                Case "TRANSFORMER_AREA"
                                    strTRANSFORMER_AREA = subsubdetElement.text

                                Case "OTHER"
                                    strOther = subsubdetElement.text


                            End Select

                        Next
                    ' ADDITION children are matched after UCase. For example, road_acquir_area and
                    ' ROAD_ACQUIR_AREA both fill strADDITION_ROAD_ACQUIR_AREA. The DEDUCTION loop
                    ' above would skip the lower-case form.
                    Case "ADDITION"
                        For Each subsubdetElement In subDetElement.childNodes
                            Select Case UCase(subsubdetElement.nodeName)
                                Case "ROAD_ACQUIR_AREA"
                                    strADDITION_ROAD_ACQUIR_AREA = subsubdetElement.text
                                Case "DP_ROAD"
                                    strADDITION_DP_ROAD = subsubdetElement.text
                                Case "EXISTS_ROAD"
                                    strADDITION_EXISTS_ROAD = subsubdetElement.text
                                Case "RESERV_AREA"
                                    strADDITION_RESERV_AREA = subsubdetElement.text
                                Case "AMENITY_AREA"
                                    strADDITION_AMENITY_AREA = subsubdetElement.text
                                Case "OPEN_SPACE_AREA"
                                    strADDITION_OPEN_SPACE_AREA = subsubdetElement.text
                                Case "INTERNAL_ROAD"
                                    strADDITION_INTERNAL_ROAD = subsubdetElement.text
                                Case "PROPACCESS_ROAD"
                                    strADDITION_PROPACCESS_ROAD = subsubdetElement.text
                                Case "TRANSFORMER_AREA"
                                    strADDITION_TRANSFORMER_AREA = subsubdetElement.text
                                Case "OTHER"
                                    strADDITION_OTHER = subsubdetElement.text

                            End Select
                        Next
                    Case "TDR_AREA"
                        strTDR_AREA = subDetElement.text
                    Case "PREV_EXCESS_BAL"
                        strPREV_EXCESS_BAL = subDetElement.text
                    Case "PREV_PERM_FLOOR_AREA"
                        strPREV_PERM_FLOOR_AREA = subDetElement.text
                    Case "PERM_BUP_AREA"
                        strPERM_BUP_AREA = subDetElement.text
                    Case "PERV_PROP_AREA"
                        strPERV_PROP_AREA = subDetElement.text
                    Case "EXISTING_FLOOR_AREA"
                        strEXISTING_FLOOR_AREA = subDetElement.text
                    Case "PREV_PERM_FSI"
                        strPREV_PERM_FSI = subDetElement.text
                    Case "PREV_CONSUME_FSI"
                        strPREV_CONSUME_FSI = subDetElement.text
                    Case "RESI_FSI"
                        strRESI_FSI = subDetElement.text
                    Case "COMM_FSI"
                        strCOMM_FSI = subDetElement.text
                    Case "IND_FSI"
                        strIND_FSI = subDetElement.text
                    Case "SPECIAL_FSI"
                        strSPECIAL_FSI = subDetElement.text
                    Case "COVERAGE"
                        strCOVERAGE = subDetElement.text
                    Case "TOTAL_BUP_AREA"
                        ' TOTAL_BUP_AREA is collected into lsLotArea, which keeps its "0" default
                        ' when the element is missing.
                        lsLotArea = subDetElement.text
                    Case "EXCESS_BALCONY"
                        strEXCESS_BALCONY = subDetElement.text
                    Case "EXCESS_TERRACE"
                        strEXCESS_TERRACE = subDetElement.text
                    Case "ABUTTING_ROAD"
                        strABUTTING_ROAD = subDetElement.text
                    Case "FIRE_WATER_TANK_OVERHEAD"
                        strFIRE_WATER_TANK_OVERHEAD = subDetElement.text
                    Case "FIRE_WATER_TANK_UNDERGROUND"
                        strFIRE_WATER_TANK_UNDERGROUND = subDetElement.text

                End Select

            Next
            ' Columns are filled only after the whole loop, so the order of children inside
            ' PLOT_DETAILS does not matter.
            theRow("BLDG_USE") = strPLOT_BLDG_USE
            ' BLDG_STRUCTURE, ZONE and BLDG_SUBUSE take their values from the three ls variables
            ' rather than from str variables. Any change to how those three elements are read must
            ' follow those names.
            theRow("BLDG_STRUCTURE") = lsTrimmedSearchText
            theRow("GROSS_PLOT_AREA") = strGROSS_PLOT_AREA
            theRow("NET_PLOT_AREA") = strNET_PLOT_AREA
            theRow("ZONE") = lsSearchTextTo
            theRow("AveragePlotDepth") = strAveragePlotDepth
            theRow("AveragePlotWidth") = strAveragePlotWidth
            ' lsSearchTextFr still holds the plot value here. The building loop overwrites it only
            ' after this row has been filled and added.
            theRow("BLDG_SUBUSE") = lsSearchTextFr
            ' Each DEDUCTION_ column receives the matching variable from the DEDUCTION loop, and
            ' each ADDITION_ column receives the one from the ADDITION loop. Mixing the two sets
            ' here would swap deductions and additions with no error raised.
            theRow("DEDUCTION_ROAD_ACQUIR_AREA") = strROAD_ACQUIR_AREA
            theRow("DEDUCTION_DP_ROAD") = strDP_ROAD
            theRow("DEDUCTION_EXISTS_ROAD") = strEXISTS_ROAD
            theRow("DEDUCTION_AMENITY_AREA") = strAMENITY_AREA
            theRow("DEDUCTION_OPEN_SPACE_AREA") = strOPEN_SPACE_AREA
            theRow("DEDUCTION_INTERNAL_ROAD") = strINTERNAL_ROAD
            theRow("DEDUCTION_PROPACCESS_ROAD") = strPROPACCESS_ROAD
            theRow("DEDUCTION_TRANSFORMER_AREA") = strTRANSFORMER_AREA
            theRow("DEDUCTION_OTHER") = strOther
            theRow("ADDITION_ROAD_ACQUIR_AREA") = strADDITION_ROAD_ACQUIR_AREA
            theRow("ADDITION_DP_ROAD") = strADDITION_DP_ROAD
            theRow("ADDITION_EXISTS_ROAD") = strADDITION_EXISTS_ROAD
            theRow("ADDITION_AMENITY_AREA") = strADDITION_AMENITY_AREA
            theRow("ADDITION_OPEN_SPACE_AREA") = strADDITION_OPEN_SPACE_AREA
            theRow("ADDITION_INTERNAL_ROAD") = strADDITION_INTERNAL_ROAD
            theRow("ADDITION_PROPACCESS_ROAD") = strADDITION_PROPACCESS_ROAD
            theRow("ADDITION_TRANSFORMER_AREA") = strADDITION_TRANSFORMER_AREA
            theRow("ADDITION_OTHER") = strADDITION_OTHER
            theRow("TDR_AREA") = strTDR_AREA
            theRow("PREV_EXCESS_BAL") = strPREV_EXCESS_BAL
            theRow("PREV_PERM_FLOOR_AREA") = strPREV_PERM_FLOOR_AREA
            theRow("PERM_BUP_AREA") = strPERM_BUP_AREA
            theRow("PERV_PROP_AREA") = strPERV_PROP_AREA
            theRow("EXISTING_FLOOR_AREA") = strEXISTING_FLOOR_AREA
            theRow("PREV_PERM_FSI") = strPREV_PERM_FSI
            theRow("PREV_CONSUME_FSI") = strPREV_CONSUME_FSI
            theRow("RESI_FSI") = strRESI_FSI
            theRow("COMM_FSI") = strCOMM_FSI
            theRow("IND_FSI") = strIND_FSI
            theRow("SPECIAL_FSI") = strSPECIAL_FSI
            theRow("COVERAGE") = strCOVERAGE
            ' The two RESERV_AREA columns are set here, apart from the other deduction and
            ' addition columns. The order of these assignments has no effect on the finished row.
            theRow("DEDUCTION_RESERV_AREA") = strRESERV_AREA
            theRow("ADDITION_RESERV_AREA") = strADDITION_RESERV_AREA
            theRow("EXCESSTENAMENT") = strExcesstename
            theRow("EXCESSCOVERAGEAREA") = strExcessCoverageArea
            theRow("CLUB_AREA") = strClubArea
            theRow("PLOT_USE") = strPLOT_USE
            theRow("PLOT_SUBUSE") = strPLOT_SUBUSE
            theRow("PLOT_USE_GROUP") = strPLOT_USE_GROUP
            theRow("PLOT_STRUCTURE") = strPLOT_STRUCTURE
            theRow("RADARODACOLUMN") = strRADARODACOLUMN
            theRow("RADARODABASEMENT") = strRADARODABASEMENT
            ' TOTAL_BUP_AREA always gets a value: either the element text or the "0" that
            ' lsLotArea started with.
            theRow("TOTAL_BUP_AREA") = lsLotArea   'Added On 100920
            ' These five columns fall back to "0" only when the element is missing. An element
            ' that is present but empty gives "", and that is stored as is.
            If strEXCESS_BALCONY IsNot Nothing Then
                theRow("EXCESS_BALCONY") = strEXCESS_BALCONY
            Else
                theRow("EXCESS_BALCONY") = "0"
            End If
            If strEXCESS_TERRACE IsNot Nothing Then
                theRow("EXCESS_TERRACE") = strEXCESS_TERRACE
            Else
                theRow("EXCESS_TERRACE") = "0"
            End If
            If strABUTTING_ROAD IsNot Nothing Then
                theRow("ABUTTING_ROAD") = strABUTTING_ROAD
            Else
                theRow("ABUTTING_ROAD") = "0"
            End If
            If strFIRE_WATER_TANK_OVERHEAD IsNot Nothing Then
                theRow("FIRE_WATER_TANK_OVERHEAD") = strFIRE_WATER_TANK_OVERHEAD
            Else
                theRow("FIRE_WATER_TANK_OVERHEAD") = "0"
            End If
            If strFIRE_WATER_TANK_UNDERGROUND IsNot Nothing Then
                theRow("FIRE_WATER_TANK_UNDERGROUND") = strFIRE_WATER_TANK_UNDERGROUND
            Else
                theRow("FIRE_WATER_TANK_UNDERGROUND") = "0"
            End If
            ' After Add, AcceptChanges ends the edit begun with BeginEdit and marks the row
            ' Unchanged. A later GetChanges or adapter Update therefore sees it as an existing
            ' row, not an added one.
            .Rows.Add(theRow)
            theRow.AcceptChanges()
        End With

        '================================================================
        'Read Building Elements
        For Each Element In nodeList.item(0).childNodes
            ' This is the same exact-case, last-match-wins search. If there is no BLDG_DETAILS,
            ' detElement still holds PLOT_DETAILS, and the loop below scans plot children for
            ' BLDG_DETAIL instead.
            If Element.nodeName = "BLDG_DETAILS" Then
                detElement = Element
            End If
        Next

        ' The plot row is already in its table. Every building row below comes from its own
        ' NewRow.
        theRow = Nothing   'Added On 16/02/2013   'Added For On 10092013
        ' lsPlotSubUse saves the plot's BLDG_SUBUSE before the building loop reuses
        ' lsSearchTextFr. Each BLDG_DETAIL restores lsSearchTextFr from here at its start.
        Dim lsPlotSubUse As String = lsSearchTextFr

        With rsBuildingDetails
            ' Children of BLDG_DETAILS are matched after UCase, so bldg_detail also counts. The
            ' search for BLDG_DETAILS itself above used exact case.
            For Each Element In detElement.childNodes
                ' Only children named BLDG_DETAIL produce rows. Any other child of BLDG_DETAILS is
                ' skipped.
                Select Case UCase(Element.nodeName)
                    Case "BLDG_DETAIL"
                        ' Every building value is cleared per building, so a building that lacks
                        ' an element does not keep the previous building's value. BLDG_SUBUSE
                        ' falls back to the plot's value. Only the margin ID carries over.
                        strBUILDINGTYPE = ""
                        strPREMIUMTERRACE = ""
                        ' Resetting iLotCount to 0 means a building without NO_OF_PWORK writes no
                        ' margin rows, even when the building before it had a positive count.
                        iLotCount = 0 : lsSearchTextFr = lsPlotSubUse
                        strNAME = Nothing : strNAME_OF_PWORK = Nothing : strBLDG_USE = Nothing : strFLOOR_No = Nothing
                        strBLDG_COVERAGE = Nothing : strBuildingHeight = Nothing : strTERRACE = Nothing : strProfOffice = Nothing : strLIFT = Nothing
                        strBLDG_RESI_FSI = Nothing : strBLDG_COMM_FSI = Nothing : strBLDG_IND_FSI = Nothing : strBLDG_SPECIAL_FSI = Nothing
                        strSTAIRCASE = Nothing : strRESI_STAIR = Nothing : strCOMM_STAIR = Nothing : strIND_STAIR = Nothing : strSPECIAL_STAIR = Nothing
                        strPASSAGE = Nothing : strRESI_PASSAGE = Nothing : strCOMM_PASSAGE = Nothing : strIND_PASSAGE = Nothing : strSPECIAL_PASSAGE = Nothing
                        strRESI_HARDSHIP = Nothing : strCOMM_HARDSHIP = Nothing : strIND_HARDSHIP = Nothing : strSPECIAL_HARDSHIP = Nothing
                        strRESI_LIFTMACHINE = Nothing : strCOMM_LIFTMACHINE = Nothing : strIND_LIFTMACHINE = Nothing : strSPECIAL_LIFTMACHINE = Nothing
                        strRESI_BASEMENT = Nothing : strCOMM_BASEMENT = Nothing : strIND_BASEMENT = Nothing : strSPECIAL_BASEMENT = Nothing
                        strNO_OF_TENEMnets = Nothing : strNO_OF_Staircases = Nothing : strNO_OF_Lifts = Nothing : strREFUGE_AREA = Nothing
                        strRESI_BAL = Nothing : strCOMM_BAL = Nothing : strIND_BAL = Nothing : strSPECIAL_BAL = Nothing
                        ' Order matters here. Margin rows are built the moment MARGIN or MARGINS
                        ' is reached, from values read so far. NO_OF_PWORK and every other field
                        ' must come before it. A field placed after the margins never reaches this
                        ' building's rows.
                        For Each subDetElement In Element.childNodes
                            capture = False
                            ' Building child names are matched after UCase, so Height and HEIGHT
                            ' both fill strBuildingHeight. A name with no Case below falls to Case
                            ' Else and is ignored.
                            Select Case UCase(subDetElement.nodeName)
                                Case "NAME"
                                    strNAME = subDetElement.text
                                Case "NO_OF_PWORK"
                                    ' Val reads only a leading number. "3" gives 3, "3 wings"
                                    ' gives 3, and "" or "abc" gives 0. Narrowing to Short rounds
                                    ' halves to even, so "2.5" gives 2 and "3.5" gives 4.
                                    iLotCount = Val(subDetElement.text)
                                Case "NAME_OF_PWORK"
                                    strNAME_OF_PWORK = subDetElement.text
                                ' FLOOR_NO is kept as raw text. It is not converted to a number,
                                ' and it is not compared with any other building value.
                                Case "FLOOR_NO"
                                    strFLOOR_No = subDetElement.text
                                Case "BLDG_USE"
                                    strBLDG_USE = subDetElement.text
                                Case "BLDG_SUBUSE"
                                    ' This variable already holds the plot's BLDG_SUBUSE, and the
                                    ' plot row was written above, so reusing it leaves that row
                                    ' unchanged. A building without BLDG_SUBUSE inherits the
                                    ' plot's value.
                                    lsSearchTextFr = subDetElement.text

                                ' A building's COVERAGE goes to strBLDG_COVERAGE. The plot's
                                ' COVERAGE, already written to the plot row, is not affected.
                                Case "COVERAGE"
                                    strBLDG_COVERAGE = subDetElement.text
                                Case "HEIGHT"
                                    strBuildingHeight = subDetElement.text
                                Case "TERRACE"
                                    strTERRACE = subDetElement.text
                                Case "LIFT"
                                    strLIFT = subDetElement.text

                                ' BUILDINGTYPE and PREMIUMTERRACE, when present, replace the
                                ' empty-string defaults set at the start of this building.
                                Case "BUILDINGTYPE"
                                    strBUILDINGTYPE = subDetElement.text
                                Case "PREMIUMTERRACE"
                                    strPREMIUMTERRACE = subDetElement.text
                                ' Both NO_OF_TENEMS and NO_OF_TENEMNETS feed the same
                                ' NO_OF_TENEMNETS column. If both are present, the later one wins.
                                Case "NO_OF_TENEMS"
                                    strNO_OF_TENEMnets = subDetElement.text
                                    '---------------- Added On 09/02/2011------------------------
                                Case "NO_OF_TENEMNETS"
                                    strNO_OF_TENEMnets = subDetElement.text
                                    '------------------------------------------------------------
                                Case "NO_OF_STAIRCASES"
                                    strNO_OF_Staircases = subDetElement.text
                                Case "NO_OF_LIFTS"
                                    strNO_OF_Lifts = subDetElement.text
                                Case "REFUGE_AREA"
                                    strREFUGE_AREA = subDetElement.text

                                Case "PROP_FSI"
                                    ' PROP_FSI children are case-insensitive. PROF_OFF is stored
                                    ' in the PROF_OFF column.
                                    For Each subsubdetElement In subDetElement.childNodes
                                        capture_PROPFSI = False
                                        Select Case UCase(subsubdetElement.nodeName)
                                            Case "COMM_FSI"
                                                strBLDG_COMM_FSI = subsubdetElement.text
                                            Case "RESI_FSI"
                                                strBLDG_RESI_FSI = subsubdetElement.text
                                            Case "IND_FSI"
                                                strBLDG_IND_FSI = subsubdetElement.text
                                            Case "SPECIAL_FSI"
                                                strBLDG_SPECIAL_FSI = subsubdetElement.text
                                            Case "PROF_OFF"
                                                strProfOffice = subsubdetElement.text
                                        End Select
                                    Next
                                ' Each BALCONY child fills only the variable for its own use.
                                ' Unknown names are ignored, and if BALCONY appears twice, a name
                                ' present in both takes the later text.
                                Case "BALCONY"
                                    For Each subsubdetElement In subDetElement.childNodes
                                        capture_PROPFSI = False
                                        Select Case UCase(subsubdetElement.nodeName)
                                            Case "RESI_BAL"
                                                strRESI_BAL = subsubdetElement.text

                                            Case "COMM_BAL"
                                                strCOMM_BAL = subsubdetElement.text
                                            Case "IND_BAL"
                                                strIND_BAL = subsubdetElement.text

                                            Case "SPECIAL_BAL"
                                                strSPECIAL_BAL = subsubdetElement.text

                                        End Select
                                    Next
                                Case "STAIRCASE"
                                    ' With more than one child node, STAIRCASE is read as a
                                    ' per-use breakdown. Otherwise its whole text goes to the
                                    ' STAIRCASE column. A STAIRCASE holding a single child element
                                    ' takes the else branch, so that child's text lands in
                                    ' STAIRCASE, not in RESI_STAIR or its siblings.
                                    If subDetElement.childNodes.length > 1 Then
                                        For Each subsubdetElement In subDetElement.childNodes
                                            Select Case UCase(subsubdetElement.nodeName)
                                                Case "RESI_STAIR"
                                                    strRESI_STAIR = subsubdetElement.text
                                                Case "COMM_STAIR"
                                                    strCOMM_STAIR = subsubdetElement.text
                                                Case "IND_STAIR"
                                                    strIND_STAIR = subsubdetElement.text

                                                Case "SPECIAL_STAIR"
                                                    strSPECIAL_STAIR = subsubdetElement.text
                                            End Select
                                        Next
                                    Else
                                        strSTAIRCASE = subDetElement.text
                                    End If

                                Case "PASSAGE"
                                    ' PASSAGE uses the same rule as STAIRCASE. More than one child
                                    ' node means a per-use breakdown. Otherwise the whole text
                                    ' goes to PASSAGE, including when there is only one child
                                    ' element.
                                    If subDetElement.childNodes.length > 1 Then
                                        For Each subsubdetElement In subDetElement.childNodes
                                            Select Case UCase(subsubdetElement.nodeName)
                                                Case "RESI_PASSAGE"
                                                    strRESI_PASSAGE = subsubdetElement.text
                                                Case "COMM_PASSAGE"
                                                    strCOMM_PASSAGE = subsubdetElement.text

                                                Case "IND_PASSAGE"
                                                    strIND_PASSAGE = subsubdetElement.text

                                                Case "SPECIAL_PASSAGE"
                                                    strSPECIAL_PASSAGE = subsubdetElement.text
                                            End Select
                                        Next
                                    Else
                                        strPASSAGE = subDetElement.text
                                    End If

                                ' Unlike STAIRCASE and PASSAGE, HARDSHIPAREA is always read child
                                ' by child. Plain text directly inside it matches no Case and is
                                ' lost.
                                Case "HARDSHIPAREA"
                                    For Each subsubdetElement In subDetElement.childNodes
                                        Select Case UCase(subsubdetElement.nodeName)
                                            Case "RESI_HARDSHIP"
                                                strRESI_HARDSHIP = subsubdetElement.text
                                            Case "COMM_HARDSHIP"
                                                strCOMM_HARDSHIP = subsubdetElement.text
                                            Case "IND_HARDSHIP"
                                                strIND_HARDSHIP = subsubdetElement.text

                                            Case "SPECIAL_HARDSHIP"
                                                strSPECIAL_HARDSHIP = subsubdetElement.text
                                        End Select
                                    Next
                                ' LIFTMACHINEROOM follows the same pattern as HARDSHIPAREA: each
                                ' known child fills its own variable, and everything else inside
                                ' it is skipped.
                                Case "LIFTMACHINEROOM"
                                    For Each subsubdetElement In subDetElement.childNodes
                                        Select Case UCase(subsubdetElement.nodeName)
                                            Case "RESI_LIFTMACHINE"
                                                strRESI_LIFTMACHINE = subsubdetElement.text
                                            Case "COMM_LIFTMACHINE"
                                                strCOMM_LIFTMACHINE = subsubdetElement.text
                                            Case "IND_LIFTMACHINE"
                                                strIND_LIFTMACHINE = subsubdetElement.text

                                            Case "SPECIAL_LIFTMACHINE"
                                                strSPECIAL_LIFTMACHINE = subsubdetElement.text
                                        End Select
                                    Next
                                ' BASEMENTSTORE is read the same way. Its four variables stay
                                ' Nothing for any use that has no matching child.
                                Case "BASEMENTSTORE"
                                    For Each subsubdetElement In subDetElement.childNodes
                                        Select Case UCase(subsubdetElement.nodeName)
                                            Case "RESI_BASEMENT"
                                                strRESI_BASEMENT = subsubdetElement.text
                                            Case "COMM_BASEMENT"
                                                strCOMM_BASEMENT = subsubdetElement.text
                                            Case "IND_BASEMENT"
                                                strIND_BASEMENT = subsubdetElement.text

                                            Case "SPECIAL_BASEMENT"
                                                strSPECIAL_BASEMENT = subsubdetElement.text
                                        End Select
                                    Next

                                Case "MARGIN"
                                    ' No margin rows are written when iLotCount is 0, so a
                                    ' building with NO_OF_PWORK missing, zero or non-numeric
                                    ' contributes nothing. The number of rows equals the
                                    ' number of MARGIN children, not iLotCount. For example, a
                                    ' count of 4 with 2 children gives 2 rows.
                                    If iLotCount > 0 Then
                                        ' The outer Case has already matched MARGIN, so this
                                        ' branch is always taken whenever iLotCount is positive.
                                        Select Case UCase(subDetElement.nodeName)
                                            Case "MARGIN"
                                                ' Each child becomes a row, whatever its name.
                                                For Each subsubdetElement In subDetElement.childNodes
                                                    theRow = .NewRow()
                                                    theRow.BeginEdit()
                                                    ' The first attribute of each margin child is used
                                                    ' as the row ID. A blank value keeps the previous
                                                    ' ID, which may come from an earlier building. A
                                                    ' child with no attributes makes item(0) Nothing,
                                                    ' and reading its text fails.
                                                    If Trim(subsubdetElement.attributes.item(0).text) <> "" Then
                                                        strID = subsubdetElement.attributes.item(0).text
                                                    End If
                                                    ' The building-level values up to PREMIUMTERRACE are
                                                    ' copied into every margin row of this building.
                                                    ' Per-row margin values follow.
                                                    theRow("ID") = strID
                                                    theRow("NAME") = strNAME
                                                    ' NO_OF_PWORK is written from iLotCount, the Short
                                                    ' produced by Val, not from the element text. For
                                                    ' example, "3.5" is stored as 4, and the same count
                                                    ' is repeated in every margin row of the building.
                                                    theRow("NO_OF_PWORK") = iLotCount
                                                    theRow("FLOOR_NO") = strFLOOR_No
                                                    theRow("BLDG_USE") = strBLDG_USE
                                                    ' BLDG_SUBUSE is the building's own value if it
                                                    ' appeared before the margins, and otherwise the
                                                    ' plot's value restored from lsPlotSubUse.
                                                    theRow("BLDG_SUBUSE") = lsSearchTextFr
                                                    theRow("COVERAGE") = strBLDG_COVERAGE
                                                    theRow("HEIGHT") = strBuildingHeight
                                                    theRow("TERRACE") = strTERRACE
                                                    ' STAIRCASE and PASSAGE stay Nothing in the row when
                                                    ' the building gave a per-use breakdown. The RESI_
                                                    ' to SPECIAL_ stair and passage columns stay Nothing
                                                    ' when it gave plain text.
                                                    theRow("STAIRCASE") = strSTAIRCASE
                                                    theRow("LIFT") = strLIFT
                                                    theRow("PASSAGE") = strPASSAGE
                                                    theRow("NO_OF_TENEMNETS") = strNO_OF_TENEMnets
                                                    theRow("NO_OF_Staircases") = strNO_OF_Staircases
                                                    theRow("NO_OF_Lifts") = strNO_OF_Lifts
                                                    theRow("REFUGE_AREA") = strREFUGE_AREA
                                                    theRow("COMM_FSI") = strBLDG_COMM_FSI
                                                    theRow("RESI_FSI") = strBLDG_RESI_FSI
                                                    theRow("IND_FSI") = strBLDG_IND_FSI
                                                    theRow("SPECIAL_FSI") = strBLDG_SPECIAL_FSI
                                                    theRow("RESI_BAL") = strRESI_BAL
                                                    theRow("COMM_BAL") = strCOMM_BAL
                                                    theRow("IND_BAL") = strIND_BAL
                                                    theRow("SPECIAL_BAL") = strSPECIAL_BAL
                                                    theRow("RESI_STAIR") = strRESI_STAIR
                                                    theRow("COMM_STAIR") = strCOMM_STAIR
                                                    theRow("IND_STAIR") = strIND_STAIR
                                                    theRow("SPECIAL_STAIR") = strSPECIAL_STAIR
                                                    theRow("RESI_PASSAGE") = strRESI_PASSAGE
                                                    theRow("COMM_PASSAGE") = strCOMM_PASSAGE
                                                    theRow("IND_PASSAGE") = strIND_PASSAGE
                                                    theRow("SPECIAL_PASSAGE") = strSPECIAL_PASSAGE
                                                    theRow("RESI_HARDSHIP") = strRESI_HARDSHIP
                                                    theRow("COMM_HARDSHIP") = strCOMM_HARDSHIP
                                                    theRow("IND_HARDSHIP") = strIND_HARDSHIP
                                                    theRow("SPECIAL_HARDSHIP") = strSPECIAL_HARDSHIP
                                                    theRow("RESI_LIFTMACHINE") = strRESI_LIFTMACHINE
                                                    theRow("COMM_LIFTMACHINE") = strCOMM_LIFTMACHINE
                                                    theRow("IND_LIFTMACHINE") = strIND_LIFTMACHINE
                                                    theRow("SPECIAL_LIFTMACHINE") = strSPECIAL_LIFTMACHINE
                                                    theRow("RESI_BASEMENT") = strRESI_BASEMENT
                                                    theRow("COMM_BASEMENT") = strCOMM_BASEMENT
                                                    theRow("IND_BASEMENT") = strIND_BASEMENT
                                                    theRow("SPECIAL_BASEMENT") = strSPECIAL_BASEMENT
                                                    ' PROF_OFF comes from the PROF_OFF child of
                                                    ' PROP_FSI, held in strProfOffice. It is Nothing
                                                    ' when PROP_FSI was absent or came after the
                                                    ' margins.
                                                    theRow("PROF_OFF") = strProfOffice
                                                    ' These two hold "" rather than Nothing when the
                                                    ' building lacked the elements, because of the reset
                                                    ' at the start of each building.
                                                    theRow("BUILDINGTYPE") = strBUILDINGTYPE
                                                    theRow("PREMIUMTERRACE") = strPREMIUMTERRACE
                                                    ' Only PWORKNAME, FRONT, SIDE1, SIDE2 and REAR are
                                                    ' copied, and other children are ignored. A row
                                                    ' missing any of these leaves that column at its
                                                    ' default.
                                                    For Each subsubdetElementRow In subsubdetElement.childNodes
                                                        ' capture is cleared for every field, so a match on
                                                        ' one field does not carry over to the next.
                                                        capture = False

                                                        ' Field names are matched after UCase. Front, FRONT
                                                        ' and front all count as FRONT.
                                                        Select Case UCase(subsubdetElementRow.nodeName)
                                                            Case "PWORKNAME"
                                                                capture = True

                                                            Case "FRONT"
                                                                capture = True

                                                            Case "SIDE1"
                                                                capture = True

                                                            Case "SIDE2"
                                                                capture = True

                                                            Case "REAR"
                                                                capture = True

                                                        End Select
                                                        If capture Then
                                                            ' PWORKNAME fills NAME_OF_PWORK. The other four go
                                                            ' to the column of the same upper-cased name, so
                                                            ' those columns must exist in rsBuildingDetails.
                                                            If UCase(subsubdetElementRow.nodeName) = "PWORKNAME" Then
                                                                theRow("NAME_OF_PWORK") = subsubdetElementRow.text
                                                            Else
                                                                ' The column name is the upper-cased element name,
                                                                ' so <front> writes the FRONT column. If a field
                                                                ' appears twice in one margin child, the later text
                                                                ' wins.
                                                                theRow(UCase(subsubdetElementRow.nodeName)) = subsubdetElementRow.text
                                                            End If
                                                        End If
                                                    Next
                                                    ' As with the plot row, the row is added and then
                                                    ' marked Unchanged.
                                                    .Rows.Add(theRow)
                                                    theRow.AcceptChanges()

                                                Next
                                        End Select
                                    End If
                                ' MARGINS is handled the same way as MARGIN. A change to one
                                ' branch has to be repeated in the other, or the two spellings
                                ' will produce different rows.
                                Case "MARGINS"
                                    ' The guard and the inner name test mirror the MARGIN branch.
                                    ' iLotCount gates both spellings in the same way, and the rows
                                    ' built here match those built there column for column.
                                    If iLotCount > 0 Then
                                        Select Case UCase(subDetElement.nodeName)
                                            Case "MARGINS"
                                                For Each subsubdetElement In subDetElement.childNodes
                                                    theRow = .NewRow()
                                                    theRow.BeginEdit()
                                                    If Trim(subsubdetElement.attributes.item(0).text) <> "" Then
                                                        strID = subsubdetElement.attributes.item(0).text
                                                    End If
                                                    theRow("ID") = strID
                                                    theRow("NAME") = strNAME
                                                    theRow("NO_OF_PWORK") = iLotCount
                                                    theRow("FLOOR_NO") = strFLOOR_No
                                                    theRow("BLDG_USE") = strBLDG_USE
                                                    theRow("BLDG_SUBUSE") = lsSearchTextFr
                                                    theRow("COVERAGE") = strBLDG_COVERAGE
                                                    theRow("HEIGHT") = strBuildingHeight
                                                    theRow("TERRACE") = strTERRACE
                                                    theRow("STAIRCASE") = strSTAIRCASE
                                                    theRow("LIFT") = strLIFT
                                                    theRow("PASSAGE") = strPASSAGE
                                                    theRow("NO_OF_TENEMNETS") = strNO_OF_TENEMnets
                                                    theRow("NO_OF_Staircases") = strNO_OF_Staircases
                                                    theRow("NO_OF_Lifts") = strNO_OF_Lifts
                                                    theRow("REFUGE_AREA") = strREFUGE_AREA
                                                    theRow("COMM_FSI") = strBLDG_COMM_FSI
                                                    theRow("RESI_FSI") = strBLDG_RESI_FSI
                                                    theRow("IND_FSI") = strBLDG_IND_FSI
                                                    theRow("SPECIAL_FSI") = strBLDG_SPECIAL_FSI
                                                    theRow("RESI_BAL") = strRESI_BAL
                                                    theRow("COMM_BAL") = strCOMM_BAL
                                                    theRow("IND_BAL") = strIND_BAL
                                                    theRow("SPECIAL_BAL") = strSPECIAL_BAL
                                                    theRow("RESI_STAIR") = strRESI_STAIR
                                                    theRow("COMM_STAIR") = strCOMM_STAIR
                                                    theRow("IND_STAIR") = strIND_STAIR
                                                    theRow("SPECIAL_STAIR") = strSPECIAL_STAIR
                                                    theRow("RESI_PASSAGE") = strRESI_PASSAGE
                                                    theRow("COMM_PASSAGE") = strCOMM_PASSAGE
                                                    theRow("IND_PASSAGE") = strIND_PASSAGE
                                                    theRow("SPECIAL_PASSAGE") = strSPECIAL_PASSAGE
                                                    theRow("RESI_HARDSHIP") = strRESI_HARDSHIP
                                                    theRow("COMM_HARDSHIP") = strCOMM_HARDSHIP
                                                    theRow("IND_HARDSHIP") = strIND_HARDSHIP
                                                    theRow("SPECIAL_HARDSHIP") = strSPECIAL_HARDSHIP
                                                    theRow("RESI_LIFTMACHINE") = strRESI_LIFTMACHINE
                                                    theRow("COMM_LIFTMACHINE") = strCOMM_LIFTMACHINE
                                                    theRow("IND_LIFTMACHINE") = strIND_LIFTMACHINE
                                                    theRow("SPECIAL_LIFTMACHINE") = strSPECIAL_LIFTMACHINE
                                                    theRow("RESI_BASEMENT") = strRESI_BASEMENT
                                                    theRow("COMM_BASEMENT") = strCOMM_BASEMENT
                                                    theRow("IND_BASEMENT") = strIND_BASEMENT
                                                    theRow("SPECIAL_BASEMENT") = strSPECIAL_BASEMENT
                                                    theRow("PROF_OFF") = strProfOffice
                                                    theRow("BUILDINGTYPE") = strBUILDINGTYPE
                                                    theRow("PREMIUMTERRACE") = strPREMIUMTERRACE
                                                    For Each subsubdetElementRow In subsubdetElement.childNodes
                                                        capture = False

                                                        Select Case UCase(subsubdetElementRow.nodeName)
                                                            Case "PWORKNAME"
                                                                capture = True

                                                            Case "FRONT"
                                                                capture = True

                                                            Case "SIDE1"
                                                                capture = True

                                                            Case "SIDE2"
                                                                capture = True

                                                            Case "REAR"
                                                                capture = True

                                                        End Select
                                                        If capture Then
                                                            If UCase(subsubdetElementRow.nodeName) = "PWORKNAME" Then
                                                                theRow("NAME_OF_PWORK") = subsubdetElementRow.text
                                                            Else
                                                                theRow(UCase(subsubdetElementRow.nodeName)) = subsubdetElementRow.text
                                                            End If
                                                        End If
                                                    Next
                                                    .Rows.Add(theRow)
                                                    theRow.AcceptChanges()
                                                Next
                                        End Select
                                    End If


                                ' Building children not listed above are skipped without error.
                                Case Else
                            End Select
                        Next
                End Select
            Next
        End With
        ' This is the total number of margin rows. For example, two buildings with 3 and 2 margin
        ' children give 5, not 2.
        pvBldgCount = rsBuildingDetails.Rows.Count
        ' Fixed names let callers reach the tables as Tables("PLOTDETAILS") and
        ' Tables("BUILDINGDETAILS"), as well as by index.
        rsPlotDetails.TableName = "PLOTDETAILS"
        rsBuildingDetails.TableName = "BUILDINGDETAILS"
        ' A new DataSet is built on every call. The tables added are rsPlotDetails and
        ' rsBuildingDetails themselves, not copies.
        Dim rdtData As DataSet = New DataSet
        ' A DataTable can belong to only one DataSet, and Add throws if either table already
        ' belongs to another.
        rdtData.Tables.Add(rsPlotDetails)
        rdtData.Tables.Add(rsBuildingDetails)
        ' The caller receives PLOTDETAILS with exactly one row, and BUILDINGDETAILS with one row
        ' per margin child of each building whose count was positive. BUILDINGDETAILS is empty
        ' when no building qualifies.
        Return rdtData
    End Function
End Class
