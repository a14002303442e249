Option Strict Off
Option Explicit On

Public Class NTVerifyDocument

    ''' <summary>
    ''' Holds the rows being built for the current check. createTable replaces it at the start of
    ''' each CheckSiteVisitObjection call, so a DataSet returned earlier keeps its own table.
    ''' </summary>
    Private ayRptDataTable As New DataTable
    Private ayDS As DataSet

    Public Function checkDocumentAttached(ByVal plProposalID As Long)

    End Function

    ''' <summary>
    ''' Loads the plot details for the proposal, rebuilds the table and adds one row for each flag
    ''' whose value matches its trigger, then one row for each non-blank note. The DataSet gets the
    ''' table only when a record was found. Otherwise it comes back with no tables, so callers must
    ''' check Tables.Count before reading Tables(0).
    ''' </summary>
    Public Function CheckSiteVisitObjection(ByVal plProposalID As Long) As DataSet
        Dim ayNTPlotDetails As New CALRERAPlotDetails
        Dim liArr(18) As Integer
        Dim ayDataSet As New DataSet
        ' Fills the properties of ayNTPlotDetails that the checks below read. When nothing is
        ' loaded, ProposalID stays at or below 0.
        Call ayNTPlotDetails.GetPlotDetailsRecord(plProposalID, 0, 0, "TCDataSource")
        ' Must run before any addRow, because addRow writes into ayRptDataTable. It also drops
        ' rows left over from a previous call on this instance.
        createTable()
        With ayNTPlotDetails
            ' A ProposalID of 0 or less counts as no record: no rows are added and no table is
            ' attached.
            If .ProposalID > 0 Then
                ' This flag has a message for 0 and a different one for 1, so at most one of the
                ' two appears and any other value adds neither. Example: this flag 1,
                ' IsPhysicallyTally 0, every other flag 1 and both notes blank gives three rows:
                ' "not in possession", the plot-area row, and the D P provisions row.
                If .IsPlotNotInPossesion = 0 Then
                    Call addRow("Portion of plot in possession/encroached. ")
                End If
                If .IsPlotNotInPossesion = 1 Then
                    Call addRow("Portion of plot not in possession/encroached. ")
                End If
                If .IsPhysicallyTally = 0 Then
                    Call addRow("Plot area does not tallies with actual on as per site condition. ")
                End If
                If .IsPlotBoundriesTally = 0 Then
                    Call addRow("Plot boudaries does not tallies with site. ")
                End If
                If .IsTreesShownCorrectly = 0 Then
                    Call addRow("Trees are not shown correctly as per site.")
                End If
                If .IsStructAreaTalliesDrwg = 0 Then
                    Call addRow("Existing Structures shown on drawing are not shown correctly as per site.")
                End If
                If .IsHighTentionLocMatchDrwg = 0 Then
                    Call addRow("Location of  high tension line/watercourse location does not  matches with the drawing ")
                End If
                ' Triggers on 1, unlike the checks around it, so this row appears when the flag is
                ' set.
                If .IsDrwgTallyDPRemark = 1 Then
                    Call addRow("Provisions of D P are shown correctly on proposed drawing")
                End If
                If .IsOccupantTenentsTallies = 0 Then
                    Call addRow("Number of occupant/tenants does not tallies with document submitted")
                End If
                If .IsPlotUnderReservation = 0 Then
                    Call addRow("Does plot falls partly under reservation")
                End If
                If .IsResBoundTallies = 0 Then
                    Call addRow("Do reservation boundaries shown on proposed plan tallies with Development Plan")
                End If
                If .IsArchitectPropShifting = 0 Then
                    Call addRow("Architect has proposed shifting of reservation within layout")
                End If
                If .IsResTalliesWithDP = 0 Then
                    Call addRow("Area of reservation tallies with D.P.")
                End If
                If .IsArchPropChangeInFlow = 0 Then
                    Call addRow("Architect has proposed change in flow of Nalla")
                End If
                If .IsReqRoadFrmCenterOfLane = 0 Then
                    Call addRow("Proposal is in congested area, required road width from the centre of lane has shown correctly on drawing")
                End If
                If .IsPropertyTaxRecptSubmited = 0 Then
                    Call addRow("Latest property tax payment receipt & Certificate of discontinuance of water supply are submitted")
                End If
                ' Trim makes blank or whitespace-only notes add no row. The note itself is
                ' appended untrimmed.
                If Not Trim(.SurveyorNote) = "" Then
                    Call addRow("Surveyor Note :- " & .SurveyorNote)
                End If
                If Not Trim(.StateDetails) = "" Then
                    Call addRow("State details of important ferphar of plot :- " & .StateDetails)
                End If
                ' Rows are in the order of the checks above, because each addRow appends.
                ayDataSet.Tables.Add(ayRptDataTable)
            End If
        End With
        Return ayDataSet
    End Function
    ''' <summary>
    ''' Replaces the shared table with a new one that has the single string column DESC, which
    ''' addRow fills.
    ''' </summary>
    Public Function createTable()
        ayRptDataTable = New DataTable
        ayRptDataTable.Columns.Add("DESC", Type.GetType("System.String"))
    End Function
    Public Function addRow(ByVal msSiteVisitObjection As String)
        Dim ayDataRow As DataRow
        ayDataRow = ayRptDataTable.NewRow
        With ayDataRow
            .BeginEdit()
            ' DataTable resolves "Desc" to the DESC column because column-name lookup falls back
            ' to a case-insensitive match.
            .Item("Desc") = msSiteVisitObjection
            .EndEdit()
        End With
        ayRptDataTable.Rows.Add(ayDataRow)
        ' Marks the new row Unchanged, so the table reports no pending Added rows.
        ayDataRow.AcceptChanges()
    End Function
End Class
