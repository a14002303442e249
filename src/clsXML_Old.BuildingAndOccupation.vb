' Reads a building-and-floor XML tree held in the class's objXML document and flattens it into
' ADO.NET DataTables, each returned alone in a new DataSet. Each reader first calls a table-setup
' routine, then walks the named root element's BUILDING children. readBuildingDetails writes one
' summary row per FLOOR with summed unit areas. The two occupation readers write one row per UNIT
' plus a zero-area row per parking floor. Tag names are compared after UCase, and unit attributes
' are read by position, so attribute order in the XML matters. Each reader also returns its row
' count through the ByRef argument.
Imports VB = Microsoft.VisualBasic

Imports MSXML2
Imports System.Data

Partial Public Class clsXML_Old

    ''' <summary>
    ''' Builds one BUILDINGFLOORDETAILS row per FLOOR. The path is root &gt; BUILDING &gt; PWORK
    ''' &gt; FLOOR, and PWORK elements count only once a non-zero NO_OF_PWORK has been seen. Unit
    ''' areas under the three flat groups are summed, and floor-level values are copied from their
    ''' own elements. pvBldgCount receives the number of floor rows.
    ''' </summary>
    Public Function readBuildingDetails(ByVal psNodeName As String, ByRef pvBldgCount As Object) As DataSet
        Dim strBldgNo As String
        Dim lngCount As Integer = 0
        Dim strBldgName As String
        Dim strFloorName As String
        Dim strTypeName As String
        Dim dblTotalProp, dblTotalCarpet, dblTotalTerrace, dblTotalBUA, dblTotalBalcony As Double
        ' Starts at 0 and is never reset between buildings. A NO_OF_PWORK value from one building
        ' keeps gating PWORK elements in later buildings until another NO_OF_PWORK changes it.
        Dim intTypeCount As Integer
        Dim dblFloorAreaFAR As Double = 0
        Dim dblFLoorAreaBUA As Double = 0
        Dim dblFloorAreaFSI As Double = 0
        Dim dblTotalSlab, dblTotalStair, dblTotalLift As Double

        Dim objMainNode, objSetupNode, objChildNode, objGeneralNode, objGrandChildNode As MSXML2.IXMLDOMNode
        Dim drData As DataRow
        Dim objXMLNodeList As MSXML2.IXMLDOMNode
        Dim strNodeAttribute As String
        Dim rsDataTable As DataTable

        ' Sets up rsBuildingFloorDetails, which must already have every column name assigned
        ' below. Otherwise drData.Item throws when the first floor row is written.
        CreateRecordSetForFloorDetails()

        ' Only the first element with this tag is read. It must exist, because its childNodes are
        ' walked at once.
        objMainNode = objXML.getElementsByTagName(psNodeName)(0)

        drData = Nothing

        ' rsDataTable is just a second reference to rsBuildingFloorDetails, so NewRow here and
        ' Rows.Add on the field act on the same table.
        rsDataTable = rsBuildingFloorDetails

        For Each objSetupNode In objMainNode.childNodes
            ' UCase makes tag matching case-insensitive: "Building", "building" and "BUILDING" all
            ' match.
            strNodeAttribute = UCase(objSetupNode.nodeName)
            If strNodeAttribute = "BUILDING" Then
                ' Takes the first attribute by position, whatever its name.
                strBldgName = objSetupNode.attributes(0).text

                For Each objChildNode In objSetupNode.childNodes
                    strNodeAttribute = UCase(objChildNode.nodeName)

                    If strNodeAttribute = "NO_OF_PWORK" Then
                        ' Val reads leading digits and gives 0 for empty or non-numeric text. For
                        ' example "3" gives 3, "2 types" gives 2 and "" gives 0, and 0 disables
                        ' the PWORK branch below.
                        intTypeCount = Val(objChildNode.text)
                    ElseIf strNodeAttribute = "PWORK" Then
                        If intTypeCount > 0 Then
                            ' A blank or whitespace-only first attribute keeps the previous
                            ' PWORK's building number. Floors under it are then labelled with that
                            ' earlier number.
                            If Trim(objChildNode.attributes(0).text) <> "" Then
                                strBldgNo = objChildNode.attributes(0).text
                            End If
                            For Each objGeneralNode In objChildNode.childNodes
                                strNodeAttribute = UCase(objGeneralNode.nodeName)
                                If strNodeAttribute = "PWORKNAME" Then
                                    strTypeName = objGeneralNode.text
                                ElseIf strNodeAttribute = "FLOOR" Then

                                    ' Every per-floor total and floor value is reset here, so
                                    ' nothing from the previous FLOOR leaks into this row.
                                    ' strFloorName is not reset, so a FLOOR with no NAME child
                                    ' reuses the last name seen.
                                    dblTotalProp = 0
                                    dblTotalCarpet = 0
                                    dblTotalBUA = 0
                                    dblTotalBalcony = 0
                                    dblTotalTerrace = 0
                                    dblFloorAreaFAR = 0
                                    dblFLoorAreaBUA = 0
                                    dblFloorAreaFSI = 0
                                    dblTotalSlab = 0
                                    dblTotalLift = 0
                                    dblTotalStair = 0
                                    ' The row is written only after this loop ends, so NAME, the
                                    ' flat groups and the area elements may appear in any order
                                    ' inside FLOOR.
                                    For Each objGrandChildNode In objGeneralNode.childNodes
                                        strNodeAttribute = UCase(objGrandChildNode.nodeName)
                                        If strNodeAttribute = "NAME" Then
                                            strFloorName = objGrandChildNode.text
                                        ElseIf strNodeAttribute = "RESI_FLAT" Then
                                            For Each objXMLNodeList In objGrandChildNode.childNodes
                                                strNodeAttribute = UCase(objXMLNodeList.nodeName)
                                                If strNodeAttribute = "UNIT" Then
                                                    ' Attributes are positional: index 0 is skipped, and
                                                    ' 1 to 4 are summed as property, carpet, BUA and
                                                    ' balcony area. Two UNITs with attribute 1 of "50.5"
                                                    ' and "40" give TOTALPROPAREA 90.5. A UNIT with
                                                    ' fewer than five attributes fails on the missing
                                                    ' index.
                                                    dblTotalProp += CDbl(Val(objXMLNodeList.attributes(1).text))
                                                    dblTotalCarpet += CDbl(Val(objXMLNodeList.attributes(2).text))
                                                    dblTotalBUA += CDbl(Val(objXMLNodeList.attributes(3).text))
                                                    dblTotalBalcony += CDbl(Val(objXMLNodeList.attributes(4).text))
                                                    ' Terrace area is forced to 0 for every unit, so
                                                    ' TotalTerraceArea is always 0.
                                                    dblTotalTerrace = 0
                                                End If
                                            Next
                                        ElseIf strNodeAttribute = "NON_RESI_FLAT" Then
                                            For Each objXMLNodeList In objGrandChildNode.childNodes
                                                strNodeAttribute = UCase(objXMLNodeList.nodeName)
                                                If strNodeAttribute = "UNIT" Then
                                                    ' Val already returns Double, so these sums behave
                                                    ' the same as the CDbl(Val(...)) form in the
                                                    ' RESI_FLAT branch. Non-numeric text adds 0.
                                                    dblTotalProp += Val(objXMLNodeList.attributes(1).text)
                                                    dblTotalCarpet += Val(objXMLNodeList.attributes(2).text)
                                                    dblTotalBUA += Val(objXMLNodeList.attributes(3).text)
                                                    dblTotalBalcony += Val(objXMLNodeList.attributes(4).text)
                                                    dblTotalTerrace = 0
                                                End If
                                            Next
                                        ElseIf strNodeAttribute = "IND_FLAT" Then
                                            For Each objXMLNodeList In objGrandChildNode.childNodes
                                                strNodeAttribute = UCase(objXMLNodeList.nodeName)
                                                If strNodeAttribute = "UNIT" Then
                                                    dblTotalProp += Val(objXMLNodeList.attributes(1).text)
                                                    dblTotalCarpet += Val(objXMLNodeList.attributes(2).text)
                                                    dblTotalBUA += Val(objXMLNodeList.attributes(3).text)
                                                    dblTotalBalcony += Val(objXMLNodeList.attributes(4).text)
                                                    dblTotalTerrace = 0
                                                End If
                                            Next
                                        ElseIf strNodeAttribute = "SLAB" Then
                                            ' Unlike Val, CDbl throws on empty or non-numeric
                                            ' text, so these floor elements must hold a number. If
                                            ' an element appears twice, the later one wins.
                                            dblTotalSlab = CDbl(objGrandChildNode.text)
                                        ElseIf strNodeAttribute = "FLOORHEIGHT" Then
                                            ' The FLOORHEIGHT value lands in this variable, which
                                            ' is written to the TotalFloorHeight column.
                                            dblFloorAreaFAR = CDbl(objGrandChildNode.text)
                                        ElseIf strNodeAttribute = "FLOORLIFTAREA" Then
                                            dblTotalLift = CDbl(objGrandChildNode.text)
                                        ElseIf strNodeAttribute = "FLOORSTAIRAREA" Then
                                            dblTotalStair = CDbl(objGrandChildNode.text)
                                        ElseIf strNodeAttribute = "FLOOR_FAR" Then
                                            ' FLOOR_FAR feeds the TotFSI column and FLOOR_BUA
                                            ' feeds TotBUA, per the row mapping below.
                                            dblFloorAreaFSI = CDbl(objGrandChildNode.text)
                                        ElseIf strNodeAttribute = "FLOOR_BUA" Then
                                            dblFLoorAreaBUA = CDbl(objGrandChildNode.text)
                                        End If
                                    Next

                                    ' One row is written per FLOOR even when it has no units. Such
                                    ' a floor gets zero area totals plus whatever floor-level
                                    ' values it had.
                                    drData = rsDataTable.NewRow()
                                    drData.BeginEdit()
                                    ' strBldgNo is the last non-blank PWORK first attribute. The
                                    ' building element's own attribute is not written to this row.
                                    drData.Item("BUILDINGNO") = strBldgNo
                                    drData.Item("FLOORNAME") = strFloorName
                                    drData.Item("TOTALPROPAREA") = dblTotalProp
                                    drData.Item("TOTALCARPETAREA") = dblTotalCarpet
                                    drData.Item("TOTALBUAAREA") = dblTotalBUA
                                    drData.Item("TOTALBALCONYAREA") = dblTotalBalcony
                                    drData.Item("TotalTerraceArea") = dblTotalTerrace
                                    drData.Item("TotalFloorHeight") = dblFloorAreaFAR
                                    drData.Item("TotalSlab") = dblTotalSlab
                                    drData.Item("TotalStair") = dblTotalStair
                                    drData.Item("TotalLift") = dblTotalLift
                                    drData.Item("TotBUA") = dblFLoorAreaBUA
                                    drData.Item("TotFSI") = dblFloorAreaFSI

                                    ' A DataRow can only be added to the table that created it,
                                    ' which holds here because rsDataTable and
                                    ' rsBuildingFloorDetails are the same table.
                                    rsBuildingFloorDetails.Rows.Add(drData)
                                    ' AcceptChanges ends the open edit and marks the row
                                    ' Unchanged. Change tracking on the returned table therefore
                                    ' sees no pending inserts.
                                    drData.AcceptChanges()
                                End If
                            Next

                        End If
                    End If
                Next
            End If
        Next
        ' Clears only the local alias. The rows stay in the rsBuildingFloorDetails field that is
        ' returned below.
        rsDataTable = Nothing

        ' This is the count of floor rows across all buildings, not of buildings. For example, two
        ' buildings with three floors each give 6.
        pvBldgCount = rsBuildingFloorDetails.Rows.Count

        ' Callers can look the table up by this name in the returned DataSet.
        rsBuildingFloorDetails.TableName = "BUILDINGFLOORDETAILS"
        Dim returnValue As Data.DataSet = New DataSet()
        ' A DataTable can belong to only one DataSet. This works only while rsBuildingFloorDetails
        ' has not already been added to another set, such as one returned by an earlier call.
        returnValue.Tables.Add(rsBuildingFloorDetails)
        Return returnValue
    End Function

    ''' <summary>
    ''' Builds one OCCUPATIONDETAILS row per UNIT, plus a placeholder row for each floor whose name
    ''' contains "PARKING". It walks root &gt; BUILDING &gt; PWORK &gt; FLOOR, with PWORK gated by
    ''' NO_OF_PWORK as in readBuildingDetails. Each row carries the PWORKNAME, the building name and
    ''' the current floor name.
    ''' </summary>
    Public Function readOccupationDetails(ByVal psNodeName As String, ByRef pvBldgCount As Object) As DataSet
        Dim strBldgNo As String
        Dim lngCount As Integer = 0
        Dim strBldgName As String
        Dim strFloorName As String
        Dim strNo As String
        ' Persists across buildings like intTypeCount in readBuildingDetails, so one building's
        ' count keeps gating PWORKs in the next.
        Dim lngTypeCount As Integer = 0
        Dim strTypeName As String
        Dim objMainNode, objSetupNode, objChildNode, objGeneralNode, objGrandChildNode As MSXML2.IXMLDOMNode
        Dim drData As DataRow
        Dim objXMLNodeList As MSXML2.IXMLDOMNode
        Dim strNodeAttribute As String
        Dim rsDataTable As DataTable

        ' Sets up rsOccupationDetails with the columns written below. The LORRETOR reader uses the
        ' same setup and table.
        CreateRecordSet()

        objMainNode = objXML.getElementsByTagName(psNodeName)(0)

        drData = Nothing

        rsDataTable = rsOccupationDetails

        For Each objSetupNode In objMainNode.childNodes
            strNodeAttribute = UCase(objSetupNode.nodeName)
            If strNodeAttribute = "BUILDING" Then
                strBldgName = objSetupNode.attributes(0).text

                For Each objChildNode In objSetupNode.childNodes
                    strNodeAttribute = UCase(objChildNode.nodeName)

                    If strNodeAttribute = "NO_OF_PWORK" Then
                        ' A blank NO_OF_PWORK leaves the previous count in place instead of
                        ' resetting it to 0.
                        If Trim(objChildNode.text) <> "" Then
                            lngTypeCount = Val(objChildNode.text)
                        End If
                    ElseIf strNodeAttribute = "PWORK" Then
                        If lngTypeCount > 0 Then
                            For Each objGeneralNode In objChildNode.childNodes
                                strNodeAttribute = UCase(objGeneralNode.nodeName)
                                If strNodeAttribute = "PWORKNAME" Then
                                    ' The type name is read in child order, so PWORKNAME must come
                                    ' before the FLOOR elements it should label. Otherwise they
                                    ' get the previous PWORK's name.
                                    strTypeName = objGeneralNode.text
                                ElseIf strNodeAttribute = "FLOOR" Then
                                    For Each objGrandChildNode In objGeneralNode.childNodes
                                        strNodeAttribute = UCase(objGrandChildNode.nodeName)
                                        If strNodeAttribute = "NAME" Then
                                            strFloorName = objGrandChildNode.text
                                            ' The match is a case-insensitive substring test.
                                            ' "Stilt Parking" and "PARKING-1" both qualify, and
                                            ' such a floor gets a row with no unit number and zero
                                            ' areas.
                                            If InStr(UCase(strFloorName), "PARKING") > 0 Then
                                                drData = rsDataTable.NewRow()
                                                drData.BeginEdit()
                                                drData.Item("NAME") = strTypeName
                                                drData.Item("BUILDNAME") = strBldgName
                                                drData.Item("FLOORNAME") = strFloorName
                                                drData.Item("NO") = ""
                                                drData.Item("NETPROPAREA") = 0
                                                drData.Item("CARPET_AREA") = 0
                                                drData.Item("BUA") = 0
                                                drData.Item("BalconyArea") = 0
                                                drData.Item("TerraceArea") = 0
                                                ' TYPE is set to the string "0" on placeholder rows,
                                                ' which marks them apart from unit rows that take
                                                ' TYPE from the XML.
                                                drData.Item("TYPE") = "0"
                                                rsDataTable.Rows.Add(drData)
                                                drData.AcceptChanges()
                                            End If
                                        ElseIf strNodeAttribute = "RESI_FLAT" Then
                                            ' Each UNIT becomes its own row, labelled with the
                                            ' floor name seen so far. NAME must come before the
                                            ' flat groups in a FLOOR, or units get the previous
                                            ' floor's name.
                                            For Each objXMLNodeList In objGrandChildNode.childNodes
                                                strNodeAttribute = UCase(objXMLNodeList.nodeName)
                                                If strNodeAttribute = "UNIT" Then
                                                    drData = rsDataTable.NewRow()
                                                    drData.BeginEdit()
                                                    drData.Item("NAME") = strTypeName
                                                    drData.Item("BUILDNAME") = strBldgName
                                                    drData.Item("FLOORNAME") = strFloorName
                                                    ' Six positional attributes are needed. Index 0 is
                                                    ' the unit number, 1 to 4 are the areas and 5 is the
                                                    ' type, and a UNIT with fewer throws at the first
                                                    ' missing index.
                                                    drData.Item("NO") = objXMLNodeList.attributes(0).text
                                                    ' Area values are assigned as attribute text, so
                                                    ' conversion is left to each column's DataType. Text
                                                    ' that cannot convert to that type makes the
                                                    ' assignment throw.
                                                    drData.Item("NETPROPAREA") = objXMLNodeList.attributes(1).text
                                                    drData.Item("CARPET_AREA") = objXMLNodeList.attributes(2).text
                                                    drData.Item("BUA") = objXMLNodeList.attributes(3).text
                                                    drData.Item("BalconyArea") = objXMLNodeList.attributes(4).text
                                                    drData.Item("TerraceArea") = 0
                                                    drData.Item("TYPE") = objXMLNodeList.attributes(5).text
                                                    rsDataTable.Rows.Add(drData)
                                                    drData.AcceptChanges()
                                                End If
                                            Next
                                        ElseIf strNodeAttribute = "NON_RESI_FLAT" Then
                                            ' Same mapping as RESI_FLAT. The group name is not
                                            ' stored, so only the TYPE attribute tells the groups
                                            ' apart in the output.
                                            For Each objXMLNodeList In objGrandChildNode.childNodes
                                                strNodeAttribute = UCase(objXMLNodeList.nodeName)
                                                If strNodeAttribute = "UNIT" Then
                                                    drData = rsDataTable.NewRow()
                                                    drData.BeginEdit()
                                                    drData.Item("NAME") = strTypeName
                                                    drData.Item("BUILDNAME") = strBldgName
                                                    drData.Item("FLOORNAME") = strFloorName
                                                    drData.Item("NO") = objXMLNodeList.attributes(0).text
                                                    drData.Item("NETPROPAREA") = objXMLNodeList.attributes(1).text
                                                    drData.Item("CARPET_AREA") = objXMLNodeList.attributes(2).text
                                                    drData.Item("BUA") = objXMLNodeList.attributes(3).text
                                                    drData.Item("BalconyArea") = objXMLNodeList.attributes(4).text
                                                    drData.Item("TerraceArea") = 0
                                                    drData.Item("TYPE") = objXMLNodeList.attributes(5).text
                                                    rsDataTable.Rows.Add(drData)
                                                    drData.AcceptChanges()
                                                End If
                                            Next
                                        ElseIf strNodeAttribute = "IND_FLAT" Then
                                            ' Same mapping again for industrial units.
                                            For Each objXMLNodeList In objGrandChildNode.childNodes
                                                strNodeAttribute = UCase(objXMLNodeList.nodeName)
                                                If strNodeAttribute = "UNIT" Then
                                                    drData = rsDataTable.NewRow()
                                                    drData.BeginEdit()
                                                    drData.Item("NAME") = strTypeName
                                                    drData.Item("BUILDNAME") = strBldgName
                                                    drData.Item("FLOORNAME") = strFloorName
                                                    drData.Item("NO") = objXMLNodeList.attributes(0).text
                                                    drData.Item("NETPROPAREA") = objXMLNodeList.attributes(1).text
                                                    drData.Item("CARPET_AREA") = objXMLNodeList.attributes(2).text
                                                    drData.Item("BUA") = objXMLNodeList.attributes(3).text
                                                    drData.Item("BalconyArea") = objXMLNodeList.attributes(4).text
                                                    drData.Item("TerraceArea") = 0
                                                    drData.Item("TYPE") = objXMLNodeList.attributes(5).text
                                                    rsDataTable.Rows.Add(drData)
                                                    drData.AcceptChanges()
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            Next

                        End If
                    End If
                Next
            End If
        Next
        ' Clears the alias only. The rows remain in rsOccupationDetails.
        rsDataTable = Nothing

        ' The count includes parking placeholder rows. For example, one parking floor plus three
        ' units gives 4.
        pvBldgCount = rsOccupationDetails.Rows.Count

        ' Uses the same table name as readOccupationDetailsLORRETOR, so callers can read either
        ' result the same way.
        rsOccupationDetails.TableName = "OCCUPATIONDETAILS"
        Dim returnValue As Data.DataSet = New DataSet()
        ' rsOccupationDetails must not already belong to another DataSet, or Tables.Add fails.
        returnValue.Tables.Add(rsOccupationDetails)
        Return returnValue
    End Function

    ''' <summary>
    ''' Same output as readOccupationDetails but for a flatter tree, root &gt; BUILDING &gt; FLOOR,
    ''' with no PWORK layer and no NO_OF_PWORK gate. The NAME column gets the building name, because
    ''' there is no PWORKNAME to use.
    ''' </summary>
    Public Function readOccupationDetailsLORRETOR(ByVal psNodeName As String, ByRef pvBldgCount As Object) As DataSet
        Dim strBldgNo As String
        Dim lngCount As Integer = 0
        Dim strBldgName As String
        Dim strFloorName As String
        Dim strNo As String
        Dim lngTypeCount As Integer = 0
        Dim strTypeName As String
        Dim objMainNode, objSetupNode, objChildNode, objGeneralNode, objGrandChildNode As MSXML2.IXMLDOMNode
        Dim drData As DataRow
        Dim objXMLNodeList As MSXML2.IXMLDOMNode
        Dim strNodeAttribute As String
        Dim rsDataTable As DataTable

        CreateRecordSet()

        objMainNode = objXML.getElementsByTagName(psNodeName)(0)

        drData = Nothing

        rsDataTable = rsOccupationDetails

        For Each objSetupNode In objMainNode.childNodes
            strNodeAttribute = UCase(objSetupNode.nodeName)
            If strNodeAttribute = "BUILDING" Then
                ' The building's first attribute fills both NAME and BUILDNAME in every row for
                ' that building.
                strBldgName = objSetupNode.attributes(0).text

                For Each objChildNode In objSetupNode.childNodes
                    ' Only a typed alias of objChildNode. The loop below reads the same node.
                    Dim objXMLNode As MSXML2.IXMLDOMNode = objChildNode
                    strNodeAttribute = UCase(objXMLNode.nodeName)
                    ' Only FLOOR children of a building are processed, and any other child element
                    ' is ignored.
                    If strNodeAttribute = "FLOOR" Then
                        For Each objGeneralNode In objXMLNode.childNodes
                            strNodeAttribute = UCase(objGeneralNode.nodeName)
                            If strNodeAttribute = "NAME" Then
                                strFloorName = objGeneralNode.text
                                ' Same substring test as the PWORK-based reader. A floor named
                                ' "Basement Parking" adds one row with zero areas and TYPE "0".
                                If InStr(UCase(strFloorName), "PARKING") > 0 Then
                                    drData = rsDataTable.NewRow()
                                    drData.BeginEdit()
                                    drData.Item("NAME") = strBldgName
                                    drData.Item("BUILDNAME") = strBldgName
                                    drData.Item("FLOORNAME") = strFloorName
                                    drData.Item("NO") = ""
                                    drData.Item("NETPROPAREA") = 0
                                    drData.Item("CARPET_AREA") = 0
                                    drData.Item("BUA") = 0
                                    drData.Item("BalconyArea") = 0
                                    drData.Item("TerraceArea") = 0
                                    drData.Item("TYPE") = "0"
                                    rsDataTable.Rows.Add(drData)
                                    drData.AcceptChanges()
                                End If
                            ElseIf strNodeAttribute = "RESI_FLAT" Then
                                ' NAME must come before the flat groups inside a FLOOR, because
                                ' unit rows take whatever floor name was last read.
                                For Each objXMLNodeList In objGeneralNode.childNodes
                                    strNodeAttribute = UCase(objXMLNodeList.nodeName)
                                    If strNodeAttribute = "UNIT" Then
                                        drData = rsDataTable.NewRow()
                                        drData.BeginEdit()
                                        drData.Item("NAME") = strBldgName
                                        drData.Item("BUILDNAME") = strBldgName
                                        drData.Item("FLOORNAME") = strFloorName
                                        drData.Item("NO") = objXMLNodeList.attributes(0).text
                                        ' Text is stored as-is and converted by the column's
                                        ' DataType, as in the other occupation reader.
                                        drData.Item("NETPROPAREA") = objXMLNodeList.attributes(1).text
                                        drData.Item("CARPET_AREA") = objXMLNodeList.attributes(2).text
                                        drData.Item("BUA") = objXMLNodeList.attributes(3).text
                                        drData.Item("BalconyArea") = objXMLNodeList.attributes(4).text
                                        drData.Item("TerraceArea") = 0
                                        drData.Item("TYPE") = objXMLNodeList.attributes(5).text
                                        rsDataTable.Rows.Add(drData)
                                        drData.AcceptChanges()
                                    End If
                                Next
                            ElseIf strNodeAttribute = "NON_RESI_FLAT" Then
                                ' Same positional mapping as RESI_FLAT. Each UNIT needs at least
                                ' six attributes.
                                For Each objXMLNodeList In objGeneralNode.childNodes
                                    strNodeAttribute = UCase(objXMLNodeList.nodeName)
                                    If strNodeAttribute = "UNIT" Then
                                        drData = rsDataTable.NewRow()
                                        drData.BeginEdit()
                                        drData.Item("NAME") = strBldgName
                                        drData.Item("BUILDNAME") = strBldgName
                                        drData.Item("FLOORNAME") = strFloorName
                                        drData.Item("NO") = objXMLNodeList.attributes(0).text
                                        drData.Item("NETPROPAREA") = objXMLNodeList.attributes(1).text
                                        drData.Item("CARPET_AREA") = objXMLNodeList.attributes(2).text
                                        drData.Item("BUA") = objXMLNodeList.attributes(3).text
                                        drData.Item("BalconyArea") = objXMLNodeList.attributes(4).text
                                        drData.Item("TerraceArea") = 0
                                        drData.Item("TYPE") = objXMLNodeList.attributes(5).text
                                        rsDataTable.Rows.Add(drData)
                                        drData.AcceptChanges()
                                    End If
                                Next
                            ElseIf strNodeAttribute = "IND_FLAT" Then
                                ' Same mapping for industrial units.
                                For Each objXMLNodeList In objGeneralNode.childNodes
                                    strNodeAttribute = UCase(objXMLNodeList.nodeName)
                                    If strNodeAttribute = "UNIT" Then
                                        drData = rsDataTable.NewRow()
                                        drData.BeginEdit()
                                        drData.Item("NAME") = strBldgName
                                        drData.Item("BUILDNAME") = strBldgName
                                        drData.Item("FLOORNAME") = strFloorName
                                        drData.Item("NO") = objXMLNodeList.attributes(0).text
                                        drData.Item("NETPROPAREA") = objXMLNodeList.attributes(1).text
                                        drData.Item("CARPET_AREA") = objXMLNodeList.attributes(2).text
                                        drData.Item("BUA") = objXMLNodeList.attributes(3).text
                                        drData.Item("BalconyArea") = objXMLNodeList.attributes(4).text
                                        drData.Item("TerraceArea") = 0
                                        drData.Item("TYPE") = objXMLNodeList.attributes(5).text
                                        rsDataTable.Rows.Add(drData)
                                        drData.AcceptChanges()
                                    End If
                                Next
                            End If
                        Next
                    End If

                Next
            End If
        Next
        ' Drops the local reference only, and the filled table stays in the field.
        rsDataTable = Nothing

        ' Counts unit rows plus parking placeholder rows across all buildings.
        pvBldgCount = rsOccupationDetails.Rows.Count

        rsOccupationDetails.TableName = "OCCUPATIONDETAILS"
        ' A new DataSet is made on every call, but the table is the shared field, which can belong
        ' to only one DataSet at a time.
        Dim returnValue As Data.DataSet = New DataSet()
        returnValue.Tables.Add(rsOccupationDetails)
        Return returnValue
    End Function
End Class
