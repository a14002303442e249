Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports MSXML2
Imports System.Data.OleDb
Partial Public Class clsXML_Old



	Public Function readProperty_Tax_Details(ByVal psNodeName As String, ByRef pvBldgCount As Object) As DataSet

		Dim NodeList As MSXML2.IXMLDOMNodeList
		NodeList = objXML.getElementsByTagName(psNodeName)

		Dim childArray As MSXML2.IXMLDOMNode
		Dim rsChild As DataRow
		Dim rsBuilding As DataRow
		Dim rsFlat As DataRow
		Dim rsShops As DataRow
		Dim rsOffices As DataRow
		Dim rsProfOffice As DataRow

		Dim node As MSXML2.IXMLDOMNode
		Dim childNode As MSXML2.IXMLDOMNode
		Dim flatNode As MSXML2.IXMLDOMNode

		Dim lbExists As Boolean


		Dim findNode As IXMLDOMNode
		For Each node In NodeList
			If node.nodeName = "PROPERTY_TAX_DETAILS" Then
				findNode = node
			End If
		Next

		CreateRecordSetForPropertyTax()
		With rsPropoertyTax
			rsChild = .NewRow
			rsChild.BeginEdit()

			' Only the nine names listed below are copied, each into the column with the same
			' upper-cased name. Any other child is ignored, so no write is made to a column the
			' table lacks.
			For Each childNode In findNode.childNodes
				lbExists = False
				With childNode
					Select Case UCase(.nodeName)
						Case "NO_OF_BUILDINGS"
							lbExists = True
						Case "RESI_AREA"
							lbExists = True
						Case "NON_RESI_AREA"
							lbExists = True
						Case "NO_OF_RESI_TENEMENTS"
							lbExists = True
						Case "NO_OF_SHOP"
							lbExists = True
						Case "NO_OF_PROF_OFFICE"
							lbExists = True
						Case "NO_OF_OFFICE"
							lbExists = True
						Case "NO_OF_NON_RESI_TENEMENTS"
							lbExists = True
						Case "NO_OF_TENEMENTS"
							lbExists = True
					End Select

					If lbExists Then
						rsChild.Item(UCase(.nodeName)) = childNode.text
					End If
				End With

			Next
			' The summary row is added whenever the element has any child at all. If none of the
			' children is recognised, the row is added with every column null.
			If findNode.hasChildNodes() = True Then
				.Rows.Add(rsChild)
				rsChild.AcceptChanges()
			End If
		End With

		' The last BUILDINGS child wins. If there is none, findNode keeps the summary node chosen
		' above, and its own children are walked instead.
		For Each childNode In NodeList.Item(0).childNodes

			If childNode.nodeName = "BUILDINGS" Then
				findNode = childNode
			End If
		Next

		For Each childNode In findNode.childNodes

			With childNode
				Select Case UCase(.nodeName)
					Case "BUILDING"
						With rsBuildingHead

							rsBuilding = .NewRow
							rsBuilding.BeginEdit()
							' The building name comes from the element's second attribute, by
							' position. The same value is written as BLDG_NAME on every flat, shop
							' and office row, which is how those rows point back to their
							' BuildingHead row.
							rsBuilding("NAME") = childNode.attributes.item(1).text
							' The five count elements are copied as text into the columns of the
							' same name. RESI_FLAT and NON_RESI_FLAT are expanded into rows of the
							' detail tables instead.
							For Each childArray In childNode.childNodes
								With childArray
									Select Case UCase(.nodeName)
										Case "RESI_TENE"
											rsBuilding.Item(UCase(childArray.nodeName)) = childArray.text
										Case "SHOP"
											rsBuilding.Item(UCase(childArray.nodeName)) = childArray.text
										Case "PROF_OFFICE"
											rsBuilding.Item(UCase(childArray.nodeName)) = childArray.text
										Case "OFFICE"
											rsBuilding.Item(UCase(childArray.nodeName)) = childArray.text
										Case "NON_RESI_TENE"
											rsBuilding.Item(UCase(childArray.nodeName)) = childArray.text

										Case "RESI_FLAT"
											' One row is added for each child, even if it is not a
											' FLAT. Such a row has all nulls. A FLAT's attributes
											' are read by position: 0 is the number, 1 the carpet
											' area and 2 the BUA, so attribute order in the XML
											' matters.
											For Each node In childArray.childNodes
												With rsFlat
													rsFlat = rsResiFlatDetails.NewRow
													rsFlat.BeginEdit()
													Select Case UCase(node.nodeName)
														Case "FLAT"
															rsFlat("BLDG_NAME") = childNode.attributes.item(1).text
															rsFlat("NO") = node.attributes.item(0).text
															rsFlat("CARPET_AREA") = node.attributes.item(1).text
															rsFlat("BUA") = node.attributes.item(2).text
													End Select
													rsResiFlatDetails.Rows.Add(rsFlat)
													rsFlat.AcceptChanges()
												End With
											Next
										Case "NON_RESI_FLAT"
											For Each node In childArray.childNodes

												' NON_RESI_FLAT groups its flats under SHOP,
												' PROF_OFFICE and OFFICE. Each group's children go
												' to the matching table, using the same positional
												' attribute layout as residential flats. Other group
												' names are skipped.
												Select Case UCase(node.nodeName)
													Case "SHOP"
														For Each flatNode In node.childNodes
															With rsShops
																rsShops = rsShopsDetails.NewRow
																rsShops.BeginEdit()
																Select Case UCase(flatNode.nodeName)
																	Case "FLAT"
																		rsShops("BLDG_NAME") = childNode.attributes.item(1).text
																		rsShops("NO") = flatNode.attributes.item(0).text
																		rsShops("CARPET_AREA") = flatNode.attributes.item(1).text
																		rsShops("BUA") = flatNode.attributes.item(2).text
																End Select
																rsShopsDetails.Rows.Add(rsShops)
																rsShops.AcceptChanges()
															End With
														Next
													Case "PROF_OFFICE"
														For Each flatNode In node.childNodes
															With rsProfOffice
																rsProfOffice = rsProfessionalOfficesDetails.NewRow
																rsProfOffice.BeginEdit()
																Select Case UCase(flatNode.nodeName)
																	Case "FLAT"
																		rsProfOffice("BLDG_NAME") = childNode.attributes.item(1).text
																		rsProfOffice("NO") = flatNode.attributes.item(0).text
																		rsProfOffice("CARPET_AREA") = flatNode.attributes.item(1).text
																		rsProfOffice("BUA") = flatNode.attributes.item(2).text
																End Select
																rsProfessionalOfficesDetails.Rows.Add(rsProfOffice)
																rsProfOffice.AcceptChanges()
															End With
														Next
													Case "OFFICE"
														For Each flatNode In node.childNodes
															With rsOffices
																rsOffices = rsOfficesDetails.NewRow
																rsOffices.BeginEdit()
																Select Case UCase(flatNode.nodeName)
																	Case "FLAT"
																		rsOffices("BLDG_NAME") = childNode.attributes.item(1).text
																		rsOffices("NO") = flatNode.attributes.item(0).text
																		rsOffices("CARPET_AREA") = flatNode.attributes.item(1).text
																		rsOffices("BUA") = flatNode.attributes.item(2).text
																End Select
																rsOfficesDetails.Rows.Add(rsOffices)
																rsOffices.AcceptChanges()
															End With
														Next
												End Select

											Next

									End Select

								End With

							Next
							' The building row is added only after its children have been walked.
							' Its detail rows therefore appear in their tables before it.
							.Rows.Add(rsBuilding)
							rsBuilding.AcceptChanges()
						End With
				End Select
			End With
		Next
		' The count is the number of BUILDING elements actually read, not the NO_OF_BUILDINGS
		' text. For example, two BUILDING elements give 2 even if NO_OF_BUILDINGS says 3.
		pvBldgCount = rsBuildingHead.Rows.Count
		' Callers look up the tables in the returned DataSet by these names, so the spelling must
		' be kept exactly as is.
		rsPropoertyTax.TableName = "PropoertyTax"
		rsBuildingHead.TableName = "BuildingHead"
		rsResiFlatDetails.TableName = "ResiFlatDetails"
		rsShopsDetails.TableName = "ShopsDetails"
		rsOfficesDetails.TableName = "OfficesDetails"
		rsProfessionalOfficesDetails.TableName = "ProfessionalOfficesDetails"

		Dim lds As DataSet
		lds = New DataSet
		lds.Tables.Add(rsPropoertyTax)
		lds.Tables.Add(rsBuildingHead)
		lds.Tables.Add(rsResiFlatDetails)
		lds.Tables.Add(rsShopsDetails)
		lds.Tables.Add(rsOfficesDetails)
		lds.Tables.Add(rsProfessionalOfficesDetails)

		Return lds
	End Function

	''' <summary>
	''' Every column is a string, and column names match the upper-cased XML element names, because
	''' the read code uses the node name as the column key. The four detail tables share one layout
	''' keyed by BLDG_NAME.
	''' </summary>
	Public Function CreateRecordSetForPropertyTax()
		rsPropoertyTax = New DataTable
		With rsPropoertyTax.Columns
			.Add(New DataColumn("NO_OF_BUILDINGS", System.Type.GetType("System.String")))
			.Add(New DataColumn("RESI_AREA", System.Type.GetType("System.String")))
			.Add(New DataColumn("NON_RESI_AREA", System.Type.GetType("System.String")))
			.Add(New DataColumn("NO_OF_RESI_TENEMENTS", System.Type.GetType("System.String")))
			.Add(New DataColumn("NO_OF_SHOP", System.Type.GetType("System.String")))
			.Add(New DataColumn("NO_OF_PROF_OFFICE", System.Type.GetType("System.String")))
			.Add(New DataColumn("NO_OF_OFFICE", System.Type.GetType("System.String")))
			.Add(New DataColumn("NO_OF_NON_RESI_TENEMENTS", System.Type.GetType("System.String")))
			.Add(New DataColumn("NO_OF_TENEMENTS", System.Type.GetType("System.String")))
		End With

		rsBuildingHead = New DataTable
		With rsBuildingHead.Columns
			.Add(New DataColumn("NAME", System.Type.GetType("System.String")))
			.Add(New DataColumn("RESI_TENE", System.Type.GetType("System.String")))
			.Add(New DataColumn("SHOP", System.Type.GetType("System.String")))
			.Add(New DataColumn("PROF_OFFICE", System.Type.GetType("System.String")))
			.Add(New DataColumn("OFFICE", System.Type.GetType("System.String")))
			.Add(New DataColumn("NON_RESI_TENE", System.Type.GetType("System.String")))
		End With

		rsResiFlatDetails = New DataTable
		With rsResiFlatDetails.Columns
			.Add(New DataColumn("BLDG_NAME", System.Type.GetType("System.String")))
			.Add(New DataColumn("NO", System.Type.GetType("System.String")))
			.Add(New DataColumn("CARPET_AREA", System.Type.GetType("System.String")))
			.Add(New DataColumn("BUA", System.Type.GetType("System.String")))
		End With

		rsShopsDetails = New DataTable
		With rsShopsDetails.Columns
			.Add(New DataColumn("BLDG_NAME", System.Type.GetType("System.String")))
			.Add(New DataColumn("NO", System.Type.GetType("System.String")))
			.Add(New DataColumn("CARPET_AREA", System.Type.GetType("System.String")))
			.Add(New DataColumn("BUA", System.Type.GetType("System.String")))
		End With

		rsOfficesDetails = New DataTable
		With rsOfficesDetails.Columns
			.Add(New DataColumn("BLDG_NAME", System.Type.GetType("System.String")))
			.Add(New DataColumn("NO", System.Type.GetType("System.String")))
			.Add(New DataColumn("CARPET_AREA", System.Type.GetType("System.String")))
			.Add(New DataColumn("BUA", System.Type.GetType("System.String")))
		End With

		rsProfessionalOfficesDetails = New DataTable
		With rsProfessionalOfficesDetails.Columns
			.Add(New DataColumn("BLDG_NAME", System.Type.GetType("System.String")))
			.Add(New DataColumn("NO", System.Type.GetType("System.String")))
			.Add(New DataColumn("CARPET_AREA", System.Type.GetType("System.String")))
			.Add(New DataColumn("BUA", System.Type.GetType("System.String")))
		End With

	End Function
	Property rootName() As String
		Get
			rootName = msRootNodeName
		End Get
		Set(ByVal value As String)
			msRootNodeName = value
		End Set
	End Property

	Property InsertBefore() As String
		Get
			InsertBefore = msInsertBefore
		End Get
		Set(ByVal value As String)
			msInsertBefore = value
		End Set
	End Property

	''' <summary>
	''' Returns True when at least one element with this tag name exists anywhere in the document.
	''' If an exception occurs, it is swallowed and the function returns its default, False.
	''' </summary>
	Public Function chkNodeExists(ByVal psNodeName As String) As Boolean

		Dim NodeList As MSXML2.IXMLDOMNodeList
		Try
			NodeList = objXML.getElementsByTagName(psNodeName)
			If NodeList.length = 0 Then
				chkNodeExists = False
			Else

				chkNodeExists = True
			End If


		Catch ex As Exception

		Finally

		End Try

	End Function

	''' <summary>
	''' Reads the first AREADETAILS element. Each AREA_DETAIL child becomes one row: the ID comes
	''' from its first attribute and the three areas come from its first three child nodes, in that
	''' order.
	''' </summary>
	Public Function readAreaDetails() As DataTable

		Dim rsRowAreaDetails As DataRow
		Dim NodeList As MSXML2.IXMLDOMNodeList
		Dim lsConstr As String
		Dim ParentNode As MSXML2.IXMLDOMNode
		Dim node As MSXML2.IXMLDOMNode

		lsConstr = "AREADETAILS"
		NodeList = objXML.getElementsByTagName(lsConstr)
		ParentNode = NodeList.Item(0)
		CreateRecordSetAreaDetails()

		With rsAreaDetails

			For Each node In ParentNode.childNodes
				With node
					Select Case UCase(.nodeName)
						Case "AREA_DETAIL"
							With rsAreaDetails
								rsRowAreaDetails = .NewRow
								rsRowAreaDetails.BeginEdit()
								rsRowAreaDetails.Item("ID") = node.attributes.item(0).text
								' Val parses only the leading numeric text. For example, "12.5 sq"
								' gives 12.5 and text with no number gives 0. The resulting Double
								' is then stored in a Decimal column.
								rsRowAreaDetails.Item("SAT_BARA_UTARA_AREA") = Val(node.childNodes.item(0).text)
								rsRowAreaDetails.Item("PROPERTY_CARD_AREA") = Val(node.childNodes.item(1).text)
								rsRowAreaDetails.Item("DEMARKATION_AREA") = Val(node.childNodes.item(2).text)
								.Rows.Add(rsRowAreaDetails)
								rsRowAreaDetails.AcceptChanges()
							End With
					End Select
				End With
			Next
		End With
		readAreaDetails = rsAreaDetails
	End Function
	''' <summary>
	''' The three area columns are Decimal so callers can do arithmetic on them without converting.
	''' </summary>
	Private Function CreateRecordSetAreaDetails()
		rsAreaDetails = New DataTable
		With rsAreaDetails
			.Columns.Add(New DataColumn("ID", System.Type.GetType("System.String")))
			.Columns.Add(New DataColumn("SAT_BARA_UTARA_AREA", System.Type.GetType("System.Decimal")))
			.Columns.Add(New DataColumn("PROPERTY_CARD_AREA", System.Type.GetType("System.Decimal")))
			.Columns.Add(New DataColumn("DEMARKATION_AREA", System.Type.GetType("System.Decimal")))
		End With

	End Function
	''' <summary>
	''' Reads the first PLOTDETAILS element. Each BLDG_DETAIL child becomes one row, with its ID
	''' from the first attribute. The next five fields are taken from child nodes 0 to 4 by
	''' position, not by name, so the XML must keep NAME, USE, SUBUSE, TYPE, NOOFBED_CAPACITY in
	''' that order.
	''' </summary>
	Public Function readBuildingDetailsAMC() As DataTable

		Dim rsRowBuildingDetailsAMC As DataRow
		Dim NodeList As MSXML2.IXMLDOMNodeList
		Dim lsConstr As String
		Dim ParentNode As MSXML2.IXMLDOMNode
		Dim node As MSXML2.IXMLDOMNode

		lsConstr = "PLOTDETAILS"
		NodeList = objXML.getElementsByTagName(lsConstr)
		ParentNode = NodeList.Item(0)
		CreateRecordSetBuildignDetailsAMC()

		With rsBuildingDetailsAMC

			For Each node In ParentNode.childNodes
				With node
					Select Case UCase(.nodeName)
						Case "BLDG_DETAIL"
							With rsBuildingDetailsAMC
								rsRowBuildingDetailsAMC = .NewRow
								rsRowBuildingDetailsAMC.BeginEdit()
								rsRowBuildingDetailsAMC.Item("ID") = node.attributes.item(0).text
								rsRowBuildingDetailsAMC.Item("NAME") = node.childNodes.item(0).text
								rsRowBuildingDetailsAMC.Item("USE") = node.childNodes.item(1).text
								rsRowBuildingDetailsAMC.Item("SUBUSE") = node.childNodes.item(2).text
								rsRowBuildingDetailsAMC.Item("TYPE") = node.childNodes.item(3).text
								rsRowBuildingDetailsAMC.Item("NOOFBED_CAPACITY") = node.childNodes.item(4).text
								.Rows.Add(rsRowBuildingDetailsAMC)
								rsRowBuildingDetailsAMC.AcceptChanges()
							End With
					End Select
				End With
			Next
		End With
		readBuildingDetailsAMC = rsBuildingDetailsAMC
	End Function
	''' <summary>
	''' All six columns are strings, so NOOFBED_CAPACITY is kept as text rather than parsed.
	''' </summary>
	Private Function CreateRecordSetBuildignDetailsAMC()
		rsBuildingDetailsAMC = New DataTable
		With rsBuildingDetailsAMC
			.Columns.Add(New DataColumn("ID", System.Type.GetType("System.String")))
			.Columns.Add(New DataColumn("NAME", System.Type.GetType("System.String")))
			.Columns.Add(New DataColumn("USE", System.Type.GetType("System.String")))
			.Columns.Add(New DataColumn("SUBUSE", System.Type.GetType("System.String")))
			.Columns.Add(New DataColumn("TYPE", System.Type.GetType("System.String")))
			.Columns.Add(New DataColumn("NOOFBED_CAPACITY", System.Type.GetType("System.String")))
		End With

	End Function

End Class
