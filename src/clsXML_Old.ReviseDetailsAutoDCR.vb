Option Strict Off
Option Explicit On

Imports System.Xml

Partial Public Class clsXML_Old


#Region "readReviseDetailsAutoDCR"
    ''' <summary>
    ''' method to read XML data for plot and building details.
    ''' </summary>
    ''' <param name="psNodeName">a string containing XML node name to be searched in XML file</param>
    ''' <param name="pvBldgCount">Reference to given variable in which number of buildings to be returned.</param>
    ''' <remarks>Revised for tracker item 14705</remarks>
    Public Function readReviseDetailsAutoDCR(ByVal psNodeName As String, ByRef pvBldgCount As Object) As DataSet
        ' Each ls string in this group holds the text of one DEDUCTION child of PLOT_DETAILS. As
        ' locals of a reference type they start as Nothing. The assignment section tests for
        ' Nothing to tell an absent element from a present one, so giving these an initial value
        ' such as "" would turn every missing deduction into "" instead of "0".
        Dim lsRoadAcquir_Area As String
        Dim lsAmenity_Area As String
        Dim lsDP_Road As String
        Dim lsExists_Road As String
        Dim lsInternal_Road As String
        Dim lsOther As String
        Dim lsOpen_Space_Area As String
        Dim lsPropAccess_Road As String
        Dim lsReserv_Area As String
        Dim lsTransformer_Area As String
        ' The node list returned for psNodeName. Only its first item is ever read, once to find
        ' PLOT_DETAILS and again to find BLDG_DETAILS.
        Dim llNodesPlotDetails As MSXML2.IXMLDOMNodeList
        ' One loop variable serves three separate scans in turn: the search for PLOT_DETAILS, the
        ' plot field loop, and the search for BLDG_DETAILS.
        Dim lnNode As MSXML2.IXMLDOMNode
        ' Built only at the very end, after both tables are filled, and returned as the method's
        ' result.
        Dim rsReviseDetails As DataSet
        ' Holds the building row being filled. A fresh row replaces it for every margin entry, so
        ' no row ever carries values over from an earlier entry except through the shared local
        ' variables.
        Dim lrwBuildingDetail As DataRow
        Dim lrwPlotDetail As DataRow
        Dim blnField As Boolean
        Dim blnSubField As Boolean
        Dim blnResi_Fsi As Boolean
        Dim llNodesBuildingDetails As MSXML2.IXMLDOMNodeList
        Dim lnNodeBuildingDetails As MSXML2.IXMLDOMNode
        Dim lsPropFsi As String
        Dim lsComm_Fsi As String
        Dim lsResi_Fsi As String
        Dim lsConsume_Fsi As String
        Dim lsPerm_Bup_Area As String
        Dim lsPerm_Fsi As String
        Dim lsProp_Bup_Area As String
        Dim lsExisting_Bua_Area As String
        Dim lsTdr_Area As String
        Dim lsPlotUse As String
        Dim lsFloorNo As String
        Dim lsBldgName As String
        Dim lsBldgSubUse As String
        Dim lsCoverage As String
        Dim lsBldgCoverage As String
        Dim lsBldgUse As String
        ' Despite its ls prefix this is a Short, not a string. It starts at 0 and is reset to 0
        ' for each building. It is the value tested before any margin rows are built, so its type
        ' also sets the range NO_OF_PWORK can take without an overflow.
        Dim lsNo_Of_PWork As Short
        Dim lsNo_Of_Tenemnets As String
        Dim lsExcess_Balcony As String
        Dim lsRecharging_Pit As String
        Dim lsTotal_Bup_Area As String
        Dim lsTotal_Parking As String
        Dim lsTot_Perm_Bup_Area As String
        Dim lsHeight As String
        Dim lsTerrace As String
        Dim lsStaircase As String
        Dim lsLift As String
        Dim lsPassage As String
        Dim lsNameOfPWork As String
        Dim lsComm_Bal As String
        Dim lsResi_Bal As String
        Dim lsInd_Bal As String
        Dim lsSpecial_Bal As String
        Dim lsPlotStructure As String
        Dim lsInd_Fsi As String
        Dim lsSpecial_Fsi As String
        Dim lsBldgComm_Fsi As String
        Dim lsBldgResi_Fsi As String
        Dim lsBldgInd_Fsi As String
        Dim lsBldgSpecial_Fsi As String
        Dim lsGrossPlotArea As String
        Dim lsNetPlotArea As String
        ' Plot zone text. Unlike the plot figures it defaults to "" rather than "0" when the ZONE
        ' element is absent.
        Dim lsPlotZone As String      'Tracker Id : 28098
        Dim llNodesForMargin As MSXML2.IXMLDOMNodeList
        Dim llNodesForMargin2 As MSXML2.IXMLDOMNode
        Dim llSubNodeForMargin As MSXML2.IXMLDOMNode
        ' Margin ID. It is declared once for the whole method and never reset, which is why a
        ' blank ID inherits the last non-blank one, even across buildings. Until the first
        ' non-blank ID is read it is Nothing.
        Dim lsID As String
        ' This first points at the PLOT_DETAILS node and later at the BLDG_DETAILS node. If the
        ' psNodeName element has no PLOT_DETAILS child, it stays Nothing and reading its
        ' childNodes in the plot loop fails with a null reference. A PLOT_DETAILS child is
        ' therefore a precondition of this method.
        Dim llNodeForMargin As MSXML2.IXMLDOMNode

        ' A child of a PROP_FSI or BALCONY element inside one building.
        Dim lnSubNode As MSXML2.IXMLDOMNode
        ' A shared loop variable. In the plot scan it holds a child of DEDUCTION or ADDITION, and
        ' in the building scan it holds a direct child of one BLDG_DETAIL.
        Dim lnNodesForMargin As MSXML2.IXMLDOMNode

        'll Variables for FSI Change
        Dim llRoadAcquir_Area As String
        ' Despite the ll prefix these are strings, parallel to the ls deduction variables. They
        ' also start as Nothing and get the same absent-means-"0" treatment, but they feed the
        ' ADDITION_ columns.
        Dim llAmenity_Area As String
        Dim llDP_Road As String
        Dim llExists_Road As String
        Dim llInternal_Road As String
        Dim llOther As String
        Dim llOpen_Space_Area As String
        Dim llPropAccess_Road As String
        Dim llReserv_Area As String
        Dim llTransformer_Area As String
        Dim llExcess_Balcony As String

        'Get the plot details Node Values
        llNodesPlotDetails = objXML.getElementsByTagName(psNodeName)

        ' Only the first element named psNodeName is used, and it must exist. Of its children, the
        ' last one named exactly PLOT_DETAILS wins. This match is case-sensitive, unlike the
        ' upper-cased matches further down.
        For Each lnNode In llNodesPlotDetails(0).childNodes

            If lnNode.nodeName = "PLOT_DETAILS" Then
                ' The loop has no Exit For, so scanning continues past a match. That is why a
                ' later PLOT_DETAILS child replaces an earlier one.
                llNodeForMargin = lnNode
            End If
        Next

        ' This call runs before either table is touched. Both the plot row and the building rows
        ' below are drawn from rsPlotDetails and rsBuildingDetails.
        Call CreateRecordSetForRevCaseAutoDCR()

        ' This block adds exactly one row to rsPlotDetails, built from every matched child of
        ' PLOT_DETAILS.
        With rsPlotDetails
            ' NewRow returns a detached row with the table's columns. Nothing reaches the table
            ' until Rows.Add below, so an exception while filling the row leaves the table without
            ' it.
            lrwPlotDetail = .NewRow()

            lrwPlotDetail.BeginEdit()
            'Now while Getting the values Extract All the Values 
            For Each lnNode In llNodeForMargin.childNodes
                blnField = False
                ' Names are upper-cased, so these plot elements match in any case. A repeated
                ' element overwrites the earlier value, so the last one wins.
                Select Case UCase(lnNode.nodeName)

                    ' Element names matched by no case, including any text or comment child nodes,
                    ' fall through the Select without effect. Unknown plot elements are ignored
                    ' rather than rejected.
                    Case "PLOT_USE"
                        ' The text property of an MSXML node returns the text content of the node
                        ' and its descendants. For a plain value element that is the value as
                        ' written, and nothing in this method parses it as a number.
                        lsPlotUse = lnNode.text

                    Case "PLOT_STRUCTURE"
                        lsPlotStructure = lnNode.text

                    Case "GROSS_PLOT_AREA"
                        lsGrossPlotArea = lnNode.text

                    Case "NET_PLOT_AREA"
                        lsNetPlotArea = lnNode.text

                    Case "ZONE" 'Tracker Id : 28098
                        ' ZONE is read as free text and is written to the ZONE column only,
                        ' separate from PLOT_USE and PLOT_STRUCTURE.
                        lsPlotZone = lnNode.text

                    Case "DEDUCTION"

                        ' Several DEDUCTION elements are merged. The children of each one
                        ' overwrite the matching variables, so a value seen only in the first
                        ' element survives and a value repeated in a later element wins.
                        For Each lnNodesForMargin In lnNode.childNodes
                            blnSubField = False
                            ' Deduction child names are compared as written, without UCase, so
                            ' only exact upper-case names are picked up. The ADDITION branch below
                            ' upper-cases its names first.
                            Select Case lnNodesForMargin.nodeName

                                ' Each deduction name maps to one ls variable and then to the
                                ' DEDUCTION_ column with the same suffix. For example, DP_ROAD
                                ' goes to lsDP_Road and then to DEDUCTION_DP_ROAD.
                                Case "ROAD_ACQUIR_AREA"
                                    lsRoadAcquir_Area = lnNodesForMargin.text

                                Case "DP_ROAD"
                                    lsDP_Road = lnNodesForMargin.text

                                Case "EXISTS_ROAD"
                                    lsExists_Road = lnNodesForMargin.text

                                Case "RESERV_AREA"
                                    lsReserv_Area = lnNodesForMargin.text

                                Case "AMENITY_AREA"
                                    lsAmenity_Area = lnNodesForMargin.text

                                Case "OPEN_SPACE_AREA"
                                    lsOpen_Space_Area = lnNodesForMargin.text

                                Case "INTERNAL_ROAD"
                                    lsInternal_Road = lnNodesForMargin.text

                                Case "PROPACCESS_ROAD"
                                    lsPropAccess_Road = lnNodesForMargin.text

                                Case "TRANSFORMER_AREA"
                                    lsTransformer_Area = lnNodesForMargin.text

                                Case "OTHER"
                                    lsOther = lnNodesForMargin.text
                            End Select
                        Next
                    ' Addition figures use the same child names as the deduction list. They are
                    ' kept in the ll variables and fill the ADDITION_ columns, apart from the
                    ' deductions.
                    Case "ADDITION"

                        ' Several ADDITION elements merge the same way as deductions, and the
                        ' later value wins for any repeated name.
                        For Each lnNodesForMargin In lnNode.childNodes
                            blnSubField = False
                            ' Because of UCase here, an element written as dp_road is read under
                            ' ADDITION, while the same spelling under DEDUCTION is skipped and its
                            ' column gets "0".
                            Select Case UCase(lnNodesForMargin.nodeName)

                                Case "ROAD_ACQUIR_AREA"
                                    llRoadAcquir_Area = lnNodesForMargin.text

                                Case "DP_ROAD"
                                    llDP_Road = lnNodesForMargin.text

                                Case "EXISTS_ROAD"
                                    llExists_Road = lnNodesForMargin.text

                                Case "RESERV_AREA"
                                    llReserv_Area = lnNodesForMargin.text

                                Case "AMENITY_AREA"
                                    llAmenity_Area = lnNodesForMargin.text

                                Case "OPEN_SPACE_AREA"
                                    llOpen_Space_Area = lnNodesForMargin.text

                                Case "INTERNAL_ROAD"
                                    llInternal_Road = lnNodesForMargin.text

                                Case "PROPACCESS_ROAD"
                                    llPropAccess_Road = lnNodesForMargin.text

                                Case "TRANSFORMER_AREA"
                                    llTransformer_Area = lnNodesForMargin.text

                                Case "OTHER"
                                    llOther = lnNodesForMargin.text
                            End Select
                        Next
                    ' TDR_AREA and the cases after it are direct children of PLOT_DETAILS, each
                    ' read as the whole element's text rather than as a nested list.
                    Case "TDR_AREA"
                        lsTdr_Area = lnNode.text

                    Case "EXCESS_BALCONY"
                        ' EXCESS_BALCONY is read only at plot level. Building rows take their
                        ' balcony figures from the RESI_BAL, COMM_BAL, IND_BAL and SPECIAL_BAL
                        ' children of BALCONY instead.
                        lsExcess_Balcony = lnNode.text

                    Case "TOT_PERM_BUP_AREA"
                        ' Select Case compares whole names, so TOT_PERM_BUP_AREA and PERM_BUP_AREA
                        ' never land in each other's variable even though one name contains the
                        ' other.
                        lsTot_Perm_Bup_Area = lnNode.text

                    Case "PERM_BUP_AREA"
                        lsPerm_Bup_Area = lnNode.text

                    Case "PROP_BUP_AREA"
                        lsProp_Bup_Area = lnNode.text

                    Case "EXISTING_BUA_AREA"
                        lsExisting_Bua_Area = lnNode.text

                    Case "PERM_FSI"
                        ' PERM_FSI and CONSUME_FSI are stored as plot-wide figures. This method
                        ' does not compare or combine them.
                        lsPerm_Fsi = lnNode.text

                    Case "CONSUME_FSI"
                        lsConsume_Fsi = lnNode.text

                    Case "RESI_FSI"
                        ' These four FSI figures are plot-wide direct children. The building-level
                        ' figures of the same names come only from PROP_FSI inside a BLDG_DETAIL
                        ' and never overwrite these variables.
                        lsResi_Fsi = lnNode.text

                    Case "COMM_FSI"
                        lsComm_Fsi = lnNode.text

                    Case "IND_FSI"
                        lsInd_Fsi = lnNode.text

                    Case "SPECIAL_FSI"
                        lsSpecial_Fsi = lnNode.text

                    Case "COVERAGE"
                        ' Plot-level coverage, kept in lsCoverage. The building scan writes
                        ' building coverage from its own variable.
                        lsCoverage = lnNode.text

                    Case "TOTAL_BUP_AREA"
                        lsTotal_Bup_Area = lnNode.text

                    Case "TOTAL_PARKING"
                        ' TOTAL_PARKING and RECHARGING_PIT are stored as read, with "0" when
                        ' absent, like the other plot figures.
                        lsTotal_Parking = lnNode.text

                    Case "RECHARGING_PIT"
                        lsRecharging_Pit = lnNode.text

                End Select
            Next


            ' A missing element leaves its variable Nothing and takes the default: "" for text
            ' fields and "0" for figures. A present but empty element stores "" even for a figure,
            ' since its text is the empty string.
            If lsPlotUse IsNot Nothing Then
                ' Every column name written in this section must exist in rsPlotDetails, because a
                ' DataRow raises an ArgumentException for an unknown column name. Adding or
                ' renaming a field means changing both this section and the table's layout.
                lrwPlotDetail("PLOT_USE") = lsPlotUse
            Else
                lrwPlotDetail("PLOT_USE") = ""
            End If
            If lsPlotStructure IsNot Nothing Then
                lrwPlotDetail("PLOT_STRUCTURE") = lsPlotStructure
            Else
                lrwPlotDetail("PLOT_STRUCTURE") = ""
            End If

            If lsGrossPlotArea IsNot Nothing Then
                ' The value is stored as written, so "1,250.50" reaches the row unchanged. Any
                ' conversion is left to the type of the column it is written to.
                lrwPlotDetail("GROSS_PLOT_AREA") = lsGrossPlotArea
            Else
                lrwPlotDetail("GROSS_PLOT_AREA") = "0"
            End If


            If lsNetPlotArea IsNot Nothing Then
                lrwPlotDetail("NET_PLOT_AREA") = lsNetPlotArea
            Else
                lrwPlotDetail("NET_PLOT_AREA") = "0"
            End If


            'Start Tracker Id : 28098
            If lsPlotZone IsNot Nothing Then
                ' ZONE is one of the few plot fields that falls back to "". The others are
                ' PLOT_USE and PLOT_STRUCTURE.
                lrwPlotDetail("ZONE") = lsPlotZone
            Else
                lrwPlotDetail("ZONE") = ""
            End If
            'End Tracker Id : 28098

            'Assign DEDUCTION area
            If lsRoadAcquir_Area IsNot Nothing Then
                ' Deduction columns follow the pattern DEDUCTION_ plus the element name. Adding a
                ' deduction kind needs a variable, a case in the DEDUCTION loop, a block here and
                ' a column in the table.
                lrwPlotDetail("DEDUCTION_ROAD_ACQUIR_AREA") = lsRoadAcquir_Area
            Else
                lrwPlotDetail("DEDUCTION_ROAD_ACQUIR_AREA") = "0"
            End If
            If lsDP_Road IsNot Nothing Then
                lrwPlotDetail("DEDUCTION_DP_ROAD") = lsDP_Road
            Else
                lrwPlotDetail("DEDUCTION_DP_ROAD") = "0"
            End If
            If lsExists_Road IsNot Nothing Then
                lrwPlotDetail("DEDUCTION_EXISTS_ROAD") = lsExists_Road
            Else
                lrwPlotDetail("DEDUCTION_EXISTS_ROAD") = "0"
            End If
            If lsReserv_Area IsNot Nothing Then
                lrwPlotDetail("DEDUCTION_RESERV_AREA") = lsReserv_Area
            Else
                lrwPlotDetail("DEDUCTION_RESERV_AREA") = "0"
            End If
            If lsAmenity_Area IsNot Nothing Then
                lrwPlotDetail("DEDUCTION_AMENITY_AREA") = lsAmenity_Area
            Else
                lrwPlotDetail("DEDUCTION_AMENITY_AREA") = "0"
            End If
            If lsOpen_Space_Area IsNot Nothing Then
                lrwPlotDetail("DEDUCTION_OPEN_SPACE_AREA") = lsOpen_Space_Area
            Else
                lrwPlotDetail("DEDUCTION_OPEN_SPACE_AREA") = "0"
            End If
            If lsInternal_Road IsNot Nothing Then
                lrwPlotDetail("DEDUCTION_INTERNAL_ROAD") = lsInternal_Road
            Else
                lrwPlotDetail("DEDUCTION_INTERNAL_ROAD") = "0"
            End If
            If lsPropAccess_Road IsNot Nothing Then
                lrwPlotDetail("DEDUCTION_PROPACCESS_ROAD") = lsPropAccess_Road
            Else
                lrwPlotDetail("DEDUCTION_PROPACCESS_ROAD") = "0"
            End If
            If lsTransformer_Area IsNot Nothing Then
                lrwPlotDetail("DEDUCTION_TRANSFORMER_AREA") = lsTransformer_Area
            Else
                lrwPlotDetail("DEDUCTION_TRANSFORMER_AREA") = "0"
            End If
            If lsOther IsNot Nothing Then
                lrwPlotDetail("DEDUCTION_OTHER") = lsOther
            Else
                lrwPlotDetail("DEDUCTION_OTHER") = "0"
            End If

            'Assign ADDITION Area for FSI Changes
            If llRoadAcquir_Area IsNot Nothing Then
                ' ADDITION_ columns are filled independently of the deductions. A plot with only a
                ' DEDUCTION element gets "0" in every ADDITION_ column, and the reverse holds too.
                lrwPlotDetail("ADDITION_ROAD_ACQUIR_AREA") = llRoadAcquir_Area
            Else
                lrwPlotDetail("ADDITION_ROAD_ACQUIR_AREA") = "0"
            End If
            If llDP_Road IsNot Nothing Then
                lrwPlotDetail("ADDITION_DP_ROAD") = llDP_Road
            Else
                lrwPlotDetail("ADDITION_DP_ROAD") = "0"
            End If
            If llExists_Road IsNot Nothing Then
                lrwPlotDetail("ADDITION_EXISTS_ROAD") = llExists_Road
            Else
                lrwPlotDetail("ADDITION_EXISTS_ROAD") = "0"
            End If
            If llReserv_Area IsNot Nothing Then
                lrwPlotDetail("ADDITION_RESERV_AREA") = llReserv_Area
            Else
                lrwPlotDetail("ADDITION_RESERV_AREA") = "0"
            End If
            If llAmenity_Area IsNot Nothing Then
                lrwPlotDetail("ADDITION_AMENITY_AREA") = llAmenity_Area
            Else
                lrwPlotDetail("ADDITION_AMENITY_AREA") = "0"
            End If
            If llOpen_Space_Area IsNot Nothing Then
                lrwPlotDetail("ADDITION_OPEN_SPACE_AREA") = llOpen_Space_Area
            Else
                lrwPlotDetail("ADDITION_OPEN_SPACE_AREA") = "0"
            End If
            If llInternal_Road IsNot Nothing Then
                lrwPlotDetail("ADDITION_INTERNAL_ROAD") = llInternal_Road
            Else
                lrwPlotDetail("ADDITION_INTERNAL_ROAD") = "0"
            End If
            If llPropAccess_Road IsNot Nothing Then
                lrwPlotDetail("ADDITION_PROPACCESS_ROAD") = llPropAccess_Road
            Else
                lrwPlotDetail("ADDITION_PROPACCESS_ROAD") = "0"
            End If
            If llTransformer_Area IsNot Nothing Then
                lrwPlotDetail("ADDITION_TRANSFORMER_AREA") = llTransformer_Area
            Else
                lrwPlotDetail("ADDITION_TRANSFORMER_AREA") = "0"
            End If
            If llOther IsNot Nothing Then
                lrwPlotDetail("ADDITION_OTHER") = llOther
            Else
                lrwPlotDetail("ADDITION_OTHER") = "0"
            End If
            If lsTdr_Area IsNot Nothing Then
                ' TDR_AREA and EXCESS_BALCONY take the "0" default like the other figures.
                lrwPlotDetail("TDR_AREA") = lsTdr_Area
            Else
                lrwPlotDetail("TDR_AREA") = "0"
            End If
            If lsExcess_Balcony IsNot Nothing Then
                lrwPlotDetail("EXCESS_BALCONY") = lsExcess_Balcony
            Else
                lrwPlotDetail("EXCESS_BALCONY") = "0"
            End If

            If lsTot_Perm_Bup_Area IsNot Nothing Then
                ' The total and the plain permitted built-up area go to separate columns. Neither
                ' is derived from the other here.
                lrwPlotDetail("TOT_PERM_BUP_AREA") = lsTot_Perm_Bup_Area
            Else
                lrwPlotDetail("TOT_PERM_BUP_AREA") = "0"
            End If
            If lsPerm_Bup_Area IsNot Nothing Then
                lrwPlotDetail("PERM_BUP_AREA") = lsPerm_Bup_Area
            Else
                lrwPlotDetail("PERM_BUP_AREA") = "0"
            End If
            If lsProp_Bup_Area IsNot Nothing Then
                lrwPlotDetail("PROP_BUP_AREA") = lsProp_Bup_Area

            Else
                lrwPlotDetail("PROP_BUP_AREA") = "0"
            End If
            If lsExisting_Bua_Area IsNot Nothing Then
                lrwPlotDetail("EXISTING_BUA_AREA") = lsExisting_Bua_Area
            Else
                lrwPlotDetail("EXISTING_BUA_AREA") = "0"
            End If
            If lsPerm_Fsi IsNot Nothing Then
                ' PERM_FSI is not checked against CONSUME_FSI or the per-use FSI figures. Each is
                ' copied as given.
                lrwPlotDetail("PERM_FSI") = lsPerm_Fsi
            Else
                lrwPlotDetail("PERM_FSI") = "0"
            End If

            If lsTotal_Bup_Area IsNot Nothing Then
                ' TOTAL_BUP_AREA is taken as given, not summed from PERM_BUP_AREA, PROP_BUP_AREA
                ' or EXISTING_BUA_AREA.
                lrwPlotDetail("TOTAL_BUP_AREA") = lsTotal_Bup_Area
            Else
                lrwPlotDetail("TOTAL_BUP_AREA") = "0"
            End If

            If lsConsume_Fsi IsNot Nothing Then
                lrwPlotDetail("CONSUME_FSI") = lsConsume_Fsi
            Else
                lrwPlotDetail("CONSUME_FSI") = "0"
            End If
            If lsComm_Fsi IsNot Nothing Then
                ' COMM_FSI, RESI_FSI, IND_FSI and SPECIAL_FSI here are the plot-wide values read
                ' directly under PLOT_DETAILS.
                lrwPlotDetail("COMM_FSI") = lsComm_Fsi
            Else
                lrwPlotDetail("COMM_FSI") = "0"
            End If


            If lsResi_Fsi IsNot Nothing Then
                lrwPlotDetail("RESI_FSI") = lsResi_Fsi
            Else
                lrwPlotDetail("RESI_FSI") = "0"
            End If

            If lsInd_Fsi IsNot Nothing Then
                lrwPlotDetail("IND_FSI") = lsInd_Fsi
            Else
                lrwPlotDetail("IND_FSI") = "0"
            End If

            If lsSpecial_Fsi IsNot Nothing Then
                lrwPlotDetail("SPECIAL_FSI") = lsSpecial_Fsi
            Else
                lrwPlotDetail("SPECIAL_FSI") = "0"
            End If

            If lsCoverage IsNot Nothing Then
                ' Only the plot-level COVERAGE goes into this table. Building rows carry their own
                ' COVERAGE column.
                lrwPlotDetail("COVERAGE") = lsCoverage
            Else
                lrwPlotDetail("COVERAGE") = "0"
            End If
            If lsTotal_Parking IsNot Nothing Then
                ' TOTAL_PARKING and RECHARGING_PIT are the last plot columns filled before the row
                ' is added.
                lrwPlotDetail("TOTAL_PARKING") = lsTotal_Parking

            Else
                lrwPlotDetail("TOTAL_PARKING") = "0"
            End If
            If lsRecharging_Pit IsNot Nothing Then
                lrwPlotDetail("RECHARGING_PIT") = lsRecharging_Pit
            Else
                lrwPlotDetail("RECHARGING_PIT") = "0"
            End If

            ' AcceptChanges marks the added row as Unchanged, so change tracking on this table
            ' does not report it as a new row. It also ends the edit opened by BeginEdit.
            .Rows.Add(lrwPlotDetail)
            lrwPlotDetail.AcceptChanges()
        End With

        'Get the Building details node from Node List

        For Each lnNode In llNodesPlotDetails(0).childNodes
            ' This match is case-sensitive, and the last BLDG_DETAILS child wins. If there is
            ' none, llNodeForMargin still points at PLOT_DETAILS, and its children are scanned for
            ' BLDG_DETAIL instead.
            If lnNode.nodeName = "BLDG_DETAILS" Then
                llNodeForMargin = lnNode
            End If
        Next

        ' The plot row is already in rsPlotDetails, and this variable is not used again.
        lrwPlotDetail = Nothing

        Dim llNodeForPlotdetails As MSXML2.IXMLDOMNode

        ' Rows are added to rsBuildingDetails only inside the two margin branches below. Nothing
        ' else in this block writes to that table.
        With rsBuildingDetails

            ' Each child is matched by its upper-cased name, so bldg_detail counts as well as
            ' BLDG_DETAIL. When the search fell back to PLOT_DETAILS, the plot fields found here
            ' match no case and are skipped.
            For Each llNodeForPlotdetails In llNodeForMargin.childNodes

                Select Case UCase(llNodeForPlotdetails.nodeName)

                    Case "BLDG_DETAIL"

                        ' This row is never added to the table. Rows reach rsBuildingDetails only
                        ' inside the MARGIN or MARGINS loop, one per margin entry. A building with
                        ' no margin entries adds no row.
                        lrwBuildingDetail = .NewRow()

                        lrwBuildingDetail.BeginEdit()
                        ' The building variables are cleared at the start of each BLDG_DETAIL
                        ' element, so a field that one building leaves out takes its default. Only
                        ' the margin ID carries over from the building before it.
                        lsBldgName = Nothing : lsNo_Of_PWork = 0 : lsNameOfPWork = Nothing : lsFloorNo = Nothing
                        lsBldgUse = Nothing : lsBldgSubUse = Nothing : lsBldgCoverage = Nothing : lsHeight = Nothing
                        lsTerrace = Nothing : lsStaircase = Nothing : lsLift = Nothing : lsPassage = Nothing
                        lsNo_Of_Tenemnets = Nothing : lsBldgComm_Fsi = Nothing : lsBldgResi_Fsi = Nothing
                        lsBldgInd_Fsi = Nothing : lsBldgSpecial_Fsi = Nothing : lsResi_Bal = Nothing
                        lsComm_Bal = Nothing : lsInd_Bal = Nothing : lsSpecial_Bal = Nothing
                        ' A building's children are read in document order, and the margin
                        ' branches build their rows from whatever values have been read up to that
                        ' point.
                        For Each lnNodesForMargin In llNodeForPlotdetails.childNodes

                            blnField = False
                            Select Case UCase(lnNodesForMargin.nodeName)

                                Case "NAME"
                                    ' NAME is building text with a "" default, copied unchanged to
                                    ' every margin row of this building.
                                    lsBldgName = lnNodesForMargin.text

                                Case "NO_OF_PWORK"
                                    ' Val reads the leading number and gives 0 for empty or
                                    ' non-numeric text, so "3 works" gives 3. The Double is then
                                    ' narrowed to Short with banker's rounding: "2.5" gives 2 and
                                    ' "3.5" gives 4. A value above 32767 raises an overflow.
                                    lsNo_Of_PWork = Val(lnNodesForMargin.text)

                                Case "NAME_OF_PWORK"
                                    lsNameOfPWork = lnNodesForMargin.text

                                Case "FLOOR_NO"
                                    ' FLOOR_NO is treated as text, so it defaults to "" rather
                                    ' than "0".
                                    lsFloorNo = lnNodesForMargin.text

                                Case "BLDG_USE"
                                    ' BLDG_USE and BLDG_SUBUSE are also text fields with ""
                                    ' defaults.
                                    lsBldgUse = lnNodesForMargin.text

                                Case "BLDG_SUBUSE"
                                    lsBldgSubUse = lnNodesForMargin.text

                                ' This is the building's own coverage, kept apart from the plot
                                ' COVERAGE read into lsCoverage.
                                Case "COVERAGE"
                                    lsBldgCoverage = lnNodesForMargin.text

                                Case "HEIGHT"
                                    ' HEIGHT, TERRACE, STAIRCASE, LIFT and PASSAGE are stored as
                                    ' read, and each takes "0" when its element is absent from
                                    ' this building.
                                    lsHeight = lnNodesForMargin.text

                                Case "TERRACE"
                                    lsTerrace = lnNodesForMargin.text

                                Case "STAIRCASE"
                                    lsStaircase = lnNodesForMargin.text

                                Case "LIFT"
                                    lsLift = lnNodesForMargin.text

                                Case "PASSAGE"
                                    lsPassage = lnNodesForMargin.text

                                Case "NO_OF_TENEMNETS"
                                    ' The element and the column are both spelled NO_OF_TENEMNETS.
                                    ' A file that spells it NO_OF_TENEMENTS is not matched, and
                                    ' the column gets "0".
                                    lsNo_Of_Tenemnets = lnNodesForMargin.text

                                ' Building FSI figures sit under PROP_FSI and go to the building
                                ' row's COMM_FSI, RESI_FSI, IND_FSI and SPECIAL_FSI. They are
                                ' separate from the plot's figures of the same names.
                                Case "PROP_FSI"

                                    ' Several PROP_FSI elements in one building merge, and a
                                    ' repeated figure takes the later value, as with the plot
                                    ' DEDUCTION list.
                                    For Each lnSubNode In lnNodesForMargin.childNodes
                                        blnSubField = False


                                        ' Only the four names below are read. Any other child of
                                        ' PROP_FSI is ignored.
                                        Select Case UCase(lnSubNode.nodeName)

                                            Case "COMM_FSI"
                                                lsBldgComm_Fsi = lnSubNode.text

                                            Case "RESI_FSI"
                                                lsBldgResi_Fsi = lnSubNode.text

                                            Case "IND_FSI"
                                                lsBldgInd_Fsi = lnSubNode.text

                                            Case "SPECIAL_FSI"
                                                lsBldgSpecial_Fsi = lnSubNode.text

                                        End Select
                                    Next


                                ' Balcony figures sit under BALCONY and are copied to every margin
                                ' row of this building.
                                Case "BALCONY"

                                    ' BALCONY children merge the same way, and only the four
                                    ' balcony names below are read.
                                    For Each lnSubNode In lnNodesForMargin.childNodes
                                        blnSubField = False

                                        Select Case UCase(lnSubNode.nodeName)


                                            Case "RESI_BAL"
                                                lsResi_Bal = lnSubNode.text

                                            Case "COMM_BAL"
                                                lsComm_Bal = lnSubNode.text

                                            Case "IND_BAL"
                                                lsInd_Bal = lnSubNode.text

                                            Case "SPECIAL_BAL"
                                                lsSpecial_Bal = lnSubNode.text

                                        End Select
                                    Next

                                ' Margin rows are built at the moment the MARGIN element is
                                ' reached, using the building values read so far. A field that
                                ' comes after MARGIN inside the same BLDG_DETAIL is not in these
                                ' rows.
                                Case "MARGIN"
                                    ' Margin entries are read only when a positive NO_OF_PWORK
                                    ' came earlier in this building. Otherwise the whole margin
                                    ' list is skipped and the building adds no row.
                                    If lsNo_Of_PWork > 0 Then
                                        ' In this branch the upper-cased name is always MARGIN, so
                                        ' this inner Select always takes its single case.
                                        Select Case UCase(lnNodesForMargin.nodeName)


                                            Case "MARGIN"

                                                ' Children of MARGIN are not filtered by name. Each
                                                ' child node becomes one row, and each must be an
                                                ' element with at least one attribute.
                                                For Each llSubNodeForMargin In lnNodesForMargin.childNodes


                                                    ' Each margin entry gets its own row carrying a full
                                                    ' copy of the building's fields. One building
                                                    ' therefore spans as many rows as it has margin
                                                    ' entries.
                                                    lrwBuildingDetail = .NewRow()
                                                    lrwBuildingDetail.BeginEdit()


                                                    ' The first attribute of each margin entry is taken
                                                    ' as its ID, whatever that attribute is named. A
                                                    ' blank ID keeps the previous entry's ID, which may
                                                    ' belong to an earlier building. Every margin entry
                                                    ' must carry at least one attribute, because item(0)
                                                    ' is used directly.
                                                    If Trim(llSubNodeForMargin.attributes.item(0).text) <> "" Then
                                                        ' For example, an ID of " " keeps the previous ID.
                                                        ' An ID of " A1 " is stored as " A1 " with its
                                                        ' spaces, because only the test trims.
                                                        lsID = llSubNodeForMargin.attributes.item(0).text
                                                    End If
                                                    ' Until a non-blank ID has been read, lsID is
                                                    ' Nothing, and that is the value written to ID.
                                                    lrwBuildingDetail("ID") = lsID

                                                    ' These use the same defaults as the plot row: ""
                                                    ' for text and "0" for figures, but only when the
                                                    ' element never appeared in this building.
                                                    If lsBldgName IsNot Nothing Then
                                                        ' Every building field is copied again for each
                                                        ' margin row. A change to a default rule must be
                                                        ' made here and in the MARGINS branch, or the two
                                                        ' element names would give different rows.
                                                        lrwBuildingDetail("NAME") = lsBldgName
                                                    Else
                                                        lrwBuildingDetail("NAME") = ""
                                                    End If

                                                    ' The Short from Val is stored, not the original
                                                    ' text, so "03" is stored as 3.
                                                    lrwBuildingDetail("NO_OF_PWORK") = lsNo_Of_PWork

                                                    If lsFloorNo IsNot Nothing Then
                                                        ' FLOOR_NO here is the building value read before
                                                        ' MARGIN. A FLOOR_NO placed after MARGIN is not
                                                        ' reflected in these rows.
                                                        lrwBuildingDetail("FLOOR_NO") = lsFloorNo
                                                    Else
                                                        lrwBuildingDetail("FLOOR_NO") = ""
                                                    End If

                                                    If lsBldgUse IsNot Nothing Then
                                                        lrwBuildingDetail("BLDG_USE") = lsBldgUse
                                                    Else
                                                        lrwBuildingDetail("BLDG_USE") = ""
                                                    End If

                                                    If lsBldgSubUse IsNot Nothing Then
                                                        lrwBuildingDetail("BLDG_SUBUSE") = lsBldgSubUse
                                                    Else
                                                        lrwBuildingDetail("BLDG_SUBUSE") = ""
                                                    End If

                                                    If lsBldgCoverage IsNot Nothing Then
                                                        ' The building coverage goes into this table's
                                                        ' COVERAGE column. The plot value in lsCoverage is
                                                        ' not used for building rows.
                                                        lrwBuildingDetail("COVERAGE") = lsBldgCoverage
                                                    Else
                                                        lrwBuildingDetail("COVERAGE") = "0"
                                                    End If

                                                    If lsHeight IsNot Nothing Then
                                                        lrwBuildingDetail("HEIGHT") = lsHeight
                                                    Else
                                                        lrwBuildingDetail("HEIGHT") = "0"
                                                    End If

                                                    If lsTerrace IsNot Nothing Then
                                                        lrwBuildingDetail("TERRACE") = lsTerrace
                                                    Else
                                                        lrwBuildingDetail("TERRACE") = "0"
                                                    End If

                                                    If lsStaircase IsNot Nothing Then
                                                        lrwBuildingDetail("STAIRCASE") = lsStaircase
                                                    Else
                                                        lrwBuildingDetail("STAIRCASE") = "0"
                                                    End If

                                                    If lsLift IsNot Nothing Then
                                                        lrwBuildingDetail("LIFT") = lsLift
                                                    Else
                                                        lrwBuildingDetail("LIFT") = "0"
                                                    End If

                                                    If lsPassage IsNot Nothing Then
                                                        lrwBuildingDetail("PASSAGE") = lsPassage
                                                    Else
                                                        lrwBuildingDetail("PASSAGE") = "0"
                                                    End If

                                                    If lsNo_Of_Tenemnets IsNot Nothing Then
                                                        lrwBuildingDetail("NO_OF_TENEMNETS") = lsNo_Of_Tenemnets
                                                    Else
                                                        lrwBuildingDetail("NO_OF_TENEMNETS") = "0"
                                                    End If

                                                    If lsBldgComm_Fsi IsNot Nothing Then
                                                        ' The FSI columns hold the PROP_FSI figures of this
                                                        ' building only, because the variables are reset for
                                                        ' each BLDG_DETAIL.
                                                        lrwBuildingDetail("COMM_FSI") = lsBldgComm_Fsi
                                                    Else
                                                        lrwBuildingDetail("COMM_FSI") = "0"
                                                    End If

                                                    If lsBldgResi_Fsi IsNot Nothing Then
                                                        lrwBuildingDetail("RESI_FSI") = lsBldgResi_Fsi
                                                    Else
                                                        lrwBuildingDetail("RESI_FSI") = "0"
                                                    End If

                                                    If lsBldgInd_Fsi IsNot Nothing Then
                                                        lrwBuildingDetail("IND_FSI") = lsBldgInd_Fsi
                                                    Else
                                                        lrwBuildingDetail("IND_FSI") = "0"
                                                    End If

                                                    If lsBldgSpecial_Fsi IsNot Nothing Then
                                                        lrwBuildingDetail("SPECIAL_FSI") = lsBldgSpecial_Fsi
                                                    Else
                                                        lrwBuildingDetail("SPECIAL_FSI") = "0"
                                                    End If

                                                    If lsResi_Bal IsNot Nothing Then
                                                        ' The balcony columns hold this building's BALCONY
                                                        ' figures, the same in every one of its margin rows.
                                                        lrwBuildingDetail("RESI_BAL") = lsResi_Bal
                                                    Else
                                                        lrwBuildingDetail("RESI_BAL") = "0"
                                                    End If

                                                    If lsComm_Bal IsNot Nothing Then
                                                        lrwBuildingDetail("COMM_BAL") = lsComm_Bal
                                                    Else
                                                        lrwBuildingDetail("COMM_BAL") = "0"
                                                    End If

                                                    If lsInd_Bal IsNot Nothing Then
                                                        lrwBuildingDetail("IND_BAL") = lsInd_Bal
                                                    Else
                                                        lrwBuildingDetail("IND_BAL") = "0"
                                                    End If

                                                    If lsSpecial_Bal IsNot Nothing Then
                                                        lrwBuildingDetail("SPECIAL_BAL") = lsSpecial_Bal
                                                    Else
                                                        lrwBuildingDetail("SPECIAL_BAL") = "0"
                                                    End If


                                                    ' Only PWORKNAME, FRONT, SIDE1, SIDE2 and REAR are
                                                    ' copied, and other children are ignored. PWORKNAME
                                                    ' goes to NAME_OF_PWORK. The rest go to the column
                                                    ' of the same upper-case name, so a lower-case
                                                    ' "front" still fills FRONT.
                                                    For Each llNodesForMargin2 In llSubNodeForMargin.childNodes
                                                        blnSubField = False
                                                        Select Case UCase(llNodesForMargin2.nodeName)

                                                            Case "PWORKNAME"
                                                                ' The flag only marks the five accepted names. The
                                                                ' column write happens after the Select.
                                                                blnSubField = True

                                                            Case "FRONT"
                                                                blnSubField = True

                                                            Case "SIDE1"
                                                                blnSubField = True

                                                            Case "SIDE2"
                                                                blnSubField = True

                                                            Case "REAR"
                                                                blnSubField = True
                                                        End Select

                                                        If blnSubField Then
                                                            If UCase(llNodesForMargin2.nodeName) = "PWORKNAME" Then
                                                                ' A repeated PWORKNAME in one margin entry
                                                                ' overwrites the earlier value, so the last one
                                                                ' wins. The same holds for FRONT, SIDE1, SIDE2 and
                                                                ' REAR.
                                                                lrwBuildingDetail("NAME_OF_PWORK") = llNodesForMargin2.text
                                                            Else
                                                                ' A margin entry without, say, SIDE2 leaves that
                                                                ' column at whatever value a new row of the table
                                                                ' has by default, not at "0". The margin text is
                                                                ' stored as read.
                                                                lrwBuildingDetail(UCase(llNodesForMargin2.nodeName)) = llNodesForMargin2.text
                                                            End If
                                                        End If

                                                    Next

                                                    ' The row is added only after its margin children
                                                    ' are copied. AcceptChanges then marks it Unchanged,
                                                    ' the same as the plot row.
                                                    .Rows.Add(lrwBuildingDetail)
                                                    lrwBuildingDetail.AcceptChanges()

                                                Next
                                        End Select
                                    End If
                                ' MARGINS is handled exactly like MARGIN, so either element name
                                ' yields the same rows.
                                Case "MARGINS"

                                    ' A building holding both a MARGIN and a MARGINS element adds
                                    ' rows for both. For example, two entries under each give four
                                    ' rows.
                                    If lsNo_Of_PWork > 0 Then
                                        Select Case UCase(lnNodesForMargin.nodeName)

                                            ' In this branch the upper-cased name is always
                                            ' MARGINS, so this inner Select always takes its
                                            ' single case.
                                            Case "MARGINS"

                                                ' As with MARGIN, every child node is taken as an
                                                ' entry and must carry at least one attribute.
                                                For Each llSubNodeForMargin In lnNodesForMargin.childNodes


                                                    ' From here on this branch repeats the MARGIN branch
                                                    ' field for field. The two must be kept in step.
                                                    lrwBuildingDetail = .NewRow()

                                                    lrwBuildingDetail.BeginEdit()

                                                    ' This uses the same lsID as the MARGIN branch, so a
                                                    ' blank ID here can inherit an ID read under MARGIN
                                                    ' in this building or an earlier one.
                                                    If Trim(llSubNodeForMargin.attributes.item(0).text) <> "" Then
                                                        lsID = llSubNodeForMargin.attributes.item(0).text
                                                    End If
                                                    lrwBuildingDetail("ID") = lsID

                                                    If lsBldgName IsNot Nothing Then
                                                        lrwBuildingDetail("NAME") = lsBldgName
                                                    Else
                                                        lrwBuildingDetail("NAME") = ""
                                                    End If

                                                    ' As in the MARGIN branch, the Short from Val is
                                                    ' stored, not the original text.
                                                    lrwBuildingDetail("NO_OF_PWORK") = lsNo_Of_PWork

                                                    If lsFloorNo IsNot Nothing Then
                                                        lrwBuildingDetail("FLOOR_NO") = lsFloorNo
                                                    Else
                                                        lrwBuildingDetail("FLOOR_NO") = ""
                                                    End If
                                                    If lsBldgUse IsNot Nothing Then
                                                        lrwBuildingDetail("BLDG_USE") = lsBldgUse
                                                    Else
                                                        lrwBuildingDetail("BLDG_USE") = ""
                                                    End If
                                                    If lsBldgSubUse IsNot Nothing Then
                                                        lrwBuildingDetail("BLDG_SUBUSE") = lsBldgSubUse
                                                    Else
                                                        lrwBuildingDetail("BLDG_SUBUSE") = ""
                                                    End If

                                                    If lsBldgCoverage IsNot Nothing Then
                                                        lrwBuildingDetail("COVERAGE") = lsBldgCoverage
                                                    Else
                                                        lrwBuildingDetail("COVERAGE") = "0"
                                                    End If

                                                    If lsHeight IsNot Nothing Then
                                                        lrwBuildingDetail("HEIGHT") = lsHeight
                                                    Else
                                                        lrwBuildingDetail("HEIGHT") = "0"
                                                    End If

                                                    If lsTerrace IsNot Nothing Then
                                                        lrwBuildingDetail("TERRACE") = lsTerrace
                                                    Else
                                                        lrwBuildingDetail("TERRACE") = "0"
                                                    End If

                                                    If lsStaircase IsNot Nothing Then
                                                        lrwBuildingDetail("STAIRCASE") = lsStaircase
                                                    Else
                                                        lrwBuildingDetail("STAIRCASE") = "0"
                                                    End If

                                                    If lsLift IsNot Nothing Then
                                                        lrwBuildingDetail("LIFT") = lsLift
                                                    Else
                                                        lrwBuildingDetail("LIFT") = "0"
                                                    End If

                                                    If lsPassage IsNot Nothing Then
                                                        lrwBuildingDetail("PASSAGE") = lsPassage
                                                    Else
                                                        lrwBuildingDetail("PASSAGE") = "0"
                                                    End If

                                                    If lsNo_Of_Tenemnets IsNot Nothing Then
                                                        lrwBuildingDetail("NO_OF_TENEMNETS") = lsNo_Of_Tenemnets
                                                    Else
                                                        lrwBuildingDetail("NO_OF_TENEMNETS") = "0"
                                                    End If

                                                    If lsBldgComm_Fsi IsNot Nothing Then
                                                        lrwBuildingDetail("COMM_FSI") = lsBldgComm_Fsi
                                                    Else
                                                        lrwBuildingDetail("COMM_FSI") = "0"
                                                    End If

                                                    If lsBldgResi_Fsi IsNot Nothing Then
                                                        lrwBuildingDetail("RESI_FSI") = lsBldgResi_Fsi
                                                    Else
                                                        lrwBuildingDetail("RESI_FSI") = "0"
                                                    End If

                                                    If lsBldgInd_Fsi IsNot Nothing Then
                                                        lrwBuildingDetail("IND_FSI") = lsBldgInd_Fsi
                                                    Else
                                                        lrwBuildingDetail("IND_FSI") = "0"
                                                    End If

                                                    If lsBldgSpecial_Fsi IsNot Nothing Then
                                                        lrwBuildingDetail("SPECIAL_FSI") = lsBldgSpecial_Fsi
                                                    Else
                                                        lrwBuildingDetail("SPECIAL_FSI") = "0"
                                                    End If

                                                    If lsResi_Bal IsNot Nothing Then
                                                        lrwBuildingDetail("RESI_BAL") = lsResi_Bal
                                                    Else
                                                        lrwBuildingDetail("RESI_BAL") = "0"
                                                    End If

                                                    If lsComm_Bal IsNot Nothing Then
                                                        lrwBuildingDetail("COMM_BAL") = lsComm_Bal
                                                    Else
                                                        lrwBuildingDetail("COMM_BAL") = "0"
                                                    End If

                                                    If lsInd_Bal IsNot Nothing Then
                                                        lrwBuildingDetail("IND_BAL") = lsInd_Bal
                                                    Else
                                                        lrwBuildingDetail("IND_BAL") = "0"
                                                    End If

                                                    If lsSpecial_Bal IsNot Nothing Then
                                                        lrwBuildingDetail("SPECIAL_BAL") = lsSpecial_Bal
                                                    Else
                                                        lrwBuildingDetail("SPECIAL_BAL") = "0"
                                                    End If

                                                    ' The same five margin names are accepted here, and
                                                    ' any other child of the entry is ignored.
                                                    For Each llNodesForMargin2 In llSubNodeForMargin.childNodes
                                                        blnSubField = False
                                                        Select Case UCase(llNodesForMargin2.nodeName)

                                                            Case "PWORKNAME"
                                                                blnSubField = True

                                                            Case "FRONT"
                                                                blnSubField = True

                                                            Case "SIDE1"
                                                                blnSubField = True

                                                            Case "SIDE2"
                                                                blnSubField = True

                                                            Case "REAR"
                                                                blnSubField = True
                                                        End Select

                                                        If blnSubField Then
                                                            If UCase(llNodesForMargin2.nodeName) = "PWORKNAME" Then
                                                                lrwBuildingDetail("NAME_OF_PWORK") = llNodesForMargin2.text
                                                            Else
                                                                ' The column name comes from the upper-cased element
                                                                ' name, so FRONT, SIDE1, SIDE2 and REAR must exist
                                                                ' as columns in rsBuildingDetails.
                                                                lrwBuildingDetail(UCase(llNodesForMargin2.nodeName)) = llNodesForMargin2.text
                                                            End If
                                                        End If


                                                    Next

                                                    ' As in the MARGIN branch, each row is added only
                                                    ' after its margin children are copied, and it is
                                                    ' then marked Unchanged.
                                                    .Rows.Add(lrwBuildingDetail)
                                                    lrwBuildingDetail.AcceptChanges()

                                                Next

                                        End Select
                                    End If

                            End Select
                        Next
                End Select

            Next
        End With
        ' This counts margin rows, not BLDG_DETAIL elements. For example, two buildings with three
        ' and two margin entries give 5.
        pvBldgCount = rsBuildingDetails.Rows.Count
        ' The tables are named before they join the DataSet, so the DataSet holds them as
        ' PLOTDETAILS and BUILDINGDETAILS.
        rsPlotDetails.TableName = "PLOTDETAILS"
        ' DataTable names must be unique within one DataSet. These two names differ, so both
        ' tables can be added.
        rsBuildingDetails.TableName = "BUILDINGDETAILS"
        ' A new DataSet is built on every call. Only the two tables are shared with the class
        ' fields.
        rsReviseDetails = New DataSet
        ' A DataTable can belong to only one DataSet, so this add fails if the table already
        ' belongs to another DataSet.
        rsReviseDetails.Tables.Add(rsPlotDetails)
        ' The plot table is added first, so it is Tables(0) and the building table is Tables(1).
        ' Callers can also look them up by the names set above.
        rsReviseDetails.Tables.Add(rsBuildingDetails)
        ' The returned DataSet holds the same table objects that rsPlotDetails and
        ' rsBuildingDetails refer to, not copies. A change made through either reference is seen
        ' through the other.
        Return rsReviseDetails
    End Function
#End Region

End Class
