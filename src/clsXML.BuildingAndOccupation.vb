' Reads the building section of the XML document held in objXML and flattens it into DataTables,
' each returned inside a new DataSet. Both methods walk the same nesting: the first element with
' the caller's tag name, then its BUILDING children, their NO_OF_PWORK and PWORK children, each
' PWORK's FLOOR children, and the UNIT entries under RESI_FLAT, NON_RESI_FLAT and IND_FLAT.
' readBuildingDetails writes one row per FLOOR with its unit areas summed, while
' readOccupationDetails writes one row per UNIT plus one row for each floor whose name mentions
' parking. In both methods a PWORK is read only if the NO_OF_PWORK value seen before it is above
' zero, and the row count is handed back through the ByRef argument.
Option Strict On
Option Explicit On
Imports System.Data.OleDb

Imports System.Data.OracleClient

Partial Public Class clsXML

    ''' <summary>
    ''' Builds one rsBuildingFloorDetails row per FLOOR element. The row holds that floor's summed
    ''' unit areas and the floor-level values copied from its children. The table is prepared by
    ''' CreateRecordSetForFloorDetails before the walk starts. pvBldgCount receives the number of
    ''' rows written, not the number of BUILDING elements.
    ''' </summary>
    Public Function readBuildingDetails(ByVal psNodeName As String, ByRef pvBldgCount As Object) As System.Data.DataSet
        'PURPOSE : read the details of PBuildingStruc Node

        CreateRecordSetForFloorDetails()
        Dim nBuildingCnt As Integer = 0
        Dim myDataSet As DataSet
        Dim objRow As DataRow
        objRow = Nothing

        ' These per-floor accumulators are declared once but set back to zero at the start of
        ' every FLOOR, so each row reflects only its own floor's units.
        Dim totpropareaUnit As Double
        Dim totcarpetareaUnit As Double
        Dim totBuaareaUnit As Double
        Dim dblTotBalconyAreaFloor As Double
        Dim dblTotTerraceAreaFloor As Double
        Dim dblfloorslab As Double
        Dim dblfloorheight As Double
        Dim dblfloorstair As Double
        Dim dblfloorlift As Double
        Dim dblFloorExistBUA As Double
        ' Unlike the unit totals, these are copied straight from FLOOR child text rather than
        ' summed; a missing child leaves the value at zero.
        Dim dblFloor_BUA, dblFloorPermissibleFAR As Double
        ' Declared outside every loop, so the value read in one BUILDING stays in force for a
        ' later BUILDING that has no NO_OF_PWORK child of its own.
        Dim intNO_OF_PWORK As Integer

        Dim itemList3 As MSXML2.IXMLDOMNode
        Dim itemList4 As MSXML2.IXMLDOMNode
        Dim itemList5 As MSXML2.IXMLDOMNode
        Dim itemList6 As MSXML2.IXMLDOMNode

        Dim itemList2 As MSXML2.IXMLDOMNode

        'Get Parent Node
        Dim itemList1 As MSXML2.IXMLDOMNode = objXML.getElementsByTagName(psNodeName).item(0)

        Dim strFlatNo As String
        Dim strFloorName As String
        ' Starts empty and is only replaced by a non-blank PWORK attribute. A PWORK with a blank
        ' name therefore reuses the previous PWORK's name, even across buildings.
        Dim strBldgName As String = ""
        Dim strBldgNo As String
        Dim ProposeUse As String
        Dim ExistingUse As String
        'For each Child Node

        With rsBuildingFloorDetails
            ' itemList1 is the first element with the requested tag name. If the document has no
            ' such element, item(0) yields Nothing and reading childNodes fails. Children other
            ' than BUILDING are skipped.
            For Each itemList2 In itemList1.childNodes
                Dim mystr As String = UCase(itemList2.nodeName)
                Select Case mystr
                    Case "BUILDING"
                        ' Reads the first attribute by position. A BUILDING with no attributes
                        ' makes item(0) return Nothing, so reading .text throws.
                        strBldgNo = itemList2.attributes.item(0).text

                        For Each itemList3 In itemList2.childNodes

                            Select Case UCase(itemList3.nodeName)
                                Case "NO_OF_PWORK"
                                    ' Val reads the leading number and returns 0 for blank or
                                    ' non-numeric text. For example, "3" gives 3 and "" gives 0,
                                    ' and 0 makes every following PWORK in this building be
                                    ' skipped.
                                    intNO_OF_PWORK = CInt(Val(itemList3.text))
                                Case "PWORK"
                                    ' The check uses whatever count was read before this PWORK in
                                    ' document order. A PWORK that appears ahead of its
                                    ' NO_OF_PWORK sibling sees the earlier value, which is 0 on
                                    ' the first building.
                                    If intNO_OF_PWORK > 0 Then

                                        ' The first attribute of PWORK supplies the value written
                                        ' to the BUILDINGNO column of every floor row under it.
                                        If Trim(itemList3.attributes.item(0).text) <> "" Then
                                            strBldgName = itemList3.attributes.item(0).text
                                        End If
                                        For Each itemList4 In itemList3.childNodes
                                            Dim dimension As String = UCase(itemList4.nodeName)
                                            Select Case dimension

                                                Case "PWORKNAME"
                                                    strFlatNo = itemList4.text
                                                Case "FLOOR"
                                                    ' Resetting here, rather than when a row is written,
                                                    ' ensures a FLOOR with no unit groups still produces
                                                    ' a row of zero areas.
                                                    totpropareaUnit = 0
                                                    totcarpetareaUnit = 0
                                                    totBuaareaUnit = 0
                                                    dblTotBalconyAreaFloor = 0
                                                    dblTotTerraceAreaFloor = 0
                                                    dblfloorslab = 0
                                                    dblfloorheight = 0
                                                    dblfloorstair = 0
                                                    dblfloorlift = 0
                                                    dblFloor_BUA = 0
                                                    dblFloorPermissibleFAR = 0
                                                    dblFloorExistBUA = 0
                                                    ProposeUse = ""
                                                    ExistingUse = ""

                                                    For Each itemList5 In itemList4.childNodes
                                                        Select Case UCase(itemList5.nodeName)

                                                            Case "NAME"
                                                                ' strFloorName is not cleared per floor. A FLOOR
                                                                ' without a NAME child is written with the previous
                                                                ' floor's name.
                                                                strFloorName = itemList5.text
                                                            Case "RESI_FLAT"
                                                                For Each itemList6 In itemList5.childNodes
                                                                    Select Case UCase(itemList6.nodeName)
                                                                        Case "UNIT"
                                                                            ' Unit attributes are read by position: index 1 is
                                                                            ' proposed area, 2 carpet, 3 built-up, 4 balcony, so
                                                                            ' attribute order in the XML decides which total
                                                                            ' each value feeds. For example, two units with
                                                                            ' index-1 values "50" and "45.5" give TOTALPROPAREA
                                                                            ' 95.5. A non-numeric value adds 0 through Val
                                                                            ' instead of failing.
                                                                            totpropareaUnit = totpropareaUnit + (Val(itemList6.attributes.item(1).text))
                                                                            totcarpetareaUnit = totcarpetareaUnit + (Val(itemList6.attributes.item(2).text))
                                                                            totBuaareaUnit = totBuaareaUnit + Val(itemList6.attributes.item(3).text)
                                                                            dblTotBalconyAreaFloor = dblTotBalconyAreaFloor + (Val(itemList6.attributes.item(4).text))
                                                                            ' Set to zero for every unit, so TotalTerraceArea is
                                                                            ' written as 0 for every floor.
                                                                            dblTotTerraceAreaFloor = CDbl(0)
                                                                    End Select
                                                                Next
                                                            ' Same positional sums as RESI_FLAT, so residential,
                                                            ' non-residential and individual units on one floor
                                                            ' all add into the same totals.
                                                            Case "NON_RESI_FLAT"
                                                                For Each itemList6 In itemList5.childNodes
                                                                    Select Case UCase(itemList6.nodeName)
                                                                        Case "UNIT"
                                                                            totpropareaUnit = totpropareaUnit + (Val(itemList6.attributes.item(1).text))
                                                                            totcarpetareaUnit = totcarpetareaUnit + (Val(itemList6.attributes.item(2).text))
                                                                            totBuaareaUnit = totBuaareaUnit + Val(itemList6.attributes.item(3).text)
                                                                            dblTotBalconyAreaFloor = dblTotBalconyAreaFloor + (Val(itemList6.attributes.item(4).text))
                                                                            dblTotTerraceAreaFloor = CDbl(0)
                                                                    End Select
                                                                Next
                                                            ' Same positional sums again, adding to the running
                                                            ' totals for this floor.
                                                            Case "IND_FLAT"
                                                                For Each itemList6 In itemList5.childNodes
                                                                    Select Case UCase(itemList6.nodeName)
                                                                        Case "UNIT"
                                                                            totpropareaUnit = totpropareaUnit + (Val(itemList6.attributes.item(1).text))
                                                                            totcarpetareaUnit = totcarpetareaUnit + (Val(itemList6.attributes.item(2).text))
                                                                            totBuaareaUnit = totBuaareaUnit + Val(itemList6.attributes.item(3).text)
                                                                            dblTotBalconyAreaFloor = dblTotBalconyAreaFloor + (Val(itemList6.attributes.item(4).text))
                                                                            dblTotTerraceAreaFloor = CDbl(0)
                                                                    End Select
                                                                Next

                                                            Case "SLAB"
                                                                ' CDbl, unlike Val above, throws
                                                                ' InvalidCastException on blank or non-numeric text.
                                                                ' An empty SLAB or height element therefore stops
                                                                ' the whole read.
                                                                dblfloorslab = CDbl(itemList5.text)
                                                            Case "FLOORHEIGHT"

                                                                dblfloorheight = CDbl(itemList5.text)
                                                            Case "FLOORLIFTAREA"

                                                                dblfloorlift = CDbl(itemList5.text)

                                                            Case "FLOORSTAIRAREA"
                                                                dblfloorstair = CDbl(itemList5.text)
                                                            Case "FLOOR_FAR"
                                                                ' The permissible FAR value is written to the TotFSI
                                                                ' column.
                                                                dblFloorPermissibleFAR = CDbl(itemList5.text)
                                                            Case "FLOOR_BUA"
                                                                dblFloor_BUA = CDbl(itemList5.text)
                                                            Case "FLOOR_EXIST_BUA"
                                                                dblFloorExistBUA = CDbl(itemList5.text)
                                                            Case "PROPOSEDUSE"
                                                                ProposeUse = itemList5.text
                                                            Case "EXISTINGUSE"
                                                                ExistingUse = itemList5.text
                                                            ' Unknown FLOOR children are ignored, so extra
                                                            ' elements in the XML do not affect the totals.
                                                            Case Else
                                                                ' Other children of a FLOOR are not used.
                                                        End Select
                                                    Next
                                                    ' The row is built only after all children of the
                                                    ' FLOOR are read. The order of SLAB, NAME, unit
                                                    ' groups and the rest inside a FLOOR therefore does
                                                    ' not change the row.
                                                    objRow = .NewRow()
                                                    objRow.BeginEdit()
                                                    objRow("BUILDINGNO") = strBldgName
                                                    objRow("FLOORNAME") = strFloorName
                                                    objRow("TOTALPROPAREA") = totpropareaUnit
                                                    objRow("TOTALCARPETAREA") = totcarpetareaUnit
                                                    objRow("TOTALBUAAREA") = totBuaareaUnit
                                                    objRow("TOTALBALCONYAREA") = dblTotBalconyAreaFloor
                                                    objRow("TotalTerraceArea") = dblTotTerraceAreaFloor
                                                    objRow("TotalFloorHeight") = dblfloorheight
                                                    objRow("TotalSlab") = dblfloorslab
                                                    objRow("TotalStair") = dblfloorstair
                                                    objRow("TotalLift") = dblfloorlift
                                                    objRow("TotBUA") = dblFloor_BUA
                                                    objRow("TotFSI") = dblFloorPermissibleFAR
                                                    objRow("FLOOR_EXIST_BUA") = dblFloorExistBUA
                                                    objRow("PROPOSEDUSE") = ProposeUse
                                                    objRow("EXISTINGUSE") = ExistingUse
                                                    ' rsBuildingFloorDetails is the same table as the
                                                    ' With target, so this is equivalent to .Rows.Add.
                                                    rsBuildingFloorDetails.Rows.Add(objRow)
                                                    ' AcceptChanges ends the edit opened by BeginEdit
                                                    ' and marks the row Unchanged. A later GetChanges on
                                                    ' this table will not report these rows as added.
                                                    objRow.AcceptChanges()
                                            End Select
                                        Next

                                    End If
                            End Select

                        Next
                End Select
            Next
        End With

        ' Counts floor rows across every building read.
        pvBldgCount = rsBuildingFloorDetails.Rows.Count
        ' The table name set here is how callers find the table in the returned DataSet.
        rsBuildingFloorDetails.TableName = "BUILDINGFLOORDETAILS"
        myDataSet = New DataSet()
        ' A DataTable can belong to only one DataSet, so Tables.Add throws if rsOccupationDetails
        ' or rsBuildingFloorDetails is still attached to an earlier DataSet.
        myDataSet.Tables.Add(rsBuildingFloorDetails)
        Return myDataSet

    End Function

    ''' <summary>
    ''' Builds rsOccupationDetails with one row per UNIT, keeping each unit's raw attribute values
    ''' rather than summing them. It also adds an all-zero placeholder row for each floor whose name
    ''' contains "PARKING". The table is prepared by CreateRecordSet before the walk. pvBldgCount
    ''' receives the total row count, placeholders included.
    ''' </summary>
    Public Function readOccupationDetails(ByVal psNodeName As String, ByRef pvBldgCount As Object) As System.Data.DataSet
        'PURPOSE : read the details of PBuildingStruc Node

        CreateRecordSet()
        Dim nBuildingCnt As Integer = 0
        ' Starts at 0 and persists across buildings. A building with no NO_OF_PWORK, or a blank
        ' one, inherits the previous building's count.
        Dim intPWorkCnt As Integer = 0
        Dim myDataSet As DataSet
        Dim objRow As DataRow
        objRow = Nothing

        Dim itemList2 As MSXML2.IXMLDOMNode
        Dim itemList4 As MSXML2.IXMLDOMNode

        'Get Parent Node
        Dim itemList1 As MSXML2.IXMLDOMNode = objXML.getElementsByTagName(psNodeName).item(0)

        Dim strFlatNo As String
        Dim strFloorName As String
        Dim strBldgNo As String

        'For each Child Node

        With rsOccupationDetails
            ' The same parent lookup as readBuildingDetails: only the first element with the
            ' requested tag name is read, and only its BUILDING children matter.
            For Each itemList2 In itemList1.childNodes

                Dim mystr As String = UCase(itemList2.nodeName)
                Select Case mystr
                    Case "BUILDING"
                        ' Unlike the floor method, the building's first attribute, not the PWORK
                        ' name, is what goes into the BUILDNAME column here.
                        strBldgNo = itemList2.attributes.item(0).text

                        For Each itemList3 As MSXML2.IXMLDOMNode In itemList2.childNodes

                            Select Case UCase(itemList3.nodeName)
                                Case "NO_OF_PWORK"
                                    ' Blank text leaves the earlier count untouched instead of
                                    ' resetting it. Val still turns non-numeric text into 0, which
                                    ' disables the PWORKs that follow.
                                    If Trim(itemList3.text) <> "" Then
                                        intPWorkCnt = CInt(Val(itemList3.text))
                                    End If

                                Case "PWORK"
                                    If intPWorkCnt > 0 Then

                                        For Each itemList4 In itemList3.childNodes
                                            Dim dimension As String = UCase(itemList4.nodeName)
                                            Select Case dimension

                                                Case "PWORKNAME"
                                                    ' PWORKNAME must come before the FLOOR elements of
                                                    ' its PWORK. Rows take whatever strFlatNo holds when
                                                    ' they are created, which for the first PWORK may be
                                                    ' nothing.
                                                    strFlatNo = itemList4.text
                                                Case "FLOOR"


                                                    For Each itemList5 As MSXML2.IXMLDOMNode In itemList4.childNodes
                                                        Select Case UCase(itemList5.nodeName)

                                                            Case "NAME"
                                                                strFloorName = itemList5.text
                                                                ' InStr on the upper-cased name makes the match
                                                                ' case-insensitive. For example, "Stilt Parking" and
                                                                ' "PARKING-2" both match. The placeholder is written
                                                                ' as soon as NAME is seen, before any units of that
                                                                ' floor.
                                                                If InStr(UCase(strFloorName), "PARKING") > 0 Then
                                                                    objRow = .NewRow()
                                                                    objRow.BeginEdit()
                                                                    objRow("NAME") = strFlatNo
                                                                    objRow("BUILDNAME") = strBldgNo
                                                                    objRow("FLOORNAME") = strFloorName
                                                                    ' Placeholder rows carry an empty unit number, zero
                                                                    ' areas and TYPE "0", so they can be told apart from
                                                                    ' unit rows by these values.
                                                                    objRow("NO") = ""
                                                                    objRow("NETPROPAREA") = 0
                                                                    objRow("CARPET_AREA") = 0
                                                                    objRow("BUA") = 0
                                                                    objRow("BalconyArea") = 0
                                                                    objRow("TerraceArea") = 0
                                                                    objRow("TYPE") = ("0")
                                                                    .Rows.Add(objRow)
                                                                    objRow.AcceptChanges()
                                                                End If
                                                            ' Each unit row takes the floor name current at this
                                                            ' moment. If a flat group comes before its floor's
                                                            ' NAME element, its rows get the previous floor's
                                                            ' name.
                                                            Case "RESI_FLAT"
                                                                For Each itemList6 As MSXML2.IXMLDOMNode In itemList5.childNodes
                                                                    Select Case UCase(itemList6.nodeName)
                                                                        Case "UNIT"
                                                                            objRow = .NewRow()
                                                                            objRow.BeginEdit()
                                                                            objRow("NAME") = strFlatNo
                                                                            objRow("BUILDNAME") = strBldgNo
                                                                            objRow("FLOORNAME") = strFloorName
                                                                            ' Attribute text is assigned as-is, without Val, so
                                                                            ' any conversion to a numeric column happens in the
                                                                            ' DataRow assignment. Non-numeric text there fails
                                                                            ' instead of becoming 0.
                                                                            objRow("NO") = itemList6.attributes.item(0).text
                                                                            objRow("NETPROPAREA") = itemList6.attributes.item(1).text
                                                                            objRow("CARPET_AREA") = itemList6.attributes.item(2).text
                                                                            objRow("BUA") = itemList6.attributes.item(3).text
                                                                            objRow("BalconyArea") = itemList6.attributes.item(4).text
                                                                            ' TerraceArea is fixed at 0 for every unit row,
                                                                            ' matching the floor totals in readBuildingDetails.
                                                                            objRow("TerraceArea") = 0
                                                                            ' The sixth attribute supplies TYPE. A UNIT with
                                                                            ' fewer than six attributes makes item(5) return
                                                                            ' Nothing and the read throws.
                                                                            objRow("TYPE") = itemList6.attributes.item(5).text
                                                                            .Rows.Add(objRow)
                                                                            objRow.AcceptChanges()

                                                                    End Select
                                                                Next
                                                            ' Same row layout as RESI_FLAT, with all six
                                                            ' attributes read by the same positions.
                                                            Case "NON_RESI_FLAT"
                                                                For Each itemList6 As MSXML2.IXMLDOMNode In itemList5.childNodes
                                                                    Select Case UCase(itemList6.nodeName)
                                                                        Case "UNIT"
                                                                            objRow = .NewRow()
                                                                            objRow.BeginEdit()
                                                                            objRow("NAME") = strFlatNo
                                                                            objRow("BUILDNAME") = strBldgNo
                                                                            objRow("FLOORNAME") = strFloorName
                                                                            objRow("NO") = itemList6.attributes.item(0).text
                                                                            objRow("NETPROPAREA") = itemList6.attributes.item(1).text
                                                                            objRow("CARPET_AREA") = itemList6.attributes.item(2).text
                                                                            objRow("BUA") = itemList6.attributes.item(3).text
                                                                            objRow("BalconyArea") = itemList6.attributes.item(4).text
                                                                            objRow("TerraceArea") = 0
                                                                            objRow("TYPE") = itemList6.attributes.item(5).text
                                                                            .Rows.Add(objRow)
                                                                            objRow.AcceptChanges()

                                                                    End Select
                                                                Next
                                                            ' Same row layout again. Units from all three groups
                                                            ' land in one table, told apart only by their TYPE
                                                            ' attribute value.
                                                            Case "IND_FLAT"
                                                                For Each itemList6 As MSXML2.IXMLDOMNode In itemList5.childNodes
                                                                    Select Case UCase(itemList6.nodeName)
                                                                        Case "UNIT"
                                                                            objRow = .NewRow()
                                                                            objRow.BeginEdit()
                                                                            objRow("NAME") = strFlatNo
                                                                            objRow("BUILDNAME") = strBldgNo
                                                                            objRow("FLOORNAME") = strFloorName
                                                                            objRow("NO") = itemList6.attributes.item(0).text
                                                                            objRow("NETPROPAREA") = itemList6.attributes.item(1).text
                                                                            objRow("CARPET_AREA") = itemList6.attributes.item(2).text
                                                                            objRow("BUA") = itemList6.attributes.item(3).text
                                                                            objRow("BalconyArea") = itemList6.attributes.item(4).text
                                                                            objRow("TerraceArea") = 0
                                                                            objRow("TYPE") = itemList6.attributes.item(5).text
                                                                            .Rows.Add(objRow)
                                                                            ' AcceptChanges closes the BeginEdit and leaves the
                                                                            ' row Unchanged, as in the floor method.
                                                                            objRow.AcceptChanges()

                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                            End Select
                                        Next

                                    End If
                            End Select

                        Next
                End Select
            Next
        End With

        ' The count includes parking placeholder rows. For example, one parking floor and two
        ' floors of three units each give 7.
        pvBldgCount = rsOccupationDetails.Rows.Count
        rsOccupationDetails.TableName = "OCCUPATIONDETAILS"
        myDataSet = New DataSet()
        ' The table is handed over inside a fresh DataSet under the name OCCUPATIONDETAILS set
        ' just above.
        myDataSet.Tables.Add(rsOccupationDetails)
        Return myDataSet

    End Function

End Class
