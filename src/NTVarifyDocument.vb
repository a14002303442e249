''' <summary>
''' Builds lists of missing documents and of site-visit objections for a proposal, each returned as
''' a DataSet with one single-column table of message rows. CheckVerifyDocument loads the proposal's
''' appendix data and its document checklist. It then applies rules keyed by department (BP or DP),
''' case type, plot area and plot checklist flags, asking CheckDocmentAttached about the loaded
''' checklist and CheckPlotAttached about the database. CheckSiteVisitObjection turns the site visit
''' checklist into an array of flags and maps flag combinations to objection texts. Both public
''' checks write into the shared ayRptDataTable: createTable must run before addRow.
''' </summary>
Public Class NTVarifyDocument
	''' <summary>
	''' Output table for the current check. It starts with no columns, so createTable must give it
	''' the DESC column before addRow can write to it.
	''' </summary>
	Private ayRptDataTable As New System.Data.DataTable
	''' <summary>
	''' Document checklist for the proposal, filled by CheckVerifyDocument and scanned row by row by
	''' CheckDocmentAttached.
	''' </summary>
	Private ayDS As System.Data.DataSet
	Private ayDTPlotCheck As System.Data.DataTable

	''' <summary>
	''' Proposal under check. CheckPlotAttached builds its query from this value, so it must be set
	''' before any plot check runs.
	''' </summary>
	Private ayProposalID As Long

	''' <summary>
	''' Returns a DataSet whose table holds one row per missing document; an empty table means no
	''' rule found a gap. A department other than BP or DP gets only the shared checks near the end.
	''' </summary>
	Public Function CheckVerifyDocument(ByVal plProposalID As Long) As System.Data.DataSet
		Dim ldPlotArea As Double
		Dim liCaseID As Integer
		Dim lsCaseType As String
		Dim rowCount As Integer
		Dim ldoc As New NT_DocumentMaster()
		Dim appendixA As New ProposalAppendixA()
		Dim dsMissingDocuments As New System.Data.DataSet
		' Fills appendixA; PlotArea, CaseType, CaseDept, PahFName, ProposalOtherType and
		' ProposalID are all read from it afterwards.
		appendixA.getCALRERAProposalAppendixA(1, plProposalID)

		ayProposalID = plProposalID
		ldPlotArea = appendixA.PlotArea
		lsCaseType = appendixA.CaseType
		ayDTPlotCheck = appendixA.GetPlotCheckList(plProposalID)

		' A fresh result table is made so that rows from an earlier check on this instance are not
		' carried into this one.
		createTable()

		' Case types 1, 5 and 6 map to checklist case IDs 1, 2 and 6; any other type leaves
		' liCaseID at 0 for the checklist query.
		If lsCaseType = 1 Then
			liCaseID = 1
		End If
		If lsCaseType = 5 Then
			liCaseID = 2
		End If
		If lsCaseType = 6 Then
			liCaseID = 6
		End If
		' The checklist covers every document type and group for the mapped case, ordered by
		' document ID, group and sort ID; CheckDocmentAttached reads its DocumentID and
		' AttachedFlag columns.
		ayDS = ldoc.GetDocumentCheckList(liCaseID, NT_DocumentMaster.DocumentType.All, appendixA.ProposalID, _
										 False, 0, NT_DocumentMaster.DocumentGroup.All, -1, "  NTDM.DocumentID, DocumentGroupID, SortID ")
		'get number of rows.
		rowCount = ayDS.Tables(0).Rows.Count


		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' If BP Case
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		If UCase(appendixA.CaseDept) = "BP" Then
			If lsCaseType = 1 Then
				' 7/12 Utara or Property card
				If CheckDocmentAttached(1) = False And CheckDocmentAttached(2) = False Then
					' Either document 1 or document 2 satisfies this rule; the row is added only
					' when both are missing.
					addRow("7/12 Utara (Extract) or Property Card.")
				End If
				' D. P. Opinion.
				If CheckDocmentAttached(3) = False Then
					addRow("D. P. Opinion.")
				End If

				'  Demarcation Certificate
				If CheckDocmentAttached(11) = False Then
					' The row is added only when document 11 is missing, the case type is 1, the
					' plot area is at least 300, document 4 is missing and plot check 4 is 0. A
					' 350 plot with none attached gets the row; a 299 plot does not.
					If lsCaseType = 1 And ldPlotArea >= 300 And CheckDocmentAttached(4) = False And CheckPlotAttached(4) = 0 Then
						addRow("Demarcation Certificate.")
					End If
				End If

				' Development Zoning Map
				If CheckDocmentAttached(4) = False And CheckDocmentAttached(5) = False And CheckPlotAttached(4) = 0 Then
					addRow("Development Zoning Map.")
				End If

				' Land Acquisition Opinion.
				If CheckDocmentAttached(6) = False Then
					addRow("Land Acquisition Opinion.")
				End If


				' Tax Clearance.
				If CheckDocmentAttached(7) = False Then
					addRow("Tax Clearance Certificate.")
				End If

				' Structural Engineer Appointment
				If CheckDocmentAttached(8) = False Then
					addRow("Structural Engineer Appointment Letter.")
				End If


				' Licenced Architect/Engineer Regn.
				If CheckDocmentAttached(9) = False Then
					addRow("Licenced Architect/Engineer Registration Certificate.")
				End If

				' Title Search Report.
				If ldPlotArea >= 500 Then
					' In BP cases the title search applies only from a plot area of 500 upward;
					' 500 qualifies and 499.9 does not.
					If CheckDocmentAttached(10) = False Then
						addRow("Title Search Report.")
					End If
				End If

				' Development Layout.
				If ldPlotArea >= 2000 Then
					' Document 11 also waives the demarcation rule above, so attaching it clears
					' both rows. The layout itself is required from a plot area of 2000.
					If CheckDocmentAttached(11) = False Then
						addRow("Development Layout.")
					End If
				End If

				' Shapath Patra / Bandhpatra

				If CheckDocmentAttached(61) = False And CheckDocmentAttached(12) = False And ((CheckDocmentAttached(13) = False Or CheckDocmentAttached(14) = False)) Then
					' Nothing is reported if document 61 or 12 is attached, or if both 13 and 14
					' are. Attaching only one of 13 and 14 still produces the row.
					addRow("Shapath Patra/Bandh Patra or (U.L.C. Order  or (Indeminity Bond and Affidavit documents)).")
				End If

				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'  .  FOR COMMON CP & COMMON PLOT - SOCIETY ALOTMENT LETTER.
				If CheckPlotAttached(3) = 1 Then
					' Plot check 3 drives two separate rows, society N.O.C. (document 15) and
					' allotment letter (document 16), and each is reported on its own.
					If CheckDocmentAttached(15) = False Then
						addRow("Society N.O.C.")
					End If
				End If
				If CheckPlotAttached(3) = 1 Then
					If CheckDocmentAttached(16) = False Then
						addRow("Allotment Letter of Society.")
					End If
				End If

				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				If Trim(appendixA.PahFName) <> "" Then
					' Checked only when the appendix has a non-blank PahFName.
					If CheckDocmentAttached(17) = False Then
						addRow("Register PAH Document.")
					End If
				End If

				''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				If CheckPlotAttached(1) = 1 Then
					If CheckDocmentAttached(19) = False Then
						addRow("B-Form.")
					End If
				End If
				' TP Opinion.
				If CheckPlotAttached(1) = 1 Then
					If CheckDocmentAttached(20) = False Then
						addRow("TP Opinion.")
					End If
				End If

				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'  For Common Plot and Renewal and Addition Cases.
				If CheckPlotAttached(6) = 1 And CheckPlotAttached(8) = 1 Then
					' Plot checks 6 and 8 must both be 1.
					If CheckDocmentAttached(21) = False Then
						addRow("Structural Stability Report.")
					End If
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				' For Common Plot and Regularization.
				If CheckPlotAttached(11) = 1 Then
					' In BP cases this rule follows plot check 11; the DP branch uses plot check
					' 10 for the same message.
					If CheckDocmentAttached(1) = False And CheckDocmentAttached(22) = False Then
						addRow("7/12 Utara Extract / MHADA Lease Deed.")
					End If
				End If

				''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				If CheckPlotAttached(12) = 1 Then
					If CheckDocmentAttached(26) = False Then
						addRow("Charity Commisioner's Registartion / N.O.C.")
					End If
				End If

				''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				If CheckPlotAttached(5) = 1 Then
					If CheckDocmentAttached(24) = False Then
						addRow("Fire N.O.C.")
					End If
				End If
				' The two fire rows exclude each other: with plot check 5 set, a missing document
				' 24 gives the Fire N.O.C. row, and document 25 is checked only once 24 is
				' attached.
				If CheckPlotAttached(5) = 1 Then
					If CheckDocmentAttached(24) = True Then
						If CheckDocmentAttached(25) = False Then
							addRow("Join Chief Fire Controller N.O.C.")
						End If
					End If
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''
			End If

			' For renewal (Plan Submission)
			If (lsCaseType = 5) Then
				' In renewal cases these base documents are required only when plot check 1 is
				' set.
				If CheckPlotAttached(1) = 1 Then
					' 7/12 Utara or Property card
					If CheckDocmentAttached(1) = False And CheckDocmentAttached(2) = False Then
						addRow("7/12 Utara (Extract) or Property Card.")
					End If
					' D. P. Opinion.
					If CheckDocmentAttached(3) = False Then
						addRow("D. P. Opinion.")
					End If

					' Tax Clearance.
					If CheckDocmentAttached(7) = False Then
						addRow("Tax Clearance Certificate.")
					End If
					' Structural Engineer Appointment
					If CheckDocmentAttached(8) = False Then
						addRow("Structural Engineer Appointment Letter.")
					End If
					' Licenced Architect/Engineer Regn.
					If CheckDocmentAttached(9) = False Then
						addRow("Licenced Architect/Engineer Registration Certificate.")
					End If

				End If

				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				If CheckPlotAttached(1) = 1 Then

					' This block shares the plot check 1 condition with the one above, so a
					' missing document 3 is already listed; the Select on DESC keeps the D. P.
					' Opinion row from appearing twice.
					If CheckDocmentAttached(3) = False And ayRptDataTable.Select("DESC = 'D. P. Opinion.'").Length = 0 Then
						addRow("D. P. Opinion.")
					End If
					If CheckDocmentAttached(39) = False Then
						addRow("Rent Receipt.")
					End If
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
			End If
			'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
			'If case type is Till CP Layout Stage1
			'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
			If lsCaseType = 6 Then
				'1]	7/12 Utara (Extract) or Property Card
				If CheckDocmentAttached(1) = False And CheckDocmentAttached(2) = False Then
					' Case type 6 needs only the ownership extract, the structural engineer letter
					' and, from a plot area of 2000, the layout.
					addRow("7/12 Utara (Extract) or Property Card.")
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'2]		"	Structural Engineer Appointment letter "
				If CheckDocmentAttached(8) = False Then
					addRow("Structural Engineer Appointment Letter.")
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'If Plot area >=2000 

				If ldPlotArea >= 2000 Then
					If CheckDocmentAttached(11) = False Then
						addRow("Development Layout.")
					End If
				End If

				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
			End If

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' 	If DP Case
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		ElseIf UCase(appendixA.CaseDept) = "DP" Then
			'if case type is CP Final 
			If (lsCaseType = 1) Then

				'1]	7/12 Utara (Extract) or Property Card
				If CheckDocmentAttached(1) = False And CheckDocmentAttached(2) = False Then
					' DP rules cover case type 1 only; other DP case types get only the shared
					' checks after this branch.
					addRow("7/12 Utara (Extract) or Property Card.")
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'2]	Demarcation Certificate
				If CheckDocmentAttached(11) = False Then
					If lsCaseType = 1 And ldPlotArea >= 300 And CheckDocmentAttached(4) = False And CheckPlotAttached(4) = 0 Then
						addRow("Demarcation Certificate.")
					End If
				End If

				''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'3]	Development Zoning Map.
				If CheckDocmentAttached(4) = False And CheckDocmentAttached(5) = False And CheckPlotAttached(4) = 0 Then
					addRow("Development Zoning Map.")
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'4]		"	Tax Clearance Certificate "	
				If CheckDocmentAttached(7) = False Then
					addRow("Tax Clearance Certificate.")
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'5] Licenced Architect/Engineer Reg. Certificate

				If CheckDocmentAttached(9) = False Then
					addRow("Licenced Architect/Engineer Registration Certificate.")

				End If
				''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'6]	"	Title Search Report "	
				If CheckDocmentAttached(10) = False Then
					' Unlike the BP branch, DP requires the title search report at any plot area.
					addRow("Title Search Report.")
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'7]		"	Shapath Patra / Bandhpatra (Owner + Architect) "
				'Indemnity bond + Affidavit document 

				If CheckDocmentAttached(61) = False And CheckDocmentAttached(12) = False And ((CheckDocmentAttached(13) = False Or CheckDocmentAttached(14) = False)) Then
					addRow("Shapath Patra/Bandh Patra or (U.L.C. Order  or (Indeminity Bond and Affidavit documents)).")
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'8]  For Common CP & Common Plot -
				' Allotment Letter of Society.
				
				If CheckPlotAttached(3) = 1 Then
					' Under plot check 3, DP asks only for the allotment letter and not for the
					' society N.O.C.
					If CheckDocmentAttached(16) = False Then
						addRow("Allotment Letter of Society.")
					End If
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'9]   B-Form + TP Opinion
				If CheckPlotAttached(1) = 1 Then
					If CheckDocmentAttached(19) = False Then
						addRow("B-Form.")
					End If
				End If
				If CheckPlotAttached(1) = 1 Then
					If CheckDocmentAttached(20) = False Then
						addRow("TP Opinion.")
					End If
				End If

				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'10]		"	Register PAH Document "	
				If Trim(appendixA.PahFName) <> "" Then
					If CheckDocmentAttached(17) = False Then
						addRow("Register PAH Document.")
					End If
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'11]	"	7/12 Utara Extract / MHADA Lease Deed		"		
				If CheckPlotAttached(10) = 1 Then
					If CheckDocmentAttached(1) = False And CheckDocmentAttached(22) = False Then
						addRow("7/12 Utara Extract / MHADA Lease Deed.")
					End If
				End If
				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
				'12]		"	Charity Commisioner's Registartion / N.O.C		"		
				If CheckPlotAttached(12) = 1 Then
					If CheckDocmentAttached(26) = False Then
						addRow("Charity Commisioner's Registartion / N.O.C.")
					End If
				End If
				''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

			End If

		End If
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(12) = 1 Then
			' These checks run after the branch for every department and case type, so their rows
			' always follow the branch-specific ones.
			If CheckDocmentAttached(62) = False Then
				addRow("Trust Resolution.")
			End If
		End If
		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(14) = 1 Then
			' Plot check 14 triggers three separate rows: traffic police (document 63), structural
			' committee (document 64) and, further down, the super high rise concession (document
			' 78).
			If CheckDocmentAttached(63) = False Then
				addRow("Traffic Police NOC.")
			End If
		End If
		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(14) = 1 Then
			If CheckDocmentAttached(64) = False Then
				addRow("Structural committee NOC.")
			End If
		End If
		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(15) = 1 Then
			If CheckDocmentAttached(65) = False Then
				addRow("Health  NOC.")
			End If
		End If
		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(26) = 1 Then
			If CheckDocmentAttached(66) = False Then
				addRow("Labour Commission  NOC.")
			End If
		End If
		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(16) = 1 Then
			If CheckDocmentAttached(67) = False Then
				addRow("Archiological Dept NOC.")
			End If
		End If
		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(17) = 1 Then
			If CheckDocmentAttached(68) = False Then
				addRow("Heritage Committee NOC.")
			End If
		End If
		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(18) = 1 Then
			If CheckDocmentAttached(69) = False Then
				addRow("Collector NOC.")
			End If
		End If
		'''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(19) = 1 Then
			If CheckDocmentAttached(70) = False Then
				addRow("Irrigation dept NOC.")
			End If
		End If
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(21) = 1 Then
			If CheckDocmentAttached(72) = False Then
				addRow("Airport authority NOC.")
			End If
		End If
		''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(22) = 1 Then
			' Under plot check 22 the trimmed ProposalOtherType picks one document: "4" asks for
			' 73, "7" for 74, "2" for 75 and "3" for 76. Any other value adds nothing.
			If Trim(appendixA.ProposalOtherType) = "4" Then
				If CheckDocmentAttached(73) = False Then
					addRow("Letter of intent.")
				End If
			End If
		End If
		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(22) = 1 Then
			If Trim(appendixA.ProposalOtherType) = "7" Then
				If CheckDocmentAttached(74) = False Then
					addRow("4 star / 5 star hotel NOC.")
				End If
			End If
		End If
		'''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(22) = 1 Then
			If Trim(appendixA.ProposalOtherType) = "2" Then
				If CheckDocmentAttached(75) = False Then
					addRow("Charitable educational institute.")
				End If
			End If
		End If
		'''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(22) = 1 Then
			If Trim(appendixA.ProposalOtherType) = "3" Then
				If CheckDocmentAttached(76) = False Then
					addRow("Charitable hospitable building.")
				End If
			End If
		End If
		''''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(24) = 1 Then
			If CheckDocmentAttached(77) = False Then
				addRow("State govt NOC for religious structure.")
			End If
		End If
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(14) = 1 Then
			If CheckDocmentAttached(78) = False Then
				addRow("Govt approval for conession in case of super high rise.")
			End If
		End If
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		If CheckPlotAttached(25) = 1 Then
			If CheckDocmentAttached(79) = False Then
				addRow("PHADA NOC.")
			End If
		End If
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

		dsMissingDocuments.Tables.Add(ayRptDataTable)
		' The shared table now belongs to this DataSet. A DataTable can sit in only one DataSet,
		' so the next check depends on the new table that createTable makes.
		Return dsMissingDocuments
	End Function
	''' <summary>
	''' Reads the Checked value for one plot checklist item of ayProposalID from
	''' ELLANO_PlotCheckList and converts it to Integer; callers treat 1 as set and 0 as not set. On
	''' an exception the error is logged and the function ends without a Return, giving 0.
	''' </summary>
	Private Function CheckPlotAttached(ByVal plPlotCheckValueID As Long) As Integer
		Dim lsql As New System.Text.StringBuilder
		Try
			lsql.Append(" Select Checked From ELLANO_PlotCheckList ").Append(" where ProposalID = ").Append(ayProposalID).Append(" AND PlotCheckValue = ").Append(plPlotCheckValueID)
			Return CType(RALNETEC.DataAccess.clsDataAccessFunctions.GetValue(lsql.ToString, "TCDataSource"), Integer)
		Catch lException As Exception
			RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetPlotCheckList", lException.Message)
		Finally
			lsql = Nothing
		End Try
	End Function

	''' <summary>
	''' Scans every row of ayDS for plDocID. If several rows share the ID, the last row's
	''' AttachedFlag decides; ayDS must already be loaded by CheckVerifyDocument.
	''' </summary>
	Private Function CheckDocmentAttached(ByVal plDocID As Long) As Boolean
		Dim i As Integer
		Dim llflag As Boolean
		Dim li As Integer
		For i = 0 To ayDS.Tables(0).Rows.Count - 1
			With ayDS.Tables(0)
				If .Rows(i).Item("DocumentID") = plDocID Then
					llflag = .Rows(i).Item("AttachedFlag")
					li = 1
				End If
			End With
		Next

		' li is set only on a match, so a document ID absent from the checklist counts as not
		' attached.
		If li <> 1 Then
			llflag = 0
		End If
		Return llflag

	End Function

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' check Residential Site Visit
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Public Function CheckSiteVisitObjection(ByVal plProposalID As Long) As System.Data.DataSet
		' Returns a DataSet whose table holds one row per objection derived from the site visit
		' checklist of plProposalID.
		Dim ldsSVOCheck As New System.Data.DataSet
		Dim lsvo As New BP_SiteVisitDetails
		Dim ldtSiteVisitObjection As System.Data.DataTable
		Dim llChecked As Boolean
		Dim liSiteVisitID As Integer
		' An upper bound of 18 gives 19 flags, indexes 0 to 18, one for each SiteVisitID from 1 to
		' 19.
		Dim liSVOArray(18) As Integer
		Dim i As Integer
		ldtSiteVisitObjection = lsvo.getSiteVistCheckList(plProposalID, -1, -1, -1, -1, -1, 0, 0, "", " SortID ")
		For i = 0 To UBound(liSVOArray) - 1
			liSVOArray(i) = 0
		Next
		For i = 0 To ldtSiteVisitObjection.Rows.Count - 1
			' SiteVisitID n sets index n - 1, so ID 5 sets liSVOArray(4). An ID below 1 or above
			' 19 raises an index error, which is not caught here.
			liSiteVisitID = ldtSiteVisitObjection.Rows(i).Item("SiteVisitID")
			llChecked = ldtSiteVisitObjection.Rows(i).Item("Checked")
			If llChecked = True Then
				liSVOArray(liSiteVisitID - 1) = 1
			Else
				liSVOArray(liSiteVisitID - 1) = 0
			End If
		Next
		' The result table is reset only after the checklist is read; a DataSet returned earlier
		' keeps its own table.
		createTable()
		' With no checklist rows nothing is reported, not even the rules that fire on a 0 flag.
		If ldtSiteVisitObjection.Rows.Count <> 0 Then
			If liSVOArray(0) = 1 Then
				addRow("Site is not clean and hyginic.")
			End If
			If liSVOArray(1) = 1 Then
				addRow("Water Course is flowing across Site.")
			End If

			' This row needs index 1 set, so it can appear only together with the water course
			' row.
			If liSVOArray(2) = 0 And liSVOArray(1) = 1 Then
				addRow("There are not enough drains on the site, construction is getting damped constantly.")
			End If

			If liSVOArray(3) = 1 Then
				addRow("Site is filled with offensive material.")
			End If

			' This rule fires on an unset flag: the row is added when index 4 is 0, and index 8
			' below works the same way.
			If liSVOArray(4) = 0 Then
				' plot not approved 	 
				addRow("Site is not approved for building construction.")
			End If

			If liSVOArray(5) = 1 Then
				addRow("Site level is below Highest Flood Level, N.O.C. from Irrigation department is required.")
			End If

			If liSVOArray(6) = 1 Then
				addRow("Site is listed as Heritage Structure, do comply with the N.O.C. from Heritage Committee.")
			End If

			If liSVOArray(7) = 1 Then
				addRow("Site is within the structure identified by $Archeological Department$, Please comply with N.O.C. from concerned department for construction.")
			End If

			If liSVOArray(8) = 0 Then
				addRow("Proper access to the site is not developed.")
			End If

			' Rules like this pair a set flag with an unset one: index 9 = 1 with index 10 = 0
			' reports a steep slope, while 9 = 1 with 10 = 1 reports nothing.
			If liSVOArray(9) = 1 And liSVOArray(10) = 0 Then
				addRow("The slope of plot is too steep.")
			End If

			' Reported only when indexes 11 and 12 are both unset.
			If liSVOArray(11) = 0 And liSVOArray(12) = 0 Then
				addRow("The existing structure at Site is not represented properly in proposed plan.")
			End If

			If liSVOArray(13) = 1 Then
				addRow("There are trees on the site obstructing the construction area.")
			End If

			' Indexes 14 and 15 must both be set.
			If liSVOArray(14) = 1 And liSVOArray(15) = 1 Then
				addRow("No direct access is allowed from front side.")
			End If

			If liSVOArray(16) = 1 And liSVOArray(17) = 0 Then
				addRow("Water source present on the site, neccessary care required to be taken.")
			End If

		End If
		ldsSVOCheck.Tables.Add(ayRptDataTable)
		Return ldsSVOCheck
	End Function
	''' <summary>
	''' Appends one message row to ayRptDataTable after createTable has run. "Desc" reaches the DESC
	''' column because DataRow name lookup falls back to a case-insensitive match. AcceptChanges
	''' leaves the row in the Unchanged state.
	''' </summary>
	Public Function addRow(ByVal msSiteVisitObjection As String)
		Dim yRow As System.Data.DataRow
		yRow = ayRptDataTable.NewRow()
		yRow.BeginEdit()
		yRow("Desc") = msSiteVisitObjection
		yRow.EndEdit()
		ayRptDataTable.Rows.Add(yRow)
		yRow.AcceptChanges()
	End Function

	''' <summary>
	''' The table is replaced rather than cleared, so tables already returned in earlier DataSets
	''' keep their rows.
	''' </summary>
	Public Function createTable()
		ayRptDataTable = New System.Data.DataTable
		ayRptDataTable.Columns.Add("DESC", System.Type.GetType("System.String"))
	End Function
End Class
