' Flattens one building-layout section of the class's loaded XML document into a single occupation
' table and returns it inside a new DataSet. The walk descends from BUILDING to PWORK to FLOOR,
' then to occupancy groups and FLAT units. The current building, PWORK and floor names live in
' locals that every deeper row copies, so each name element must come before the elements it
' labels in document order. Each FLAT yields one row whose six values are read from its attributes
' by position, with a TYPE code chosen by the enclosing group, while a parking floor yields a
' zero-filled row. CreateRecordSet runs before any row is added to rsOccupationDetails, which is
' then filled, named and wrapped for the caller.
Option Strict Off
Option Explicit On

Partial Public Class clsXML

#Region "Extracts data from XML to the recordset for LORRETOR layout data."

    ''' <summary>
    ''' psNodeName is the tag name of the layout root, and only the first element with that tag is
    ''' read. pvBldgCount receives the total number of rows produced, counting units and parking
    ''' floors across all buildings rather than buildings. The returned DataSet holds one table,
    ''' named OCCUPATIONDETAILS.
    ''' </summary>
    Public Function readOccupationDetailsLORRETOR(ByVal psNodeName As String, ByRef pvBldgCount As Object) As DataSet

        ' One cursor per nesting level. Floors, occupancy groups and flat-level nodes each get
        ' their own variable because the inner loops run while the outer For Each loops are still
        ' iterating.
        Dim objRootNode As MSXML2.IXMLDOMNode
        Dim objBuildingNode As MSXML2.IXMLDOMNode
        Dim objPworkNode As MSXML2.IXMLDOMNode
        Dim objFloorNode As MSXML2.IXMLDOMNode
        Dim objOccupancyNode As MSXML2.IXMLDOMNode
        Dim objFlatNode As MSXML2.IXMLDOMNode
        ' Set to zero and never changed by the code below.
        Dim lBldCount As Integer
        ' PWORK count read from NO_OF_PWORK. It is not reset between buildings, so a building
        ' without its own NO_OF_PWORK element uses the value left by the previous building.
        Dim lPworkCount As Integer
        Dim rowOccupation As DataRow
        ' These three names carry context down the tree. Each one holds its last assigned value
        ' until the next matching name element overwrites it, including across building, PWORK and
        ' floor boundaries.
        Dim strBuildingName As String = ""
        Dim strFloorName As String = ""
        Dim strPworkName As String = ""
        ' Called before the local alias and rsOccupationDetails are used, so every row added below
        ' goes into the table in place after this call.
        CreateRecordSet()
        lBldCount = 0
        lPworkCount = 0
        ' Only the first element whose tag matches psNodeName is used. That element must exist,
        ' because the With block below reads its childNodes directly.
        objRootNode = objXML.getElementsByTagName(psNodeName).Item(0)
        ' Reused for every row created below. A fresh row is taken from NewRow each time, so no
        ' values leak from one row to the next.
        rowOccupation = Nothing

        Dim tblOccupationDetails As DataTable
        ' A DataTable is a reference type, so rows added through this alias go straight into
        ' rsOccupationDetails.
        tblOccupationDetails = rsOccupationDetails

        With objRootNode
            ' Children are visited in document order. Only elements named BUILDING are processed,
            ' and any other sibling under the root is ignored.
            For Each objBuildingNode In .childNodes
                ' Names are upper-cased before matching, so Building, BUILDING and building are
                ' treated the same way.
                Select Case UCase(objBuildingNode.nodeName)
                    Case "BUILDING"
                        ' The building name is the first attribute by position, whatever that
                        ' attribute is called. A BUILDING element with no attributes fails here.
                        strBuildingName = objBuildingNode.attributes.item(0).text
                        With objBuildingNode
                            For Each objPworkNode In .childNodes
                                Select Case UCase(objPworkNode.nodeName)
                                    ' NO_OF_PWORK must appear before the PWORK elements it
                                    ' governs, because the children are read in order and the
                                    ' count is checked when each PWORK is reached.
                                    Case "NO_OF_PWORK"
                                        ' A blank or whitespace-only value leaves the previous
                                        ' count untouched instead of zeroing it.
                                        If Not Trim(objPworkNode.text) = "" Then
                                            ' Val reads leading digits and stops at the first
                                            ' non-numeric character. For example, " 2 " gives 2,
                                            ' "3 blocks" gives 3, and "none" gives 0, which causes
                                            ' every following PWORK to be skipped.
                                            lPworkCount = Val(objPworkNode.text)
                                        End If

                                    Case "PWORK"
                                        ' A PWORK is expanded only while the last count read is
                                        ' positive. With a count of 0, or with no NO_OF_PWORK
                                        ' element seen yet, the whole PWORK subtree produces no
                                        ' rows.
                                        If lPworkCount > 0 Then


                                            With objPworkNode
                                                ' PWORKNAME and FLOOR are matched among the PWORK's
                                                ' children. PWORKNAME must come before the floors so
                                                ' that their rows carry this PWORK's name and not
                                                ' the previous one.
                                                For Each objFloorNode In .childNodes
                                                    Select Case UCase(objFloorNode.nodeName)
                                                        Case "PWORKNAME"
                                                            strPworkName = objFloorNode.text
                                                        ' Inside a floor, NAME sets the floor label, and the
                                                        ' three occupancy groups emit unit rows stamped with
                                                        ' that label.
                                                        Case "FLOOR"
                                                            With objFloorNode
                                                                For Each objOccupancyNode In .childNodes
                                                                    Select Case UCase(objOccupancyNode.nodeName)
                                                                        ' The floor NAME must precede the occupancy groups
                                                                        ' on the same floor. Otherwise those units are
                                                                        ' recorded under the previous floor's name.
                                                                        Case "NAME"
                                                                            strFloorName = objOccupancyNode.text
                                                                            ' This is a case-insensitive substring test. For
                                                                            ' example, "Stilt Parking" becomes "STILT PARKING",
                                                                            ' InStr returns 7 and a row is added, while "Ground
                                                                            ' Floor" returns 0 and no row is added. A parking
                                                                            ' floor can still hold occupancy groups, which add
                                                                            ' their own rows after this one.
                                                                            If InStr(UCase(strFloorName), "PARKING") > 0 Then
                                                                                ' A parking row has no unit attributes to read, so
                                                                                ' its number is blank and all five area columns are
                                                                                ' zero.
                                                                                rowOccupation = tblOccupationDetails.NewRow
                                                                                rowOccupation.BeginEdit()
                                                                                rowOccupation.Item("NAME") = strPworkName
                                                                                rowOccupation.Item("BUILDNAME") = strBuildingName
                                                                                rowOccupation.Item("FLOORNAME") = strFloorName
                                                                                rowOccupation.Item("NO") = ""
                                                                                rowOccupation.Item("NETPROPAREA") = 0
                                                                                rowOccupation.Item("CARPET_AREA") = 0
                                                                                rowOccupation.Item("BUA") = 0
                                                                                rowOccupation.Item("BalconyArea") = 0
                                                                                rowOccupation.Item("TerraceArea") = 0
                                                                                ' TYPE is stored as a string code. "0" marks a
                                                                                ' parking floor, set apart from the unit codes "1"
                                                                                ' to "4" used below.
                                                                                rowOccupation.Item("TYPE") = "0"
                                                                                tblOccupationDetails.Rows.Add(rowOccupation)
                                                                                ' AcceptChanges marks the new row as Unchanged
                                                                                ' instead of Added, so change-tracking calls such as
                                                                                ' GetChanges will not report these rows.
                                                                                rowOccupation.AcceptChanges()
                                                                            End If
                                                                        ' Residential group. Only its direct FLAT children
                                                                        ' produce rows, and each one is given type "1".
                                                                        Case "RESI_FLAT"
                                                                            With objOccupancyNode
                                                                                For Each objFlatNode In .childNodes
                                                                                    Select Case UCase(objFlatNode.nodeName)
                                                                                        Case "FLAT"
                                                                                            rowOccupation = tblOccupationDetails.NewRow
                                                                                            rowOccupation.BeginEdit()
                                                                                            rowOccupation.Item("NAME") = strPworkName
                                                                                            rowOccupation.Item("BUILDNAME") = strBuildingName
                                                                                            rowOccupation.Item("FLOORNAME") = strFloorName
                                                                                            ' The six unit columns are filled from the
                                                                                            ' attributes by position, from index 0 to 5: number,
                                                                                            ' net area, carpet area, built-up area, balcony area
                                                                                            ' and terrace area. Reordering the attributes in the
                                                                                            ' XML moves values into the wrong columns, and a
                                                                                            ' FLAT with fewer than six attributes fails at the
                                                                                            ' first missing index.
                                                                                            rowOccupation.Item("NO") = objFlatNode.attributes.item(0).text
                                                                                            rowOccupation.Item("NETPROPAREA") = objFlatNode.attributes.item(1).text
                                                                                            rowOccupation.Item("CARPET_AREA") = objFlatNode.attributes.item(2).text
                                                                                            rowOccupation.Item("BUA") = objFlatNode.attributes.item(3).text
                                                                                            rowOccupation.Item("BalconyArea") = objFlatNode.attributes.item(4).text
                                                                                            rowOccupation.Item("TerraceArea") = objFlatNode.attributes.item(5).text
                                                                                            rowOccupation.Item("TYPE") = "1" 'RESI_FLAT
                                                                                            tblOccupationDetails.Rows.Add(rowOccupation)
                                                                                            rowOccupation.AcceptChanges()
                                                                                    End Select
                                                                                Next
                                                                            End With
                                                                        ' Non-residential group. A FLAT sitting directly
                                                                        ' under it is typed "1" like a residential unit,
                                                                        ' while FLATs nested inside OFFICE, SHOP or
                                                                        ' PROF_OFFICE sub-groups take those sub-groups'
                                                                        ' codes.
                                                                        Case "NON_RESI_FLAT"
                                                                            With objOccupancyNode
                                                                                For Each objFlatNode In .childNodes
                                                                                    Select Case UCase(objFlatNode.nodeName)
                                                                                        ' This branch covers a FLAT placed directly under
                                                                                        ' NON_RESI_FLAT, with no sub-group between them.
                                                                                        Case "FLAT"
                                                                                            rowOccupation = tblOccupationDetails.NewRow
                                                                                            rowOccupation.BeginEdit()
                                                                                            rowOccupation.Item("NAME") = strPworkName
                                                                                            rowOccupation.Item("BUILDNAME") = strBuildingName
                                                                                            rowOccupation.Item("FLOORNAME") = strFloorName
                                                                                            rowOccupation.Item("NO") = objFlatNode.attributes.item(0).text
                                                                                            rowOccupation.Item("NETPROPAREA") = objFlatNode.attributes.item(1).text
                                                                                            rowOccupation.Item("CARPET_AREA") = objFlatNode.attributes.item(2).text
                                                                                            rowOccupation.Item("BUA") = objFlatNode.attributes.item(3).text
                                                                                            rowOccupation.Item("BalconyArea") = objFlatNode.attributes.item(4).text
                                                                                            rowOccupation.Item("TerraceArea") = objFlatNode.attributes.item(5).text
                                                                                            ' The code written is "1", the same value the
                                                                                            ' residential branches use.
                                                                                            rowOccupation.Item("TYPE") = "1" 'RESI_FLAT
                                                                                            tblOccupationDetails.Rows.Add(rowOccupation)
                                                                                            rowOccupation.AcceptChanges()
                                                                                        ' One level deeper than the other FLAT branches. The
                                                                                        ' unit rows come from the FLAT children of the
                                                                                        ' OFFICE element, not from the OFFICE element
                                                                                        ' itself.
                                                                                        Case "OFFICE"
                                                                                            With objFlatNode
                                                                                                For Each objUnitNode As MSXML2.IXMLDOMNode In .childNodes
                                                                                                    Select Case UCase(objUnitNode.nodeName)
                                                                                                        ' The attribute reads below use the nested unit
                                                                                                        ' node, so the same positional layout of six
                                                                                                        ' attributes applies here too.
                                                                                                        Case "FLAT"

                                                                                                            rowOccupation = tblOccupationDetails.NewRow()
                                                                                                            rowOccupation.BeginEdit()
                                                                                                            rowOccupation.Item("NAME") = strPworkName
                                                                                                            rowOccupation.Item("BUILDNAME") = strBuildingName
                                                                                                            rowOccupation.Item("FLOORNAME") = strFloorName
                                                                                                            rowOccupation.Item("NO") = objUnitNode.attributes.item(0).text
                                                                                                            rowOccupation.Item("NETPROPAREA") = objUnitNode.attributes.item(1).text
                                                                                                            rowOccupation.Item("CARPET_AREA") = objUnitNode.attributes.item(2).text
                                                                                                            rowOccupation.Item("BUA") = objUnitNode.attributes.item(3).text
                                                                                                            rowOccupation.Item("BalconyArea") = objUnitNode.attributes.item(4).text
                                                                                                            rowOccupation.Item("TerraceArea") = objUnitNode.attributes.item(5).text
                                                                                                            ' Office units are coded "3".
                                                                                                            rowOccupation.Item("TYPE") = "3" 'OFFICE
                                                                                                            tblOccupationDetails.Rows.Add(rowOccupation)
                                                                                                            rowOccupation.AcceptChanges()

                                                                                                    End Select
                                                                                                Next

                                                                                            End With
                                                                                        ' The structure is the same as OFFICE, with one
                                                                                        ' extra nesting level, and only the FLAT children of
                                                                                        ' SHOP produce rows.
                                                                                        Case "SHOP"
                                                                                            With objFlatNode
                                                                                                For Each objUnitNode As MSXML2.IXMLDOMNode In .childNodes
                                                                                                    Select Case UCase(objUnitNode.nodeName)
                                                                                                        Case "FLAT"

                                                                                                            rowOccupation = tblOccupationDetails.NewRow
                                                                                                            rowOccupation.BeginEdit()
                                                                                                            rowOccupation.Item("NAME") = strPworkName
                                                                                                            rowOccupation.Item("BUILDNAME") = strBuildingName
                                                                                                            rowOccupation.Item("FLOORNAME") = strFloorName
                                                                                                            rowOccupation.Item("NO") = objUnitNode.attributes.item(0).text
                                                                                                            rowOccupation.Item("NETPROPAREA") = objUnitNode.attributes.item(1).text
                                                                                                            rowOccupation.Item("CARPET_AREA") = objUnitNode.attributes.item(2).text
                                                                                                            rowOccupation.Item("BUA") = objUnitNode.attributes.item(3).text
                                                                                                            rowOccupation.Item("BalconyArea") = objUnitNode.attributes.item(4).text
                                                                                                            rowOccupation.Item("TerraceArea") = objUnitNode.attributes.item(5).text
                                                                                                            ' Shop units are coded "2".
                                                                                                            rowOccupation.Item("TYPE") = "2" 'SHOP
                                                                                                            tblOccupationDetails.Rows.Add(rowOccupation)
                                                                                                            rowOccupation.AcceptChanges()

                                                                                                    End Select
                                                                                                Next

                                                                                            End With

                                                                                        ' The structure is the same as OFFICE and SHOP, and
                                                                                        ' each FLAT child produces a row.
                                                                                        Case "PROF_OFFICE"
                                                                                            With objFlatNode
                                                                                                For Each objUnitNode As MSXML2.IXMLDOMNode In .childNodes
                                                                                                    Select Case UCase(objUnitNode.nodeName)
                                                                                                        Case "FLAT"

                                                                                                            rowOccupation = tblOccupationDetails.NewRow()
                                                                                                            rowOccupation.BeginEdit()
                                                                                                            rowOccupation.Item("NAME") = strPworkName
                                                                                                            rowOccupation.Item("BUILDNAME") = strBuildingName
                                                                                                            rowOccupation.Item("FLOORNAME") = strFloorName
                                                                                                            rowOccupation.Item("NO") = objUnitNode.attributes.item(0).text
                                                                                                            rowOccupation.Item("NETPROPAREA") = objUnitNode.attributes.item(1).text
                                                                                                            rowOccupation.Item("CARPET_AREA") = objUnitNode.attributes.item(2).text
                                                                                                            rowOccupation.Item("BUA") = objUnitNode.attributes.item(3).text
                                                                                                            rowOccupation.Item("BalconyArea") = objUnitNode.attributes.item(4).text
                                                                                                            rowOccupation.Item("TerraceArea") = objUnitNode.attributes.item(5).text
                                                                                                            ' Professional office units are coded "4".
                                                                                                            rowOccupation.Item("TYPE") = "4" 'PROF_OFFICE
                                                                                                            tblOccupationDetails.Rows.Add(rowOccupation)
                                                                                                            rowOccupation.AcceptChanges()

                                                                                                    End Select
                                                                                                Next

                                                                                            End With
                                                                                    End Select
                                                                                Next
                                                                            End With
                                                                        ' This group is handled exactly like RESI_FLAT. Each
                                                                        ' direct FLAT child gets the six positional
                                                                        ' attributes and type "1".
                                                                        Case "IND_FLAT"
                                                                            With objOccupancyNode
                                                                                For Each objFlatNode In .childNodes
                                                                                    Select Case UCase(objFlatNode.nodeName)
                                                                                        Case "FLAT"
                                                                                            rowOccupation = tblOccupationDetails.NewRow()
                                                                                            rowOccupation.BeginEdit()
                                                                                            rowOccupation.Item("NAME") = strPworkName
                                                                                            rowOccupation.Item("BUILDNAME") = strBuildingName
                                                                                            rowOccupation.Item("FLOORNAME") = strFloorName
                                                                                            rowOccupation.Item("NO") = objFlatNode.attributes.item(0).text
                                                                                            rowOccupation.Item("NETPROPAREA") = objFlatNode.attributes.item(1).text
                                                                                            rowOccupation.Item("CARPET_AREA") = objFlatNode.attributes.item(2).text
                                                                                            rowOccupation.Item("BUA") = objFlatNode.attributes.item(3).text
                                                                                            rowOccupation.Item("BalconyArea") = objFlatNode.attributes.item(4).text
                                                                                            rowOccupation.Item("TerraceArea") = objFlatNode.attributes.item(5).text
                                                                                            ' Industrial units share code "1" with residential
                                                                                            ' units, so the TYPE column does not tell them
                                                                                            ' apart.
                                                                                            rowOccupation.Item("TYPE") = "1" 'RESI_FLAT
                                                                                            tblOccupationDetails.Rows.Add(rowOccupation)
                                                                                            rowOccupation.AcceptChanges()
                                                                                    End Select
                                                                                Next
                                                                            End With
                                                                    End Select
                                                                Next
                                                            End With
                                                    End Select
                                                Next
                                            End With
                                        End If
                                End Select
                            Next
                        End With
                End Select
            Next
        End With
        ' Only the local alias is cleared here. The rows remain in rsOccupationDetails, which is
        ' what gets counted and returned below.
        tblOccupationDetails = Nothing
        ' The caller receives the number of occupation rows through the ByRef Object.
        pvBldgCount = rsOccupationDetails.Rows.Count
        ' The table name is set after filling. Callers can then find the table by this name in the
        ' returned DataSet.
        rsOccupationDetails.TableName = "OCCUPATIONDETAILS"
        ' A new DataSet is built on every call, and the function returns it through its own name.
        readOccupationDetailsLORRETOR = New DataSet
        ' Tables.Add throws if the table already belongs to another DataSet. The table coming out
        ' of CreateRecordSet must therefore not yet be attached to one.
        readOccupationDetailsLORRETOR.Tables.Add(rsOccupationDetails)

    End Function

#End Region

End Class
