Option Strict Off
Option Explicit On

Imports System.Xml
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OracleClient

Imports RALNETEC.IO
Imports RALNETEC.Utility
Imports RALNETEC.Data
Partial Public Class clsXML
	
	'------------ Constants/variables related to XML processing-----------

	'------------------------------------------------------------------------
	Public Function readProperty_Tax_Details(ByVal psNodeName As String, ByRef pvBldgCount As Object) As DataSet
        ' Reads the property-tax block of the loaded objXML document into six DataTables and
        ' returns them together in one DataSet. A first pass fills one summary row. A second pass
        ' walks BUILDINGS and adds one rsBuildingHead row per BUILDING, plus one detail row per
        ' child of each RESI_FLAT group and of each SHOP, PROF_OFFICE or OFFICE wrapper.
        ' pvBldgCount receives the building count. Every column is a string, so numbers stay as
        ' the raw node text.
        Dim rsRow As DataRow

        Dim dom_NodeList As MSXML2.IXMLDOMNodeList

        Dim nodeXMLVal As MSXML2.IXMLDOMNode
        Dim nodeXML As MSXML2.IXMLDOMNode

        Dim cNodesBuildings As MSXML2.IXMLDOMNode
        Dim cNodesParentBuilding As MSXML2.IXMLDOMNode
        Dim cNodesResi_Floor_child As MSXML2.IXMLDOMNode
        Dim cNodesNonResiFloor_Child As MSXML2.IXMLDOMNode
        Dim rs_row_ResiFlat As DataRow
        Dim rs_row_shops As DataRow
        Dim rs_row_offices As DataRow
        Dim rs_row_professionalOffices As DataRow
        Dim lsNodeName As String


        ' getElementsByTagName matches psNodeName at any depth, and the loop keeps only elements
        ' named PROPERTY_TAX_DETAILS. The caller is expected to pass that name, or
        ' cNodesParentBuilding is still unset when its children are read below. When several
        ' elements match, the last one wins because each pass overwrites the variable.
        dom_NodeList = objXML.getElementsByTagName(psNodeName)

        For Each nodeXML In dom_NodeList
            If nodeXML.nodeName = "PROPERTY_TAX_DETAILS" Then
                cNodesParentBuilding = nodeXML
            End If
        Next

        ' Replaces all six table fields with fresh, empty tables, so each call starts with no
        ' rows. This matters for repeated calls: a DataTable can belong to only one DataSet, and
        ' reusing tables already added to an earlier result would make Tables.Add throw.
        CreateRecordSetForPropertyTax()
        With rsPropoertyTax
            rsRow = .NewRow
            rsRow.BeginEdit()

            For Each nodeXMLVal In cNodesParentBuilding.childNodes

                ' Upper-casing the node name lets mixed-case tags match the checks. The same
                ' upper-cased name is then used as the column name, so each accepted name must
                ' exist as a column in CreateRecordSetForPropertyTax.
                lsNodeName = UCase(nodeXMLVal.nodeName)
                Dim bln_recordExists As Boolean = False
                If lsNodeName = "NO_OF_BUILDINGS" Then bln_recordExists = True
                If lsNodeName = "RESI_AREA" Then bln_recordExists = True
                If lsNodeName = "NON_RESI_AREA" Then bln_recordExists = True
                If lsNodeName = "NO_OF_RESI_TENEMENTS" Then bln_recordExists = True
                If lsNodeName = "NO_OF_SHOP" Then bln_recordExists = True
                If lsNodeName = "NO_OF_PROF_OFFICE" Then bln_recordExists = True
                If lsNodeName = "NO_OF_OFFICE" Then bln_recordExists = True
                If lsNodeName = "NO_OF_NON_RESI_TENEMENTS" Then bln_recordExists = True
                If lsNodeName = "NO_OF_TENEMENTS" Then bln_recordExists = True

                ' Only the nine recognised summary children are copied, and any other child is
                ' ignored. If the same child appears twice, the later text overwrites the earlier
                ' one in the same row.
                If bln_recordExists = True Then

                    rsRow(UCase(nodeXMLVal.nodeName)) = nodeXMLVal.text
                End If

            Next

            ' An element with no children adds no summary row, so PropoertyTax comes back empty.
            ' An element whose children are all unrecognised still adds a row in which every
            ' column is DBNull.
            If cNodesParentBuilding.hasChildNodes Then
                .Rows.Add(rsRow)
                rsRow.AcceptChanges()
            End If
        End With

        ' BUILDINGS is searched among the direct children of the first matched element (item(0)),
        ' not the last one chosen above. If several BUILDINGS children exist, the last one is
        ' kept.
        For Each nodeXML In (dom_NodeList.item(0).childNodes)
            If nodeXML.nodeName = "BUILDINGS" Then
                cNodesParentBuilding = nodeXML
            End If
        Next

        For Each nodeXMLVal In cNodesParentBuilding.childNodes
            lsNodeName = UCase(nodeXMLVal.nodeName)
            ' Only BUILDING children produce a head row; any other child of BUILDINGS is skipped.
            If lsNodeName = "BUILDING" Then

                With rsBuildingHead
                    rsRow = .NewRow
                    rsRow.BeginEdit()
                    ' The building name is read by position, as the second attribute (index 1),
                    ' not by attribute name, so attribute order in the XML matters. With fewer
                    ' than two attributes, item(1) returns Nothing and reading .text throws.
                    rsRow("NAME") = nodeXMLVal.attributes.item(1).text
                    For Each cNodesBuildings In nodeXMLVal.childNodes
                        lsNodeName = UCase(cNodesBuildings.nodeName)
                        ' The five count elements are stored under their own upper-cased names in
                        ' the matching rsBuildingHead columns. RESI_FLAT and NON_RESI_FLAT are not
                        ' stored here; they are expanded into the detail tables instead.
                        If lsNodeName = "RESI_TENE" Then
                            rsRow(UCase(cNodesBuildings.nodeName)) = cNodesBuildings.text
                        ElseIf lsNodeName = "SHOP" Then
                            rsRow(UCase(cNodesBuildings.nodeName)) = cNodesBuildings.text
                        ElseIf lsNodeName = "PROF_OFFICE" Then
                            rsRow(UCase(cNodesBuildings.nodeName)) = cNodesBuildings.text
                        ElseIf lsNodeName = "OFFICE" Then
                            rsRow(UCase(cNodesBuildings.nodeName)) = cNodesBuildings.text
                        ElseIf lsNodeName = "NON_RESI_TENE" Then
                            rsRow(UCase(cNodesBuildings.nodeName)) = cNodesBuildings.text

                        ElseIf lsNodeName = "RESI_FLAT" Then
                            ' Every child of RESI_FLAT adds a row, because Rows.Add sits outside
                            ' the FLAT check. A child with another name therefore adds a row whose
                            ' columns are all DBNull.
                            For Each cNodesResi_Floor_child In cNodesBuildings.childNodes
                                With rsResiFlatDetails
                                    rs_row_ResiFlat = .NewRow
                                    rs_row_ResiFlat.BeginEdit()
                                    ' Overwriting lsNodeName here does not disturb the outer If
                                    ' chain, which has already been decided. The variable is
                                    ' reassigned from the next building child at the top of the
                                    ' enclosing loop.
                                    lsNodeName = UCase(cNodesResi_Floor_child.nodeName)
                                    If lsNodeName = "FLAT" Then
                                        ' BLDG_NAME repeats the building's second attribute so
                                        ' detail rows can be matched back to rsBuildingHead.NAME.
                                        ' The flat's attributes are read by position: index 0
                                        ' fills NO, 1 fills CARPET_AREA and 2 fills BUA.
                                        rs_row_ResiFlat("BLDG_NAME") = nodeXMLVal.attributes.item(1).text
                                        rs_row_ResiFlat("NO") = cNodesResi_Floor_child.attributes.item(0).text
                                        rs_row_ResiFlat("CARPET_AREA") = cNodesResi_Floor_child.attributes.item(1).text
                                        rs_row_ResiFlat("BUA") = cNodesResi_Floor_child.attributes.item(2).text
                                    End If
                                    .Rows.Add(rs_row_ResiFlat)
                                    rs_row_ResiFlat.AcceptChanges()
                                End With
                            Next

                        ElseIf lsNodeName = "NON_RESI_FLAT" Then
                            ' NON_RESI_FLAT holds wrapper elements, and each wrapper routes its
                            ' FLAT children to its own table. SHOP goes to rsShopsDetails,
                            ' PROF_OFFICE to rsProfessionalOfficesDetails and OFFICE to
                            ' rsOfficesDetails; wrappers with other names are ignored. All three
                            ' use the same four columns and positional attribute reads as the
                            ' residential case.
                            For Each cNodesResi_Floor_child In cNodesBuildings.childNodes
                                lsNodeName = UCase(cNodesResi_Floor_child.nodeName)
                                If lsNodeName = "SHOP" Then
                                    For Each cNodesNonResiFloor_Child In cNodesResi_Floor_child.childNodes
                                        With rsShopsDetails
                                            rs_row_shops = .NewRow
                                            rs_row_shops.BeginEdit()
                                            lsNodeName = UCase(cNodesNonResiFloor_Child.nodeName)
                                            If lsNodeName = "FLAT" Then
                                                rs_row_shops("BLDG_NAME") = nodeXMLVal.attributes.item(1).text
                                                rs_row_shops("NO") = cNodesNonResiFloor_Child.attributes.item(0).text
                                                rs_row_shops("CARPET_AREA") = cNodesNonResiFloor_Child.attributes.item(1).text
                                                rs_row_shops("BUA") = cNodesNonResiFloor_Child.attributes.item(2).text
                                            End If
                                            .Rows.Add(rs_row_shops)
                                            rs_row_shops.AcceptChanges()
                                        End With
                                    Next
                                ElseIf lsNodeName = "PROF_OFFICE" Then
                                    For Each cNodesNonResiFloor_Child In cNodesResi_Floor_child.childNodes
                                        With rsProfessionalOfficesDetails
                                            rs_row_professionalOffices = .NewRow
                                            rs_row_professionalOffices.BeginEdit()
                                            lsNodeName = UCase(cNodesNonResiFloor_Child.nodeName)
                                            If lsNodeName = "FLAT" Then
                                                rs_row_professionalOffices("BLDG_NAME") = nodeXMLVal.attributes.item(1).text
                                                rs_row_professionalOffices("NO") = cNodesNonResiFloor_Child.attributes.item(0).text
                                                rs_row_professionalOffices("CARPET_AREA") = cNodesNonResiFloor_Child.attributes.item(1).text
                                                rs_row_professionalOffices("BUA") = cNodesNonResiFloor_Child.attributes.item(2).text
                                            End If
                                            .Rows.Add(rs_row_professionalOffices)
                                            rs_row_professionalOffices.AcceptChanges()
                                        End With
                                    Next
                                ElseIf lsNodeName = "OFFICE" Then
                                    For Each cNodesNonResiFloor_Child In cNodesResi_Floor_child.childNodes
                                        With rsOfficesDetails
                                            rs_row_offices = .NewRow
                                            rs_row_offices.BeginEdit()
                                            lsNodeName = UCase(cNodesNonResiFloor_Child.nodeName)
                                            If lsNodeName = "FLAT" Then
                                                rs_row_offices("BLDG_NAME") = nodeXMLVal.attributes.item(1).text
                                                rs_row_offices("NO") = cNodesNonResiFloor_Child.attributes.item(0).text
                                                rs_row_offices("CARPET_AREA") = cNodesNonResiFloor_Child.attributes.item(1).text
                                                rs_row_offices("BUA") = cNodesNonResiFloor_Child.attributes.item(2).text
                                            End If
                                            .Rows.Add(rs_row_offices)
                                            rs_row_offices.AcceptChanges()
                                        End With
                                    Next
                                End If
                            Next
                        End If
                    Next
                    ' The head row is added only after all of its children are processed. As a
                    ' result, a building's detail rows enter their tables before its own head row
                    ' does.
                    .Rows.Add(rsRow)
                    rsRow.AcceptChanges()
                End With
            End If
        Next
        ' pvBldgCount is ByRef, so the caller receives the number of BUILDING elements read; for
        ' example, three BUILDING children give 3.
        pvBldgCount = (rsBuildingHead.Rows).Count
        ' Naming the tables before adding them lets callers fetch them by name from the result,
        ' for example ds.Tables("BuildingHead").
        rsPropoertyTax.TableName = "PropoertyTax"
        rsBuildingHead.TableName = "BuildingHead"
        rsResiFlatDetails.TableName = "ResiFlatDetails"
        rsShopsDetails.TableName = "ShopsDetails"
        rsOfficesDetails.TableName = "OfficesDetails"
        rsProfessionalOfficesDetails.TableName = "ProfessionalOfficesDetails"


        Dim ds_propertyTaxDetails As New DataSet
        ds_propertyTaxDetails.Tables.Add(rsPropoertyTax)
        ds_propertyTaxDetails.Tables.Add(rsBuildingHead)
        ds_propertyTaxDetails.Tables.Add(rsResiFlatDetails)
        ds_propertyTaxDetails.Tables.Add(rsShopsDetails)
        ds_propertyTaxDetails.Tables.Add(rsOfficesDetails)
        ds_propertyTaxDetails.Tables.Add(rsProfessionalOfficesDetails)

        Return ds_propertyTaxDetails
    End Function
    ''' <summary>
    ''' Builds the empty column schemas for the six tables that readProperty_Tax_Details fills, and
    ''' stores them in class fields. Column names must equal the upper-cased XML element and
    ''' attribute-derived names the reader indexes by. An element the reader accepts but that has no
    ''' column here makes the row assignment throw. The function declares no return type and is used
    ''' for its side effects.
    ''' </summary>
    Public Function CreateRecordSetForPropertyTax()
        rsPropoertyTax = New DataTable

        With rsPropoertyTax.Columns
            .Add(New DataColumn("NO_OF_BUILDINGS", Type.GetType("System.String")))
            .Add(New DataColumn("RESI_AREA", Type.GetType("System.String")))
            .Add(New DataColumn("NON_RESI_AREA", Type.GetType("System.String")))
            .Add(New DataColumn("NO_OF_RESI_TENEMENTS", Type.GetType("System.String")))
            .Add(New DataColumn("NO_OF_SHOP", Type.GetType("System.String")))
            .Add(New DataColumn("NO_OF_PROF_OFFICE", Type.GetType("System.String")))
            .Add(New DataColumn("NO_OF_OFFICE", Type.GetType("System.String")))
            .Add(New DataColumn("NO_OF_NON_RESI_TENEMENTS", Type.GetType("System.String")))
            .Add(New DataColumn("NO_OF_TENEMENTS", Type.GetType("System.String")))
        End With
        ' rsBuildingHead

        rsBuildingHead = New DataTable
        With rsBuildingHead.Columns
            .Add(New DataColumn("NAME", Type.GetType("System.String")))
            .Add(New DataColumn("RESI_TENE", Type.GetType("System.String")))
            .Add(New DataColumn("SHOP", Type.GetType("System.String")))
            .Add(New DataColumn("PROF_OFFICE", Type.GetType("System.String")))
            .Add(New DataColumn("OFFICE", Type.GetType("System.String")))
            .Add(New DataColumn("NON_RESI_TENE", Type.GetType("System.String")))
        End With

        rsResiFlatDetails = New DataTable
        With rsResiFlatDetails.Columns
            .Add(New DataColumn("BLDG_NAME", Type.GetType("System.String")))
            .Add(New DataColumn("NO", Type.GetType("System.String")))
            .Add(New DataColumn("CARPET_AREA", Type.GetType("System.String")))
            .Add(New DataColumn("BUA", Type.GetType("System.String")))

        End With

        rsShopsDetails = New DataTable
        With rsShopsDetails.Columns
            .Add(New DataColumn("BLDG_NAME", Type.GetType("System.String")))
            .Add(New DataColumn("NO", Type.GetType("System.String")))
            .Add(New DataColumn("CARPET_AREA", Type.GetType("System.String")))
            .Add(New DataColumn("BUA", Type.GetType("System.String")))

        End With

        rsOfficesDetails = New DataTable
        With rsOfficesDetails.Columns
            .Add(New DataColumn("BLDG_NAME", Type.GetType("System.String")))
            .Add(New DataColumn("NO", Type.GetType("System.String")))
            .Add(New DataColumn("CARPET_AREA", Type.GetType("System.String")))
            .Add(New DataColumn("BUA", Type.GetType("System.String")))

        End With
        rsProfessionalOfficesDetails = New DataTable
        With rsProfessionalOfficesDetails.Columns
            .Add(New DataColumn("BLDG_NAME", Type.GetType("System.String")))
            .Add(New DataColumn("NO", Type.GetType("System.String")))
            .Add(New DataColumn("CARPET_AREA", Type.GetType("System.String")))
            .Add(New DataColumn("BUA", Type.GetType("System.String")))

        End With

    End Function
	
	
	''' <summary>
	''' Plain read/write accessor over msRootNodeName, with no validation.
	''' </summary>
	Public Property rootName() As String
		Get
            rootName = msRootNodeName
		End Get
		Set(ByVal Value As String)
            msRootNodeName = Value
		End Set
	End Property
	
	''' <summary>
	''' Plain read/write accessor over msInsertBefore, with no validation.
	''' </summary>
	Public Property InsertBefore() As String
		Get
            InsertBefore = msInsertBefore
		End Get
		Set(ByVal Value As String)
            msInsertBefore = Value
		End Set
	End Property
	Public Function chkNodeExists(ByVal psNodeName As String) As Boolean
		'Purpose    : This function check the existence of particular node
		'Returns    : Boolean
		Try
			
			Dim nodeList As MSXML2.IXMLDOMNodeList
			Dim nLen As Integer
			' Counts matches anywhere in the document, at any depth. XML tag names are
			' case-sensitive, unlike the UCase comparisons the readers use, so "building" and
			' "BUILDING" are different here. If anything throws, the empty Catch lets the function
			' return its default value, False.
			nodeList = objXML.getElementsByTagName(psNodeName)
			nLen = nodeList.length
			If nLen = 0 Then
				chkNodeExists = False
			Else
				chkNodeExists = True
			End If
			
		Catch
			
		Finally
			
		End Try
	End Function
    ''' <summary>
    ''' Returns one rsAreaDetails row per AREA_DETAIL child of the first AREADETAILS element; other
    ''' children are skipped. The table is rebuilt on every call, so earlier results are not
    ''' appended to.
    ''' </summary>
    Public Function readAreaDetails() As DataTable
        Dim nodeXMLParent As MSXML2.IXMLDOMNode
        Dim nodeXML As MSXML2.IXMLDOMNode
        Dim psParentNode As String = "AREADETAILS"

        Dim rsrow As DataRow
        Dim lsNodeName As String
        ' item(0) takes the first match in document order. If the document has no AREADETAILS
        ' element, it yields Nothing and the child loop below throws, so the element must be
        ' present.
        nodeXMLParent = objXML.getElementsByTagName(psParentNode).item(0)
        CreateRecordSetAreaDetails()
        With rsAreaDetails
            For Each nodeXML In nodeXMLParent.childNodes
                lsNodeName = UCase(nodeXML.nodeName)
                Select Case lsNodeName
                    Case "AREA_DETAIL"
                        rsrow = .NewRow
                        rsrow.BeginEdit()
                        ' The ID comes from the first attribute by position. The three areas come
                        ' from the first three child nodes by position, so child order must be the
                        ' satellite, property-card, then demarcation area.
                        rsrow("ID") = nodeXML.attributes.item(0).text
                        ' Val reads only the leading numeric part of the text and skips spaces, so
                        ' "12.5 sq" gives 12.5, while empty or non-numeric text gives 0. The
                        ' Double it returns is converted into the Decimal column.
                        rsrow("SAT_BARA_UTARA_AREA") = Val(nodeXML.childNodes.item(0).text)
                        rsrow("PROPERTY_CARD_AREA") = Val(nodeXML.childNodes.item(1).text)
                        rsrow("DEMARKATION_AREA") = Val(nodeXML.childNodes.item(2).text)
                        .Rows.Add(rsrow)
                        rsrow.AcceptChanges()
                End Select
            Next
        End With

        Return rsAreaDetails

    End Function
    ''' <summary>
    ''' Schema for readAreaDetails: the ID is text, and the three areas are Decimal so callers can
    ''' sum or compare them without parsing.
    ''' </summary>
    Private Function CreateRecordSetAreaDetails()
        rsAreaDetails = New DataTable
        With rsAreaDetails
            .Columns.Add(New DataColumn("ID", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SAT_BARA_UTARA_AREA", Type.GetType("System.Decimal")))
            .Columns.Add(New DataColumn("PROPERTY_CARD_AREA", Type.GetType("System.Decimal")))
            .Columns.Add(New DataColumn("DEMARKATION_AREA", Type.GetType("System.Decimal")))
        End With
    End Function
    ''' <summary>
    ''' Returns one rsBuildingDetailsAMC row per BLDG_DETAIL child of the first PLOTDETAILS element;
    ''' the table is rebuilt on every call. As with area details, a missing PLOTDETAILS element
    ''' leaves nodeXMLParent as Nothing and the loop throws.
    ''' </summary>
    Public Function readBuildingDetailsAMC() As DataTable
        Dim nodeXMLParent As MSXML2.IXMLDOMNode
        Dim nodeXML As MSXML2.IXMLDOMNode
        Dim psParentNode As String = "PLOTDETAILS"

        Dim rsrow As DataRow
        Dim lsNodeName As String
        nodeXMLParent = objXML.getElementsByTagName(psParentNode).item(0)
        CreateRecordSetBuildignDetailsAMC()
        With rsBuildingDetailsAMC
            For Each nodeXML In nodeXMLParent.childNodes
                lsNodeName = UCase(nodeXML.nodeName)
                Select Case lsNodeName
                    Case "BLDG_DETAIL"
                        rsrow = .NewRow
                        rsrow.BeginEdit()
                        ' Values are read by position: the first attribute gives the ID, and child
                        ' nodes 0 to 4 give name, use, sub-use, type and bed capacity in that
                        ' order. All values are kept as text with no numeric conversion, so a
                        ' BLDG_DETAIL with fewer than five children throws.
                        rsrow("ID") = nodeXML.attributes.item(0).text
                        rsrow("NAME") = nodeXML.childNodes.item(0).text
                        rsrow("USE") = nodeXML.childNodes.item(1).text
                        rsrow("SUBUSE") = nodeXML.childNodes.item(2).text
                        rsrow("TYPE") = nodeXML.childNodes.item(3).text
                        rsrow("NOOFBED_CAPACITY") = nodeXML.childNodes.item(4).text
                        .Rows.Add(rsrow)
                        rsrow.AcceptChanges()
                End Select
            Next
        End With

        Return rsBuildingDetailsAMC

    End Function
    ''' <summary>
    ''' Schema for readBuildingDetailsAMC: six string columns, whose names must match the indexes
    ''' used by the reader.
    ''' </summary>
    Private Function CreateRecordSetBuildignDetailsAMC()
        rsBuildingDetailsAMC = New DataTable
        With rsBuildingDetailsAMC
            .Columns.Add(New DataColumn("ID", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NAME", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("USE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("SUBUSE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("TYPE", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("NOOFBED_CAPACITY", Type.GetType("System.String")))
        End With
    End Function
End Class
