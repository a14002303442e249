Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Data.OleDb
Imports RALNETEC.CommonFunctions
Imports RALNETEC.DataAccess
Imports RALNETEC.Verification
Imports System.Math
Imports RALNETEC.eDCR.Bus_Logic
Imports RALNETEC.BPAMS.BusinessLogic
Partial Public Class clsXML

#Region "AUTO-DCR Functions"


    ''' <summary>
    ''' Reads the element named psNodeName from objXML into two tables and returns them in a new
    ''' DataSet. PLOTDETAILS always gets exactly one row. BUILDINGDETAILS gets one row per margin
    ''' entry, not one per building. pvBldgCount receives the BUILDINGDETAILS row count.
    ''' </summary>
    Public Function readReviseDetailsAutoDCR(ByVal psNodeName As String, ByRef pvBldgCount As Object) As DataSet
        ' oNode walks the children of BLDG_DETAILS. oSubNode walks the children of PLOT_DETAILS or
        ' of one BLDG_DETAIL. oSubNode2 is one level below that: a DEDUCTION, ADDITION, PROP_FSI,
        ' BALCONY or SLAB_AREA child, or a margin entry. oSubNode3 walks the fields inside one
        ' margin entry.
        Dim oNode As MSXML2.IXMLDOMNode
        Dim oSubNode As MSXML2.IXMLDOMNode
        Dim oSubNode2 As MSXML2.IXMLDOMNode
        Dim oSubNode3 As MSXML2.IXMLDOMNode
        Dim oSubNode4 As MSXML2.IXMLDOMNode
        ' vBuildingId holds the NAME text of the current BLDG_DETAIL and is set back to Nothing at
        ' the start of each one. A building without NAME therefore writes "" and never inherits
        ' the previous building's name.
        Dim vBuildingId As String
        Dim vPWorkName As String
        ' lNodeList holds every element named psNodeName. Only index 0 is used, and both scans
        ' below start from that element.
        Dim lNodeList As MSXML2.IXMLDOMNodeList
        ' These four hold the plot-level FSI figures read directly under PLOT_DETAILS.
        ' Building-level figures from a PROP_FSI group go into strCOMM_FSI, strRESIFSI, strIND_FSI
        ' and strSPECIAL_FSI instead, so the plot row and the building rows never share these
        ' values.
        Dim str_Comm_Fsi As String
        Dim str_Resi_Fsi As String
        Dim str_Ind_Fsi As String
        Dim str_Special_Fsi As String
        ' strconsume_FSI, strcoverage and strMeasureMap feed the plot row only. Like every local
        ' here, they start as Nothing on each call, and the plot section runs once per call.
        Dim strconsume_FSI As String
        Dim strcoverage As String
        Dim strMeasureMap As String
        Dim blnhasValue As Boolean
        ' The balcony and slab variables are filled from a building's BALCONY and SLAB_AREA groups
        ' and copied into each of its margin rows. They are cleared at the start of every
        ' BLDG_DETAIL.
        Dim strRESI_BAL As String
        Dim strCOMM_BAL As String
        Dim strIND_BAL As String
        Dim strSPECIAL_BAL As String
        Dim strCOMM_SLAB As String
        Dim strRESI_SLAB As String
        Dim strIND_SLAB As String
        Dim strSPECIAL_SLAB As String
        Dim strCov As String
        Dim strHeight As String
        Dim strTerrace As String
        Dim strStaircase As String
        Dim strLift As String
        Dim strPassage As String
        Dim str_No_Of_Tenemnets As String
        Dim strNo_Of_Staircases As String
        Dim strNo_Of_Lifts As String
        ' strFLOOR_NO keeps the FLOOR_NO text as given. Its write step defaults to "" rather than
        ' "0", so it is handled as text, not as a figure.
        Dim strFLOOR_NO As String
        Dim strRESIFSI As String
        ' bln_Has_Attr_Value is set afresh for each field inside a margin entry. It records
        ' whether the field's upper-cased name is one of the five accepted margin fields.
        Dim bln_Has_Attr_Value As Boolean
        Dim strPWORKNAME_1 As String
        Dim strPWORKNAME_2 As String
        Dim strPWORKNAME_3 As String
        Dim strPWORKNAME_4 As String
        Dim strPWORKNAME_5 As String
        Dim strPWORKNAME_6 As String
        Dim strPWORKNAME_7 As String
        Dim strPWORKNAME_8 As String
        Dim strPWORKNAME_9 As String
        Dim strPWORKNAME_10 As String
        ' strMargins_ID starts as Nothing on each call and is not among the values cleared per
        ' BLDG_DETAIL. It is updated only when an entry's first attribute is non-blank.
        Dim strMargins_ID As String
        ' shtNO_OF_PWORK is a Short and acts as a gate: it must be above zero when MARGIN or
        ' MARGINS is reached. It is reset to 0 for every building.
        Dim shtNO_OF_PWORK As Short
        Dim strCurNode As String
        'Purpose:       Reads Revise Details AutoDCR & stores into record set
        Dim strPLOT_USE As String
        Dim strPLOT_SUBUSE As String
        Dim strPLOT_STRUCTURE As String
        Dim strGROSS_PLOT_AREA As String
        Dim strNET_PLOT_AREA As String
        Dim strZONE As String
        Dim strDEDUCTION_ROAD_ACQUIR_AREA As String
        Dim strDEDUCTION_DP_ROAD As String
        Dim strDEDUCTION_EXISTS_ROAD As String
        Dim strDEDUCTION_RESERV_AREA As String
        Dim strDEDUCTION_AMENITY_AREA As String
        Dim strDEDUCTION_OPEN_SPACE_AREA As String
        Dim strDEDUCTION_INTERNAL_ROAD As String
        Dim strDEDUCTION_PROPACCESS_ROAD As String
        Dim strDEDUCTION_TRANSFORMER_AREA As String
        Dim strDEDUCTION_OTHER As String
        Dim strADDITION_ROAD_ACQUIR_AREA As String
        Dim strADDITION_DP_ROAD As String
        Dim strADDITION_EXISTS_ROAD As String
        Dim strADDITION_RESERV_AREA As String
        Dim strADDITION_AMENITY_AREA As String
        Dim strADDITION_OPEN_SPACE_AREA As String
        Dim strADDITION_INTERNAL_ROAD As String
        Dim strADDITION_PROPACCESS_ROAD As String
        Dim strADDITION_TRANSFORMER_AREA As String
        Dim strADDITION_OTHER As String
        Dim blnPLOT As Boolean
        Dim blnDEDUCTION As Boolean
        Dim blnADDITION As Boolean
        ' TDR_AREA, EXCESS_BALCONY and the built-up and FSI totals are plot-wide figures kept as
        ' raw text. No arithmetic is done on them in this method.
        Dim strTDR_AREA As String
        Dim strEXCESS_BALCONY As String
        Dim strTOT_PERM_BUP_AREA As String
        Dim strTOTAL_PARKING As String
        Dim strPERM_BUP_AREA As String
        Dim strPROP_BUP_AREA As String
        Dim strEXISTING_BUA_AREA As String
        Dim strPERM_FSI As String
        Dim strTOTAL_BUP_AREA As String
        Dim strTOTAL_BUA_AREA As String
        Dim strCOVERAGE_PERCENTAGE As String
        Dim strPLOT_WIDTH As String
        Dim strPLOT_ABUTTINGROADWIDTH As String
        Dim strPLOT_FRONTAGE As String
        Dim strPLOT_COMPOUNDWALLHT As String
        Dim strSUB_STRUCTURE_AREA_ADDITION As String
        Dim strEXIST_BUA_AREA As String
        Dim strCOMM_FSI As String
        Dim strRESI_FSI As String
        Dim strIND_FSI As String
        Dim strSPECIAL_FSI As String
        Dim blnPROP_FSI As Boolean
        Dim strBALCONY As String
        Dim strRECHARGING_PIT As String
        Dim blnMARGINS As Boolean
        Dim blnBALCONY As Boolean
        ' The strBUILDING_ group holds the scalar tags of one building. Each is cleared at the
        ' start of a BLDG_DETAIL and copied into every margin row that building produces.
        Dim strBUILDING_USE As String
        Dim strBUILDING_SUBUSE As String
        Dim strBUILDING_Coverage As String
        Dim strBUILDING_HEIGHT As String
        Dim strBUILDING_TERRACE As String
        Dim strBUILDING_STAIRCASE As String
        Dim strBUILDING_LIFT As String
        Dim strBUILDING_PASSAGE As String
        Dim strBUILDING_No_Of_Tenemnets As String
        Dim strBUILDING_No_Of_Staircases As String
        Dim strBUILDING_No_Of_Lifts As String
        Dim strBUILDING_Refuge_Area As String
        ' strBLDG_BUA, strBuaex and strBLDG_FAR feed the BLDG_BUA, BLDG_EXIST_BUA and BLDG_FAR
        ' columns, in that order. strBuaex is the variable behind BLDG_EXIST_BUA.
        Dim strBLDG_BUA As String
        Dim strBuaex As String
        Dim strBLDG_FAR As String
        ' NodeList holds a single node despite its name. It is the loop variable of both scans
        ' over the children of the first psNodeName element.
        Dim NodeList As MSXML2.IXMLDOMNode
        ' NodeD holds the PLOT_DETAILS element after the first scan and is overwritten by the
        ' BLDG_DETAILS element in the second. If no BLDG_DETAILS child exists, NodeD still points
        ' at PLOT_DETAILS when the building loop starts.
        Dim NodeD As MSXML2.IXMLDOMNode
        ' oNewRow is reused, first for the single plot row and then for each margin row. A margin
        ' row is fully written and added before the next NewRow replaces the reference.
        Dim oNewRow As DataRow
        ' objXML must already hold the document, and at least one element named psNodeName must
        ' exist. Otherwise lNodeList(0) gives no node to read.
        lNodeList = objXML.getElementsByTagName(psNodeName)

        ' Only the first element named psNodeName is read; later matches are ignored. If several
        ' PLOT_DETAILS children exist, the last one wins. If none exists, NodeD stays Nothing and
        ' reading its childNodes below throws NullReferenceException.
        For Each NodeList In lNodeList(0).childNodes
            ' This comparison is exact and case-sensitive, unlike the UCase matching used further
            ' down. A child named plot_details is therefore not found here.
            If NodeList.nodeName = "PLOT_DETAILS" Then
                NodeD = NodeList
            Else
            End If
        Next

        ' Runs before the first NewRow. From here on, rsPlotDetails and rsBuildingDetails are used
        ' and must have every column named below, or Item throws ArgumentException.
        CreateRecordSetForRevCaseAutoDCR()

        ''*** Plot Details Values
        With rsPlotDetails
            ' One row is always created, even when PLOT_DETAILS has no children. In the write
            ' step, a tag that never appeared leaves its variable Nothing. The column then gets
            ' "0" for figures, or "" for PLOT_USE, PLOT_SUBUSE, PLOT_STRUCTURE and ZONE. A tag
            ' that is present but empty writes its empty text instead of the default.
            oNewRow = .NewRow
            ' The row stays detached until Rows.Add below, so the table's row count does not
            ' change while the columns are being filled.
            oNewRow.BeginEdit()
            ' childNodes also returns text and comment nodes. Their names, #text and #comment,
            ' match no Case and are skipped, so only element children supply values.
            For Each oSubNode In NodeD.childNodes
                blnPLOT = False
                ' Top-level names are upper-cased before matching, so tag case does not matter at
                ' this level. A repeated tag overwrites the earlier value, and unknown tags are
                ' ignored.
                Select Case UCase(oSubNode.nodeName)
                    ' PLOT_USE, PLOT_SUBUSE, PLOT_STRUCTURE and ZONE are the only plot tags that
                    ' default to "" in the write step. Every other plot tag defaults to "0".
                    Case "PLOT_USE"
                        ' text returns the combined text of the element and all its descendants. A
                        ' tag that wraps further markup therefore yields all of its inner text
                        ' joined into one string.
                        strPLOT_USE = oSubNode.text
                    Case "PLOT_SUBUSE"
                        strPLOT_SUBUSE = oSubNode.text
                    Case "PLOT_STRUCTURE"
                        strPLOT_STRUCTURE = oSubNode.text
                    Case "GROSS_PLOT_AREA"
                        ' Values are kept as the text read from the XML, with no parsing or range
                        ' check here. Whether text such as "1250.5" or "1,250.50" is accepted
                        ' depends on the column types that CreateRecordSetForRevCaseAutoDCR sets
                        ' up.
                        strGROSS_PLOT_AREA = oSubNode.text
                    Case "NET_PLOT_AREA"
                        strNET_PLOT_AREA = oSubNode.text
                    Case "ZONE"
                        strZONE = oSubNode.text
                    ' DEDUCTION and ADDITION are the only plot children with nested values. Their
                    ' own text is never stored, only their children's.
                    Case "DEDUCTION"
                        ' Each DEDUCTION element is walked in turn. A child in a later DEDUCTION
                        ' overwrites the same-named child of an earlier one.
                        For Each oSubNode2 In oSubNode.childNodes
                            blnDEDUCTION = False
                            ' Names under DEDUCTION are compared exactly as written, so only
                            ' upper-case tags match here. Children of ADDITION below are
                            ' upper-cased first and match in any case.
                            Select Case oSubNode2.nodeName
                                ' The same child names under ADDITION go to separate ADDITION_
                                ' variables. DP_ROAD under each group therefore lands in
                                ' DEDUCTION_DP_ROAD and ADDITION_DP_ROAD respectively.
                                Case "ROAD_ACQUIR_AREA"
                                    strDEDUCTION_ROAD_ACQUIR_AREA = oSubNode2.text
                                Case "DP_ROAD"
                                    strDEDUCTION_DP_ROAD = oSubNode2.text
                                Case "EXISTS_ROAD"
                                    strDEDUCTION_EXISTS_ROAD = oSubNode2.text
                                Case "RESERV_AREA"
                                    strDEDUCTION_RESERV_AREA = oSubNode2.text
                                Case "AMENITY_AREA"
                                    strDEDUCTION_AMENITY_AREA = oSubNode2.text
                                Case "OPEN_SPACE_AREA"
                                    strDEDUCTION_OPEN_SPACE_AREA = oSubNode2.text
                                Case "INTERNAL_ROAD"
                                    strDEDUCTION_INTERNAL_ROAD = oSubNode2.text
                                Case "PROPACCESS_ROAD"
                                    strDEDUCTION_PROPACCESS_ROAD = oSubNode2.text
                                Case "TRANSFORMER_AREA"
                                    strDEDUCTION_TRANSFORMER_AREA = oSubNode2.text
                                Case "OTHER"
                                    strDEDUCTION_OTHER = oSubNode2.text
                            End Select
                        Next
                    Case "ADDITION"
                        ' Addition and deduction figures are stored side by side. No netting
                        ' against GROSS_PLOT_AREA or NET_PLOT_AREA happens in this method.
                        For Each oSubNode2 In oSubNode.childNodes
                            blnADDITION = False
                            Select Case UCase(oSubNode2.nodeName)
                                Case "ROAD_ACQUIR_AREA"
                                    ' As in the deduction loop, unknown children are ignored, and
                                    ' a repeated child keeps the last text read.
                                    strADDITION_ROAD_ACQUIR_AREA = oSubNode2.text
                                Case "DP_ROAD"
                                    strADDITION_DP_ROAD = oSubNode2.text
                                Case "EXISTS_ROAD"
                                    strADDITION_EXISTS_ROAD = oSubNode2.text
                                Case "RESERV_AREA"
                                    strADDITION_RESERV_AREA = oSubNode2.text
                                Case "AMENITY_AREA"
                                    strADDITION_AMENITY_AREA = oSubNode2.text
                                Case "OPEN_SPACE_AREA"
                                    strADDITION_OPEN_SPACE_AREA = oSubNode2.text
                                Case "INTERNAL_ROAD"
                                    strADDITION_INTERNAL_ROAD = oSubNode2.text
                                Case "PROPACCESS_ROAD"
                                    strADDITION_PROPACCESS_ROAD = oSubNode2.text
                                Case "TRANSFORMER_AREA"
                                    strADDITION_TRANSFORMER_AREA = oSubNode2.text
                                Case "OTHER"
                                    strADDITION_OTHER = oSubNode2.text
                            End Select
                        Next
                    Case "TDR_AREA"
                        strTDR_AREA = oSubNode.text
                    Case "EXCESS_BALCONY"
                        strEXCESS_BALCONY = oSubNode.text
                    ' TOT_PERM_BUP_AREA, PERM_BUP_AREA, PROP_BUP_AREA and TOTAL_BUP_AREA are four
                    ' separate tags with four columns. None of them is computed from the others
                    ' here.
                    Case "TOT_PERM_BUP_AREA"
                        strTOT_PERM_BUP_AREA = oSubNode.text
                    Case "PERM_BUP_AREA"
                        strPERM_BUP_AREA = oSubNode.text
                    Case "PROP_BUP_AREA"
                        strPROP_BUP_AREA = oSubNode.text
                    Case "EXISTING_BUA_AREA"
                        strEXISTING_BUA_AREA = oSubNode.text
                    Case "PERM_FSI"
                        strPERM_FSI = oSubNode.text
                    Case "CONSUME_FSI"
                        strconsume_FSI = oSubNode.text
                    ' Plot-level RESI_FSI must be a direct child of PLOT_DETAILS. A RESI_FSI
                    ' nested inside any other plot child, such as a PROP_FSI group, matches no
                    ' Case at this level and is not read.
                    Case "RESI_FSI"
                        str_Resi_Fsi = oSubNode.text
                    Case "COMM_FSI"
                        str_Comm_Fsi = oSubNode.text
                    Case "IND_FSI"
                        str_Ind_Fsi = oSubNode.text
                    Case "SPECIAL_FSI"
                        str_Special_Fsi = oSubNode.text
                    ' Plot COVERAGE and COVERAGE_PERCENTAGE are distinct tags, each with its own
                    ' column. A document giving only one of them leaves the other at "0".
                    Case "COVERAGE"
                        strcoverage = oSubNode.text
                    Case "TOTAL_BUA_AREA"
                        strTOTAL_BUA_AREA = oSubNode.text
                    Case "TOTAL_BUP_AREA"
                        strTOTAL_BUP_AREA = oSubNode.text
                    ' TOTAL_PARKING and RECHARGING_PIT default to "0" when missing, like the area
                    ' figures.
                    Case "TOTAL_PARKING"
                        strTOTAL_PARKING = oSubNode.text
                    Case "RECHARGING_PIT"
                        strRECHARGING_PIT = oSubNode.text
                    ' MEASURE_MAP is grouped with the figures in the write step, so it defaults to
                    ' "0", not "", when missing.
                    Case "MEASURE_MAP"
                        strMeasureMap = oSubNode.text
                    ' EXIST_BUA_AREA and EXISTING_BUA_AREA are two different tags stored in two
                    ' columns. Neither falls back to the other.
                    Case "EXIST_BUA_AREA"
                        strEXIST_BUA_AREA = oSubNode.text
                    Case "COVERAGE_PERCENTAGE"
                        strCOVERAGE_PERCENTAGE = oSubNode.text
                    Case "PLOT_WIDTH"
                        strPLOT_WIDTH = oSubNode.text
                    Case "PLOT_ABUTTINGROADWIDTH"
                        strPLOT_ABUTTINGROADWIDTH = oSubNode.text
                    Case "PLOT_FRONTAGE"
                        strPLOT_FRONTAGE = oSubNode.text
                    Case "PLOT_COMPOUNDWALLHT"
                        strPLOT_COMPOUNDWALLHT = oSubNode.text
                    ' SUB_STRUCTURE_AREA_ADDITION is a direct child of PLOT_DETAILS, separate from
                    ' the ADDITION group above. It goes only to its own column.
                    Case "SUB_STRUCTURE_AREA_ADDITION"
                        strSUB_STRUCTURE_AREA_ADDITION = oSubNode.text
                End Select
            Next

            ' *** Write
            If strPLOT_USE IsNot Nothing Then
                ' The write step runs only after every child has been read, so tag order inside
                ' PLOT_DETAILS has no effect on the plot row. The building section below behaves
                ' differently.
                oNewRow.Item("PLOT_USE") = strPLOT_USE
            Else
                ' Text fields default to an empty string rather than DBNull.
                oNewRow.Item("PLOT_USE") = ""
            End If
            If strPLOT_SUBUSE IsNot Nothing Then
                oNewRow.Item("PLOT_SUBUSE") = strPLOT_SUBUSE
            Else
                oNewRow.Item("PLOT_SUBUSE") = ""
            End If
            If strPLOT_STRUCTURE IsNot Nothing Then
                oNewRow.Item("PLOT_STRUCTURE") = strPLOT_STRUCTURE
            Else
                oNewRow.Item("PLOT_STRUCTURE") = ""
            End If
            If strGROSS_PLOT_AREA IsNot Nothing Then
                oNewRow.Item("GROSS_PLOT_AREA") = strGROSS_PLOT_AREA
            Else
                ' Figures default to the text "0", not DBNull, so a missing tag reads the same as
                ' an explicit zero.
                oNewRow.Item("GROSS_PLOT_AREA") = "0"
            End If
            If strNET_PLOT_AREA IsNot Nothing Then
                oNewRow.Item("NET_PLOT_AREA") = strNET_PLOT_AREA
            Else
                oNewRow.Item("NET_PLOT_AREA") = "0"
            End If
            If strZONE IsNot Nothing Then
                oNewRow.Item("ZONE") = strZONE
            Else
                oNewRow.Item("ZONE") = ""
            End If
            If strDEDUCTION_ROAD_ACQUIR_AREA IsNot Nothing Then
                ' Every plot column below follows the same pair of steps. A new plot column needs
                ' both a Case in the read loop and a write pair here; a Case alone reads the value
                ' but never stores it.
                oNewRow.Item("DEDUCTION_ROAD_ACQUIR_AREA") = strDEDUCTION_ROAD_ACQUIR_AREA
            Else
                oNewRow.Item("DEDUCTION_ROAD_ACQUIR_AREA") = "0"
            End If
            If strDEDUCTION_DP_ROAD IsNot Nothing Then
                oNewRow.Item("DEDUCTION_DP_ROAD") = strDEDUCTION_DP_ROAD
            Else
                oNewRow.Item("DEDUCTION_DP_ROAD") = "0"
            End If
            If strDEDUCTION_EXISTS_ROAD IsNot Nothing Then
                oNewRow.Item("DEDUCTION_EXISTS_ROAD") = strDEDUCTION_EXISTS_ROAD
            Else
                oNewRow.Item("DEDUCTION_EXISTS_ROAD") = "0"
            End If
            If strDEDUCTION_RESERV_AREA IsNot Nothing Then
                oNewRow.Item("DEDUCTION_RESERV_AREA") = strDEDUCTION_RESERV_AREA
            Else
                oNewRow.Item("DEDUCTION_RESERV_AREA") = "0"
            End If
            If strDEDUCTION_AMENITY_AREA IsNot Nothing Then
                oNewRow.Item("DEDUCTION_AMENITY_AREA") = strDEDUCTION_AMENITY_AREA
            Else
                oNewRow.Item("DEDUCTION_AMENITY_AREA") = "0"
            End If
            If strDEDUCTION_OPEN_SPACE_AREA IsNot Nothing Then
                oNewRow.Item("DEDUCTION_OPEN_SPACE_AREA") = strDEDUCTION_OPEN_SPACE_AREA
            Else
                oNewRow.Item("DEDUCTION_OPEN_SPACE_AREA") = "0"
            End If
            If strDEDUCTION_INTERNAL_ROAD IsNot Nothing Then
                oNewRow.Item("DEDUCTION_INTERNAL_ROAD") = strDEDUCTION_INTERNAL_ROAD
            Else
                oNewRow.Item("DEDUCTION_INTERNAL_ROAD") = "0"
            End If
            If strDEDUCTION_PROPACCESS_ROAD IsNot Nothing Then
                oNewRow.Item("DEDUCTION_PROPACCESS_ROAD") = strDEDUCTION_PROPACCESS_ROAD
            Else
                oNewRow.Item("DEDUCTION_PROPACCESS_ROAD") = "0"
            End If
            If strDEDUCTION_TRANSFORMER_AREA IsNot Nothing Then
                oNewRow.Item("DEDUCTION_TRANSFORMER_AREA") = strDEDUCTION_TRANSFORMER_AREA
            Else
                oNewRow.Item("DEDUCTION_TRANSFORMER_AREA") = "0"
            End If
            If strDEDUCTION_OTHER IsNot Nothing Then
                oNewRow.Item("DEDUCTION_OTHER") = strDEDUCTION_OTHER
            Else
                oNewRow.Item("DEDUCTION_OTHER") = "0"
            End If
            If strADDITION_ROAD_ACQUIR_AREA IsNot Nothing Then
                oNewRow.Item("ADDITION_ROAD_ACQUIR_AREA") = strADDITION_ROAD_ACQUIR_AREA
            Else
                oNewRow.Item("ADDITION_ROAD_ACQUIR_AREA") = "0"
            End If
            If strADDITION_DP_ROAD IsNot Nothing Then
                oNewRow.Item("ADDITION_DP_ROAD") = strADDITION_DP_ROAD
            Else
                oNewRow.Item("ADDITION_DP_ROAD") = "0"
            End If
            If strADDITION_EXISTS_ROAD IsNot Nothing Then
                oNewRow.Item("ADDITION_EXISTS_ROAD") = strADDITION_EXISTS_ROAD
            Else
                oNewRow.Item("ADDITION_EXISTS_ROAD") = "0"
            End If
            If strADDITION_RESERV_AREA IsNot Nothing Then
                oNewRow.Item("ADDITION_RESERV_AREA") = strADDITION_RESERV_AREA
            Else
                oNewRow.Item("ADDITION_RESERV_AREA") = "0"
            End If
            If strADDITION_AMENITY_AREA IsNot Nothing Then
                oNewRow.Item("ADDITION_AMENITY_AREA") = strADDITION_AMENITY_AREA
            Else
                oNewRow.Item("ADDITION_AMENITY_AREA") = "0"
            End If
            If strADDITION_OPEN_SPACE_AREA IsNot Nothing Then
                oNewRow.Item("ADDITION_OPEN_SPACE_AREA") = strADDITION_OPEN_SPACE_AREA
            Else
                oNewRow.Item("ADDITION_OPEN_SPACE_AREA") = "0"
            End If
            If strADDITION_INTERNAL_ROAD IsNot Nothing Then
                oNewRow.Item("ADDITION_INTERNAL_ROAD") = strADDITION_INTERNAL_ROAD
            Else
                oNewRow.Item("ADDITION_INTERNAL_ROAD") = "0"
            End If
            If strADDITION_PROPACCESS_ROAD IsNot Nothing Then
                oNewRow.Item("ADDITION_PROPACCESS_ROAD") = strADDITION_PROPACCESS_ROAD
            Else
                oNewRow.Item("ADDITION_PROPACCESS_ROAD") = "0"
            End If
            If strADDITION_TRANSFORMER_AREA IsNot Nothing Then
                oNewRow.Item("ADDITION_TRANSFORMER_AREA") = strADDITION_TRANSFORMER_AREA
            Else
                oNewRow.Item("ADDITION_TRANSFORMER_AREA") = "0"
            End If
            If strADDITION_OTHER IsNot Nothing Then
                oNewRow.Item("ADDITION_OTHER") = strADDITION_OTHER
            Else
                oNewRow.Item("ADDITION_OTHER") = "0"
            End If
            If strTDR_AREA IsNot Nothing Then
                oNewRow.Item("TDR_AREA") = strTDR_AREA
            Else
                oNewRow.Item("TDR_AREA") = "0"
            End If
            If strEXCESS_BALCONY IsNot Nothing Then
                oNewRow.Item("EXCESS_BALCONY") = strEXCESS_BALCONY
            Else
                oNewRow.Item("EXCESS_BALCONY") = "0"
            End If
            If strTOT_PERM_BUP_AREA IsNot Nothing Then
                oNewRow.Item("TOT_PERM_BUP_AREA") = strTOT_PERM_BUP_AREA
            Else
                oNewRow.Item("TOT_PERM_BUP_AREA") = "0"
            End If
            If strPERM_BUP_AREA IsNot Nothing Then
                oNewRow.Item("PERM_BUP_AREA") = strPERM_BUP_AREA
            Else
                oNewRow.Item("PERM_BUP_AREA") = "0"
            End If
            If strPROP_BUP_AREA IsNot Nothing Then
                oNewRow.Item("PROP_BUP_AREA") = strPROP_BUP_AREA
            Else
                oNewRow.Item("PROP_BUP_AREA") = "0"
            End If
            If strEXISTING_BUA_AREA IsNot Nothing Then
                oNewRow.Item("EXISTING_BUA_AREA") = strEXISTING_BUA_AREA
            Else
                oNewRow.Item("EXISTING_BUA_AREA") = "0"
            End If
            If strPERM_FSI IsNot Nothing Then
                oNewRow.Item("PERM_FSI") = strPERM_FSI
            Else
                oNewRow.Item("PERM_FSI") = "0"
            End If
            If strTOTAL_BUP_AREA IsNot Nothing Then
                oNewRow.Item("TOTAL_BUP_AREA") = strTOTAL_BUP_AREA
            Else
                oNewRow.Item("TOTAL_BUP_AREA") = "0"
            End If
            If strTOTAL_BUA_AREA IsNot Nothing Then
                oNewRow.Item("TOTAL_BUA_AREA") = strTOTAL_BUA_AREA
            Else
                oNewRow.Item("TOTAL_BUA_AREA") = "0"
            End If
            If strconsume_FSI IsNot Nothing Then
                oNewRow.Item("CONSUME_FSI") = strconsume_FSI
            Else
                oNewRow.Item("CONSUME_FSI") = "0"
            End If
            If str_Comm_Fsi IsNot Nothing Then
                oNewRow.Item("COMM_FSI") = str_Comm_Fsi
            Else
                oNewRow.Item("COMM_FSI") = "0"
            End If
            If str_Resi_Fsi IsNot Nothing Then
                oNewRow.Item("RESI_FSI") = str_Resi_Fsi
            Else
                oNewRow.Item("RESI_FSI") = "0"
            End If
            If str_Ind_Fsi IsNot Nothing Then
                oNewRow.Item("IND_FSI") = str_Ind_Fsi
            Else
                oNewRow.Item("IND_FSI") = "0"
            End If
            If str_Special_Fsi IsNot Nothing Then
                oNewRow.Item("SPECIAL_FSI") = str_Special_Fsi
            Else
                oNewRow.Item("SPECIAL_FSI") = "0"
            End If
            If strcoverage IsNot Nothing Then
                ' Plot COVERAGE comes from strcoverage, read at PLOT_DETAILS level only. A
                ' building's COVERAGE tag never reaches this row.
                oNewRow.Item("COVERAGE") = strcoverage
            Else
                oNewRow.Item("COVERAGE") = "0"
            End If
            If strTOTAL_PARKING IsNot Nothing Then
                oNewRow.Item("TOTAL_PARKING") = strTOTAL_PARKING
            Else
                oNewRow.Item("TOTAL_PARKING") = "0"
            End If
            If strRECHARGING_PIT IsNot Nothing Then
                oNewRow.Item("RECHARGING_PIT") = strRECHARGING_PIT
            Else
                oNewRow.Item("RECHARGING_PIT") = "0"
            End If
            If strMeasureMap IsNot Nothing Then
                oNewRow.Item("MEASURE_MAP") = strMeasureMap
            Else
                oNewRow.Item("MEASURE_MAP") = "0"
            End If
            If strEXIST_BUA_AREA IsNot Nothing Then
                oNewRow.Item("EXIST_BUA_AREA") = strEXIST_BUA_AREA
            Else
                oNewRow.Item("EXIST_BUA_AREA") = "0"
            End If
            If strCOVERAGE_PERCENTAGE IsNot Nothing Then
                oNewRow.Item("COVERAGE_PERCENTAGE") = strCOVERAGE_PERCENTAGE
            Else
                oNewRow.Item("COVERAGE_PERCENTAGE") = "0"
            End If
            If strPLOT_WIDTH IsNot Nothing Then
                oNewRow.Item("PLOT_WIDTH") = strPLOT_WIDTH
            Else
                oNewRow.Item("PLOT_WIDTH") = "0"
            End If
            If strPLOT_ABUTTINGROADWIDTH IsNot Nothing Then
                oNewRow.Item("PLOT_ABUTTINGROADWIDTH") = strPLOT_ABUTTINGROADWIDTH
            Else
                oNewRow.Item("PLOT_ABUTTINGROADWIDTH") = "0"
            End If
            If strPLOT_FRONTAGE IsNot Nothing Then
                oNewRow.Item("PLOT_FRONTAGE") = strPLOT_FRONTAGE
            Else
                oNewRow.Item("PLOT_FRONTAGE") = "0"
            End If
            If strPLOT_COMPOUNDWALLHT IsNot Nothing Then
                oNewRow.Item("PLOT_COMPOUNDWALLHT") = strPLOT_COMPOUNDWALLHT
            Else
                oNewRow.Item("PLOT_COMPOUNDWALLHT") = "0"
            End If
            If strSUB_STRUCTURE_AREA_ADDITION IsNot Nothing Then
                oNewRow.Item("SUB_STRUCTURE_AREA_ADDITION") = strSUB_STRUCTURE_AREA_ADDITION
            Else
                oNewRow.Item("SUB_STRUCTURE_AREA_ADDITION") = "0"
            End If

            ' AcceptChanges leaves the row in the Unchanged state, so a DataAdapter.Update on this
            ' table would not insert it.
            .Rows.Add(oNewRow)
            oNewRow.AcceptChanges()
        End With

        '*** Buildings Details Values
        For Each NodeList In lNodeList(0).childNodes
            ' As in the first scan, the match is exact and the last BLDG_DETAILS child wins. If
            ' there is none, the loop below walks the PLOT_DETAILS children and adds rows only for
            ' any child named BLDG_DETAIL there. Otherwise pvBldgCount becomes 0 without an
            ' exception.
            If NodeList.nodeName = "BLDG_DETAILS" Then
                NodeD = NodeList
            Else
            End If
        Next
        ' Clearing the reference separates the plot row from the building rows. The plot row stays
        ' in rsPlotDetails after the reference is dropped.
        oNewRow = Nothing
        With rsBuildingDetails
            ' Rows come only from entries under MARGIN or MARGINS, one row per child entry. A
            ' BLDG_DETAIL without either element adds nothing, and so does one whose NO_OF_PWORK
            ' is missing, zero or negative. All building-level values are copied into every margin
            ' row of that building.
            For Each oNode In NodeD.childNodes
                ' Children of BLDG_DETAILS are upper-cased before matching, so bldg_detail also
                ' counts. Any other child, including text nodes, is skipped.
                Select Case UCase(oNode.nodeName)
                    Case "BLDG_DETAIL"
                        oNewRow = .NewRow
                        oNewRow.BeginEdit()
                        vBuildingId = Nothing : shtNO_OF_PWORK = 0 : strPWORKNAME_10 = Nothing : strFLOOR_NO = Nothing
                        strBUILDING_USE = Nothing : strBUILDING_SUBUSE = Nothing : strBUILDING_Coverage = Nothing : strBUILDING_HEIGHT = Nothing
                        strBUILDING_TERRACE = Nothing : strBUILDING_STAIRCASE = Nothing : strBUILDING_LIFT = Nothing : strBUILDING_PASSAGE = Nothing
                        strBUILDING_No_Of_Tenemnets = Nothing : strBUILDING_No_Of_Staircases = Nothing : strBUILDING_No_Of_Lifts = Nothing : strBUILDING_Refuge_Area = Nothing
                        strBLDG_BUA = Nothing : strBuaex = Nothing : strBLDG_FAR = Nothing
                        strCOMM_FSI = Nothing : strRESIFSI = Nothing : strIND_FSI = Nothing : strSPECIAL_FSI = Nothing
                        strRESI_BAL = Nothing : strCOMM_BAL = Nothing : strIND_BAL = Nothing : strSPECIAL_BAL = Nothing
                        strRESI_SLAB = Nothing : strCOMM_SLAB = Nothing : strIND_SLAB = Nothing : strSPECIAL_SLAB = Nothing
                        ' The per-building variables are reset at the start of each BLDG_DETAIL
                        ' element, so a tag missing from a building writes the default.
                        ' Order inside a BLDG_DETAIL also
                        ' matters. Margin rows are filled at the moment MARGIN or MARGINS is
                        ' reached, so only values that appear earlier in the element reach those
                        ' rows. For example, if the first building places NO_OF_PWORK after
                        ' MARGIN, shtNO_OF_PWORK is still 0 at MARGIN and that building adds no rows.
                        For Each oSubNode In oNode.childNodes
                            blnMARGINS = False
                            ' Matching uses the upper-cased tag. A repeated tag keeps its last
                            ' value, but only margins handled after it see the new value. For
                            ' example, NAME A, then MARGIN, then NAME B, then MARGINS gives the
                            ' MARGIN rows NAME A and the MARGINS rows NAME B.
                            Select Case UCase(oSubNode.nodeName)
                                Case "NAME"
                                    ' An empty NAME tag writes "" just like a missing one, so the
                                    ' two cases cannot be told apart in the row.
                                    vBuildingId = oSubNode.text
                                Case "NO_OF_PWORK"
                                    ' Val reads the leading number and ignores the rest, so "3
                                    ' works" gives 3 and empty text gives 0. The Double result is
                                    ' converted to Short on assignment. Fractions round to the
                                    ' nearest even integer, so 2.5 gives 2 and 3.5 gives 4. Values
                                    ' above 32767 raise OverflowException.
                                    shtNO_OF_PWORK = Val(oSubNode.text)
                                Case "NAME_OF_PWORK"
                                    ' The NAME_OF_PWORK column of each margin row is filled from
                                    ' that entry's PWORKNAME child further down, not from this
                                    ' value.
                                    strPWORKNAME_10 = oSubNode.text
                                ' FLOOR_NO is read once per building, so every margin row of that
                                ' building carries the same FLOOR_NO.
                                Case "FLOOR_NO"
                                    strFLOOR_NO = oSubNode.text
                                Case "BLDG_USE"
                                    ' BLDG_USE and BLDG_SUBUSE are written as text and default to
                                    ' "", like the plot's use fields.
                                    strBUILDING_USE = oSubNode.text
                                Case "BLDG_SUBUSE"
                                    strBUILDING_SUBUSE = oSubNode.text
                                Case "COVERAGE"
                                    ' Building COVERAGE has its own variable, so the plot-level
                                    ' COVERAGE never reaches building rows.
                                    strBUILDING_Coverage = oSubNode.text
                                Case "HEIGHT"
                                    ' HEIGHT, TERRACE, STAIRCASE, LIFT and PASSAGE are read as
                                    ' text and default to "0" in the row. They are separate from
                                    ' the NO_OF_ counts that follow.
                                    strBUILDING_HEIGHT = oSubNode.text
                                Case "TERRACE"
                                    strBUILDING_TERRACE = oSubNode.text
                                Case "STAIRCASE"
                                    strBUILDING_STAIRCASE = oSubNode.text
                                Case "LIFT"
                                    strBUILDING_LIFT = oSubNode.text
                                Case "PASSAGE"
                                    strBUILDING_PASSAGE = oSubNode.text
                                ' The tag must be spelled NO_OF_TENEMNETS, in any case, to be
                                ' read. The column uses the same spelling.
                                Case "NO_OF_TENEMNETS"
                                    strBUILDING_No_Of_Tenemnets = oSubNode.text
                                Case "NO_OF_STAIRCASES"
                                    strBUILDING_No_Of_Staircases = oSubNode.text
                                Case "NO_OF_LIFTS"
                                    strBUILDING_No_Of_Lifts = oSubNode.text
                                Case "REFUGE_AREA"
                                    strBUILDING_Refuge_Area = oSubNode.text
                                ' BLDG_BUA, BLDG_EXIST_BUA and BLDG_FAR are per-building figures
                                ' copied unchanged into every margin row of the building. For
                                ' example, a BLDG_BUA of 500 with three margin entries shows 500
                                ' in three rows, so summing the column counts the building three
                                ' times.
                                Case "BLDG_BUA"
                                    strBLDG_BUA = oSubNode.text
                                Case "BLDG_EXIST_BUA"
                                    strBuaex = oSubNode.text
                                Case "BLDG_FAR"
                                    strBLDG_FAR = oSubNode.text
                                Case "PROP_FSI"
                                    ' Only these four upper-cased names are read; other children
                                    ' are ignored and a repeated name keeps its last value. The
                                    ' building's RESI_FSI goes to strRESIFSI, while the plot-level
                                    ' RESI_FSI was read into str_Resi_Fsi, so the two levels never
                                    ' mix.
                                    For Each oSubNode2 In oSubNode.childNodes
                                        blnPROP_FSI = False
                                        Select Case UCase(oSubNode2.nodeName)
                                            Case "COMM_FSI"
                                                strCOMM_FSI = oSubNode2.text
                                            Case "RESI_FSI"
                                                strRESIFSI = oSubNode2.text
                                            Case "IND_FSI"
                                                strIND_FSI = oSubNode2.text
                                            Case "SPECIAL_FSI"
                                                strSPECIAL_FSI = oSubNode2.text
                                        End Select
                                    Next
                                Case "BALCONY"
                                    ' Same rules as PROP_FSI: four names matched in any case and
                                    ' last value wins.
                                    For Each oSubNode2 In oSubNode.childNodes
                                        blnBALCONY = False
                                        Select Case UCase(oSubNode2.nodeName)
                                            Case "RESI_BAL"
                                                strRESI_BAL = oSubNode2.text
                                            Case "COMM_BAL"
                                                strCOMM_BAL = oSubNode2.text
                                            Case "IND_BAL"
                                                strIND_BAL = oSubNode2.text
                                            Case "SPECIAL_BAL"
                                                strSPECIAL_BAL = oSubNode2.text
                                        End Select
                                    Next
                                Case "SLAB_AREA"
                                    ' Same rules as PROP_FSI.
                                    For Each oSubNode2 In oSubNode.childNodes
                                        Select Case UCase(oSubNode2.nodeName)
                                            Case "RESI_SLAB"
                                                strRESI_SLAB = oSubNode2.text
                                            Case "COMM_SLAB"
                                                strCOMM_SLAB = oSubNode2.text
                                            Case "IND_SLAB"
                                                strIND_SLAB = oSubNode2.text
                                            Case "SPECIAL_SLAB"
                                                strSPECIAL_SLAB = oSubNode2.text
                                        End Select
                                    Next
                                Case "MARGIN"
                                    ' Margin rows need a positive NO_OF_PWORK read earlier in this
                                    ' BLDG_DETAIL. Otherwise
                                    ' the whole MARGIN element is skipped and its entries are
                                    ' lost.
                                    If shtNO_OF_PWORK > 0 Then
                                        strCurNode = UCase(oSubNode.nodeName)
                                        If strCurNode = "MARGIN" Then
                                            ' A full row is written for each entry, so the row
                                            ' count follows the entries and not NO_OF_PWORK. For
                                            ' example, a MARGIN with two entries and NO_OF_PWORK 1
                                            ' still yields two rows. An empty MARGIN yields none.
                                            For Each oSubNode2 In oSubNode.childNodes
                                                ' Each child of MARGIN becomes its own row, whatever
                                                ' the child's name.
                                                oNewRow = .NewRow
                                                oNewRow.BeginEdit()
                                                ' Every child of MARGIN or MARGINS must carry at
                                                ' least one attribute. The first attribute, whatever
                                                ' its name, becomes ID. A blank or whitespace-only
                                                ' value leaves strMargins_ID unchanged, so the entry
                                                ' reuses the ID of the previous margin entry, even
                                                ' one from an earlier building.
                                                If Trim(oSubNode2.attributes(0).text) <> "" Then
                                                    ' The attribute's name is never checked, so id="M1"
                                                    ' and ref="M1" both give M1. The test uses Trim, but
                                                    ' the untrimmed text is stored, so " M1 " keeps its
                                                    ' spaces.
                                                    strMargins_ID = oSubNode2.attributes(0).text
                                                End If
                                                oNewRow.Item("ID") = strMargins_ID

                                                ' Missing text fields (NAME, FLOOR_NO, BLDG_USE,
                                                ' BLDG_SUBUSE) get "", and missing figures get "0".
                                                ' Missing here means this building has not supplied
                                                ' the tag.
                                                If vBuildingId IsNot Nothing Then
                                                    ' Every margin row of a building repeats the same
                                                    ' vBuildingId.
                                                    oNewRow.Item("NAME") = vBuildingId
                                                Else
                                                    oNewRow.Item("NAME") = ""
                                                End If

                                                ' The parsed Short is stored, not the original text,
                                                ' so "3 works" is stored as 3.
                                                oNewRow.Item("NO_OF_PWORK") = shtNO_OF_PWORK

                                                If strFLOOR_NO IsNot Nothing Then
                                                    oNewRow.Item("FLOOR_NO") = strFLOOR_NO
                                                Else
                                                    oNewRow.Item("FLOOR_NO") = ""
                                                End If
                                                If strBUILDING_USE IsNot Nothing Then
                                                    oNewRow.Item("BLDG_USE") = strBUILDING_USE
                                                Else
                                                    oNewRow.Item("BLDG_USE") = ""
                                                End If
                                                If strBUILDING_SUBUSE IsNot Nothing Then
                                                    oNewRow.Item("BLDG_SUBUSE") = strBUILDING_SUBUSE
                                                Else
                                                    oNewRow.Item("BLDG_SUBUSE") = ""
                                                End If
                                                ' Building COVERAGE defaults to "0" like the other
                                                ' figures, while FLOOR_NO, BLDG_USE and BLDG_SUBUSE
                                                ' above default to "".
                                                If strBUILDING_Coverage IsNot Nothing Then
                                                    oNewRow.Item("COVERAGE") = strBUILDING_Coverage
                                                Else
                                                    oNewRow.Item("COVERAGE") = "0"
                                                End If
                                                If strBUILDING_HEIGHT IsNot Nothing Then
                                                    oNewRow.Item("HEIGHT") = strBUILDING_HEIGHT
                                                Else
                                                    oNewRow.Item("HEIGHT") = "0"
                                                End If
                                                If strBUILDING_TERRACE IsNot Nothing Then
                                                    oNewRow.Item("TERRACE") = strBUILDING_TERRACE
                                                Else
                                                    oNewRow.Item("TERRACE") = "0"
                                                End If
                                                If strBUILDING_STAIRCASE IsNot Nothing Then
                                                    oNewRow.Item("STAIRCASE") = strBUILDING_STAIRCASE
                                                Else
                                                    oNewRow.Item("STAIRCASE") = "0"
                                                End If
                                                If strBUILDING_LIFT IsNot Nothing Then
                                                    oNewRow.Item("LIFT") = strBUILDING_LIFT
                                                Else
                                                    oNewRow.Item("LIFT") = "0"
                                                End If
                                                If strBUILDING_PASSAGE IsNot Nothing Then
                                                    oNewRow.Item("PASSAGE") = strBUILDING_PASSAGE
                                                Else
                                                    oNewRow.Item("PASSAGE") = "0"
                                                End If
                                                If strBUILDING_No_Of_Tenemnets IsNot Nothing Then
                                                    oNewRow.Item("NO_OF_TENEMNETS") = strBUILDING_No_Of_Tenemnets
                                                Else
                                                    oNewRow.Item("NO_OF_TENEMNETS") = "0"
                                                End If
                                                If strBUILDING_No_Of_Staircases IsNot Nothing Then
                                                    ' The code writes NO_OF_Staircases and NO_OF_Lifts
                                                    ' in mixed case. A DataTable looks up a column name
                                                    ' case-insensitively when there is no exact match,
                                                    ' so a column of either casing resolves.
                                                    oNewRow.Item("NO_OF_Staircases") = strBUILDING_No_Of_Staircases
                                                Else
                                                    oNewRow.Item("NO_OF_Staircases") = "0"
                                                End If
                                                If strBUILDING_No_Of_Lifts IsNot Nothing Then
                                                    oNewRow.Item("NO_OF_Lifts") = strBUILDING_No_Of_Lifts
                                                Else
                                                    oNewRow.Item("NO_OF_Lifts") = "0"
                                                End If
                                                If strBUILDING_Refuge_Area IsNot Nothing Then
                                                    oNewRow.Item("REFUGE_AREA") = strBUILDING_Refuge_Area
                                                Else
                                                    oNewRow.Item("REFUGE_AREA") = "0"
                                                End If
                                                ' COMM_FSI, RESI_FSI, IND_FSI and SPECIAL_FSI share
                                                ' their names with plot-table columns, but the
                                                ' values here come only from the building's own
                                                ' PROP_FSI group.
                                                If strCOMM_FSI IsNot Nothing Then
                                                    oNewRow.Item("COMM_FSI") = strCOMM_FSI
                                                Else
                                                    oNewRow.Item("COMM_FSI") = "0"
                                                End If
                                                If strRESIFSI IsNot Nothing Then
                                                    oNewRow.Item("RESI_FSI") = strRESIFSI
                                                Else
                                                    oNewRow.Item("RESI_FSI") = "0"
                                                End If
                                                If strIND_FSI IsNot Nothing Then
                                                    oNewRow.Item("IND_FSI") = strIND_FSI
                                                Else
                                                    oNewRow.Item("IND_FSI") = "0"
                                                End If
                                                If strSPECIAL_FSI IsNot Nothing Then
                                                    oNewRow.Item("SPECIAL_FSI") = strSPECIAL_FSI
                                                Else
                                                    oNewRow.Item("SPECIAL_FSI") = "0"
                                                End If
                                                ' A building without a BALCONY element gets "0" in
                                                ' all four balcony columns.
                                                If strRESI_BAL IsNot Nothing Then
                                                    oNewRow.Item("RESI_BAL") = strRESI_BAL
                                                Else
                                                    oNewRow.Item("RESI_BAL") = "0"
                                                End If
                                                If strCOMM_BAL IsNot Nothing Then
                                                    oNewRow.Item("COMM_BAL") = strCOMM_BAL
                                                Else
                                                    oNewRow.Item("COMM_BAL") = "0"
                                                End If
                                                If strIND_BAL IsNot Nothing Then
                                                    oNewRow.Item("IND_BAL") = strIND_BAL
                                                Else
                                                    oNewRow.Item("IND_BAL") = "0"
                                                End If
                                                If strSPECIAL_BAL IsNot Nothing Then
                                                    oNewRow.Item("SPECIAL_BAL") = strSPECIAL_BAL
                                                Else
                                                    oNewRow.Item("SPECIAL_BAL") = "0"
                                                End If
                                                ' The slab columns are written in a different order
                                                ' than they are read. This has no effect, since each
                                                ' value goes to its own column.
                                                If strCOMM_SLAB IsNot Nothing Then
                                                    oNewRow.Item("COMM_SLAB") = strCOMM_SLAB
                                                Else
                                                    oNewRow.Item("COMM_SLAB") = "0"
                                                End If
                                                If strRESI_SLAB IsNot Nothing Then
                                                    oNewRow.Item("RESI_SLAB") = strRESI_SLAB
                                                Else
                                                    oNewRow.Item("RESI_SLAB") = "0"
                                                End If
                                                If strIND_SLAB IsNot Nothing Then
                                                    oNewRow.Item("IND_SLAB") = strIND_SLAB
                                                Else
                                                    oNewRow.Item("IND_SLAB") = "0"
                                                End If
                                                If strSPECIAL_SLAB IsNot Nothing Then
                                                    oNewRow.Item("SPECIAL_SLAB") = strSPECIAL_SLAB
                                                Else
                                                    oNewRow.Item("SPECIAL_SLAB") = "0"
                                                End If
                                                If strBLDG_BUA IsNot Nothing Then
                                                    oNewRow.Item("BLDG_BUA") = strBLDG_BUA
                                                Else
                                                    oNewRow.Item("BLDG_BUA") = "0"
                                                End If
                                                If strBuaex IsNot Nothing Then
                                                    oNewRow.Item("BLDG_EXIST_BUA") = strBuaex
                                                Else
                                                    oNewRow.Item("BLDG_EXIST_BUA") = "0"
                                                End If
                                                If strBLDG_FAR IsNot Nothing Then
                                                    oNewRow.Item("BLDG_FAR") = strBLDG_FAR
                                                Else
                                                    oNewRow.Item("BLDG_FAR") = "0"
                                                End If
                                                ''3rd Level
                                                For Each oSubNode3 In oSubNode2.childNodes
                                                    bln_Has_Attr_Value = False
                                                    ' Names are upper-cased before the check, so Front
                                                    ' or front also pass. Anything else inside the
                                                    ' entry, including text nodes, is ignored.
                                                    Select Case UCase(oSubNode3.nodeName)
                                                        Case "PWORKNAME"
                                                            bln_Has_Attr_Value = True
                                                        Case "FRONT"
                                                            bln_Has_Attr_Value = True
                                                        Case "SIDE1"
                                                            bln_Has_Attr_Value = True
                                                        Case "SIDE2"
                                                            bln_Has_Attr_Value = True
                                                        Case "REAR"
                                                            bln_Has_Attr_Value = True
                                                    End Select
                                                    ' A column that an entry does not supply keeps the
                                                    ' table's DefaultValue for it (DBNull unless one is
                                                    ' set), not "0". For example, an entry holding only
                                                    ' a FRONT child leaves SIDE1, SIDE2, REAR and
                                                    ' NAME_OF_PWORK at that default.
                                                    If bln_Has_Attr_Value = True Then
                                                        If UCase(oSubNode3.nodeName) = "PWORKNAME" Then
                                                            ' PWORKNAME is the one accepted field whose column
                                                            ' name differs from its tag.
                                                            oNewRow.Item("NAME_OF_PWORK") = oSubNode3.text
                                                        Else
                                                            ' For FRONT, SIDE1, SIDE2 and REAR, the upper-cased
                                                            ' tag is used as the column name, so those four
                                                            ' columns must exist. A repeated tag overwrites the
                                                            ' earlier one in the same row.
                                                            oNewRow.Item(UCase(oSubNode3.nodeName)) = oSubNode3.text
                                                        End If
                                                    End If
                                                Next
                                                ' The margin row is added and then marked Unchanged,
                                                ' like the plot row.
                                                .Rows.Add(oNewRow)
                                                oNewRow.AcceptChanges()
                                            Next
                                        End If
                                    End If
                                ' MARGINS is handled exactly like MARGIN. A BLDG_DETAIL holding
                                ' both adds rows for each, in document order, and both feed the
                                ' same count.
                                Case "MARGINS"
                                    ' The gate is the same as for MARGIN: a positive NO_OF_PWORK
                                    ' read earlier in this BLDG_DETAIL.
                                    If shtNO_OF_PWORK > 0 Then
                                        strCurNode = UCase(oSubNode.nodeName)
                                        If strCurNode = "MARGINS" Then
                                            ' The row building below mirrors the MARGIN block
                                            ' field for field. A column added or renamed there
                                            ' must be changed here too, or rows from MARGINS will
                                            ' differ from rows from MARGIN.
                                            For Each oSubNode2 In oSubNode.childNodes
                                                oNewRow = .NewRow
                                                oNewRow.BeginEdit()
                                                ' The ID rule matches MARGIN, and strMargins_ID is
                                                ' shared by both blocks. A blank ID in a MARGINS
                                                ' entry can therefore take its value from a
                                                ' preceding MARGIN entry.
                                                If Trim(oSubNode2.attributes(0).text) <> "" Then
                                                    strMargins_ID = oSubNode2.attributes(0).text
                                                End If
                                                oNewRow.Item("ID") = strMargins_ID
                                                If vBuildingId IsNot Nothing Then
                                                    oNewRow.Item("NAME") = vBuildingId
                                                Else
                                                    oNewRow.Item("NAME") = ""
                                                End If
                                                ' MARGINS rows get the same parsed Short as MARGIN
                                                ' rows.
                                                oNewRow.Item("NO_OF_PWORK") = shtNO_OF_PWORK

                                                If strFLOOR_NO IsNot Nothing Then
                                                    oNewRow.Item("FLOOR_NO") = strFLOOR_NO
                                                Else
                                                    oNewRow.Item("FLOOR_NO") = ""
                                                End If
                                                If strBUILDING_USE IsNot Nothing Then
                                                    oNewRow.Item("BLDG_USE") = strBUILDING_USE
                                                Else
                                                    oNewRow.Item("BLDG_USE") = ""
                                                End If
                                                If strBUILDING_SUBUSE IsNot Nothing Then
                                                    oNewRow.Item("BLDG_SUBUSE") = strBUILDING_SUBUSE
                                                Else
                                                    oNewRow.Item("BLDG_SUBUSE") = ""
                                                End If
                                                ' As in the MARGIN block, only the building's own
                                                ' COVERAGE tag is used here, with "0" as the
                                                ' default.
                                                If strBUILDING_Coverage IsNot Nothing Then
                                                    oNewRow.Item("COVERAGE") = strBUILDING_Coverage
                                                Else
                                                    oNewRow.Item("COVERAGE") = "0"
                                                End If
                                                If strBUILDING_HEIGHT IsNot Nothing Then
                                                    oNewRow.Item("HEIGHT") = strBUILDING_HEIGHT
                                                Else
                                                    oNewRow.Item("HEIGHT") = "0"
                                                End If
                                                If strBUILDING_TERRACE IsNot Nothing Then
                                                    oNewRow.Item("TERRACE") = strBUILDING_TERRACE
                                                Else
                                                    oNewRow.Item("TERRACE") = "0"
                                                End If
                                                If strBUILDING_STAIRCASE IsNot Nothing Then
                                                    oNewRow.Item("STAIRCASE") = strBUILDING_STAIRCASE
                                                Else
                                                    oNewRow.Item("STAIRCASE") = "0"
                                                End If
                                                If strBUILDING_LIFT IsNot Nothing Then
                                                    oNewRow.Item("LIFT") = strBUILDING_LIFT
                                                Else
                                                    oNewRow.Item("LIFT") = "0"
                                                End If
                                                If strBUILDING_PASSAGE IsNot Nothing Then
                                                    oNewRow.Item("PASSAGE") = strBUILDING_PASSAGE
                                                Else
                                                    oNewRow.Item("PASSAGE") = "0"
                                                End If
                                                If strBUILDING_No_Of_Tenemnets IsNot Nothing Then
                                                    oNewRow.Item("NO_OF_TENEMNETS") = strBUILDING_No_Of_Tenemnets
                                                Else
                                                    oNewRow.Item("NO_OF_TENEMNETS") = "0"
                                                End If
                                                If strBUILDING_No_Of_Staircases IsNot Nothing Then
                                                    oNewRow.Item("NO_OF_Staircases") = strBUILDING_No_Of_Staircases
                                                Else
                                                    oNewRow.Item("NO_OF_Staircases") = "0"
                                                End If
                                                If strBUILDING_No_Of_Lifts IsNot Nothing Then
                                                    oNewRow.Item("NO_OF_Lifts") = strBUILDING_No_Of_Lifts
                                                Else
                                                    oNewRow.Item("NO_OF_Lifts") = "0"
                                                End If
                                                If strBUILDING_Refuge_Area IsNot Nothing Then
                                                    oNewRow.Item("REFUGE_AREA") = strBUILDING_Refuge_Area
                                                Else
                                                    oNewRow.Item("REFUGE_AREA") = "0"
                                                End If
                                                If strCOMM_FSI IsNot Nothing Then
                                                    oNewRow.Item("COMM_FSI") = strCOMM_FSI
                                                Else
                                                    oNewRow.Item("COMM_FSI") = "0"
                                                End If
                                                If strRESIFSI IsNot Nothing Then
                                                    oNewRow.Item("RESI_FSI") = strRESIFSI
                                                Else
                                                    oNewRow.Item("RESI_FSI") = "0"
                                                End If
                                                If strIND_FSI IsNot Nothing Then
                                                    oNewRow.Item("IND_FSI") = strIND_FSI
                                                Else
                                                    oNewRow.Item("IND_FSI") = "0"
                                                End If
                                                If strSPECIAL_FSI IsNot Nothing Then
                                                    oNewRow.Item("SPECIAL_FSI") = strSPECIAL_FSI
                                                Else
                                                    oNewRow.Item("SPECIAL_FSI") = "0"
                                                End If
                                                If strRESI_BAL IsNot Nothing Then
                                                    oNewRow.Item("RESI_BAL") = strRESI_BAL
                                                Else
                                                    oNewRow.Item("RESI_BAL") = "0"
                                                End If
                                                If strCOMM_BAL IsNot Nothing Then
                                                    oNewRow.Item("COMM_BAL") = strCOMM_BAL
                                                Else
                                                    oNewRow.Item("COMM_BAL") = "0"
                                                End If
                                                If strIND_BAL IsNot Nothing Then
                                                    oNewRow.Item("IND_BAL") = strIND_BAL
                                                Else
                                                    oNewRow.Item("IND_BAL") = "0"
                                                End If
                                                If strSPECIAL_BAL IsNot Nothing Then
                                                    oNewRow.Item("SPECIAL_BAL") = strSPECIAL_BAL
                                                Else
                                                    oNewRow.Item("SPECIAL_BAL") = "0"
                                                End If
                                                If strCOMM_SLAB IsNot Nothing Then
                                                    oNewRow.Item("COMM_SLAB") = strCOMM_SLAB
                                                Else
                                                    oNewRow.Item("COMM_SLAB") = "0"
                                                End If
                                                If strRESI_SLAB IsNot Nothing Then
                                                    oNewRow.Item("RESI_SLAB") = strRESI_SLAB
                                                Else
                                                    oNewRow.Item("RESI_SLAB") = "0"
                                                End If
                                                If strIND_SLAB IsNot Nothing Then
                                                    oNewRow.Item("IND_SLAB") = strIND_SLAB
                                                Else
                                                    oNewRow.Item("IND_SLAB") = "0"
                                                End If
                                                If strSPECIAL_SLAB IsNot Nothing Then
                                                    oNewRow.Item("SPECIAL_SLAB") = strSPECIAL_SLAB
                                                Else
                                                    oNewRow.Item("SPECIAL_SLAB") = "0"
                                                End If
                                                If strBLDG_BUA IsNot Nothing Then
                                                    oNewRow.Item("BLDG_BUA") = strBLDG_BUA
                                                Else
                                                    oNewRow.Item("BLDG_BUA") = "0"
                                                End If
                                                If strBuaex IsNot Nothing Then
                                                    oNewRow.Item("BLDG_EXIST_BUA") = strBuaex
                                                Else
                                                    oNewRow.Item("BLDG_EXIST_BUA") = "0"
                                                End If
                                                If strBLDG_FAR IsNot Nothing Then
                                                    oNewRow.Item("BLDG_FAR") = strBLDG_FAR
                                                Else
                                                    oNewRow.Item("BLDG_FAR") = "0"
                                                End If
                                                '3rd Level
                                                For Each oSubNode3 In oSubNode2.childNodes
                                                    bln_Has_Attr_Value = False
                                                    ' The same five fields are accepted as for MARGIN
                                                    ' entries, with the same PWORKNAME-to-NAME_OF_PWORK
                                                    ' mapping.
                                                    Select Case UCase(oSubNode3.nodeName)
                                                        Case "PWORKNAME"
                                                            bln_Has_Attr_Value = True
                                                        Case "FRONT"
                                                            bln_Has_Attr_Value = True
                                                        Case "SIDE1"
                                                            bln_Has_Attr_Value = True
                                                        Case "SIDE2"
                                                            bln_Has_Attr_Value = True
                                                        Case "REAR"
                                                            bln_Has_Attr_Value = True
                                                    End Select
                                                    If bln_Has_Attr_Value = True Then
                                                        If UCase(oSubNode3.nodeName) = "PWORKNAME" Then
                                                            oNewRow.Item("NAME_OF_PWORK") = oSubNode3.text
                                                        Else
                                                            oNewRow.Item(UCase(oSubNode3.nodeName)) = oSubNode3.text
                                                        End If
                                                    End If
                                                Next
                                                ' Added and marked Unchanged, like the MARGIN rows
                                                ' above.
                                                .Rows.Add(oNewRow)
                                                oNewRow.AcceptChanges()
                                            Next
                                        End If
                                    End If
                            End Select
                        Next
                End Select
            Next
        End With
        ' This is the number of margin rows, not of BLDG_DETAIL elements. For example, two
        ' buildings with three and two margin entries give 5, and a building with no margins adds
        ' 0.
        pvBldgCount = rsBuildingDetails.Rows.Count
        ' These names are set before the tables go into the DataSet and become the keys for
        ' Tables("PLOTDETAILS") and Tables("BUILDINGDETAILS").
        rsPlotDetails.TableName = "PLOTDETAILS"
        rsBuildingDetails.TableName = "BUILDINGDETAILS"
        ' DataSet.Tables.Add throws ArgumentException if a table already belongs to another
        ' DataSet. Both tables must therefore be unowned when this runs.
        readReviseDetailsAutoDCR = New DataSet
        ' The plot table is added first, so it is Tables(0) and the building table is Tables(1).
        ' Callers can reach either one by index or by name.
        readReviseDetailsAutoDCR.Tables.Add(rsPlotDetails)
        ' pvBldgCount was set before the tables were added, and no rows are added in between. It
        ' equals Tables("BUILDINGDETAILS").Rows.Count when the method returns.
        readReviseDetailsAutoDCR.Tables.Add(rsBuildingDetails)
    End Function

#End Region

End Class
