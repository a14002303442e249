Imports RALNETEC.DataAccess

#Region "NT_PLot Subdivision Class"
''' <summary>
''' Holds one row of NT_PlotSubdivision for a proposal; the property values are what Save writes,
''' and GetNTPlotSubdivisionByID hands back a separate, newly filled instance rather than loading
''' values into the one it is called on.
''' </summary>
Public Class NTPlotSubdivision
#Region "Local Variable Declaration"
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero marks a record not yet stored: Save inserts while this is 0 or below and updates once
    ''' it is above zero, so an existing row must be loaded (or this ID set) before saving changes
    ''' to it.
    ''' </summary>
    Private mlDivisionID As Long = 0
    Private mdPlotArea As Double = 0.0
    Private msOutwardNo As String = ""
    Private msDivisionRemarks As String = ""
    ''' <summary>
    ''' This default is what gets written as DivisionDate when PlotSubdivisionDate is never set.
    ''' </summary>
    Private mdDivisionDate As Date = #1/1/1900#
#End Region

#Region "Property Procedures"
    Public Property PlotSubdivisionID() As Long
        Get
            Return mlDivisionID
        End Get
        Set(ByVal Value As Long)
            mlDivisionID = Value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property PlotArea() As Double
        Get
            Return mdPlotArea
        End Get
        Set(ByVal Value As Double)
            mdPlotArea = Value
        End Set
    End Property
    Public Property OutwardNo() As String
        Get
            Return msOutwardNo
        End Get
        Set(ByVal Value As String)
            msOutwardNo = Value
        End Set
    End Property
    Public Property PlotSubdivisionDate() As Date
        Get
            Return mdDivisionDate
        End Get
        Set(ByVal Value As Date)
            mdDivisionDate = Value
        End Set
    End Property
    Public Property PlotSubdivisionRemarks() As String
        Get
            Return msDivisionRemarks
        End Get
        Set(ByVal Value As String)
            msDivisionRemarks = Value
        End Set
    End Property
#End Region

#Region "Private Methods To : Create,Update"
    ''' <summary>
    ''' Inserts the current field values as a new row between BeginTrans and CommitTrans, and
    ''' returns the value AddData gives back, which is also kept as the division ID. For example, a
    ''' new object whose AddData result is 57 ends with mlDivisionID = 57, so its next Save goes
    ''' through UpdateNTPlotSubdivision with WHERE DivisionID = 57.
    ''' </summary>
    Private Function CreateNTPlotSubdivision()
        Dim sSQL As New System.Text.StringBuilder
        Dim blnStarted As Boolean
        Try
            ' ProposalID and PlotArea are appended as they are, while the outward number, date and
            ' remarks each pass through GetQuote with False; the column list and the VALUES list
            ' must stay in the same order when a column is added.
            sSQL.Append("INSERT INTO NT_PlotSubdivision").Append("(ProposalID, OutwardNo,").Append("PlotArea, DivisionDate,").Append("DivisionRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(DataAccess.clsFunctions.GetQuote(msOutwardNo, False) & ", ").Append(mdPlotArea & ", ").Append(DataAccess.clsFunctions.GetQuote(mdDivisionDate, False) & ", ").Append(DataAccess.clsFunctions.GetQuote(msDivisionRemarks, False) & ")")
            ' The SQL is built before the transaction begins, so blnStarted stays False if
            ' anything fails earlier, and that same flag is handed to both CommitTrans and
            ' RollBackTrans.
            blnStarted = DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            mlDivisionID = DataAccess.clsDataAccessFunctions.AddData(sSQL.ToString(), "NT_PlotSubdivision", "TCDataSource", Nothing)
            CreateNTPlotSubdivision = mlDivisionID
            ' The ID is stored before the commit, so if CommitTrans throws, the handler below
            ' still rolls back and resets the ID to 0.
            DataAccess.clsDataAccessFunctions.CommitTrans(blnStarted, "TCDataSource")
        Catch ex As Exception
            ' On any failure the result and the stored ID both go back to 0, so Save reports 0 and
            ' a later Save attempts an insert again instead of an update.
            DataAccess.clsDataAccessFunctions.RollBackTrans(blnStarted, "TCDataSource")
            CreateNTPlotSubdivision = 0
            mlDivisionID = 0
            ' The error is only logged, not rethrown, so callers must check for a 0 result to
            ' detect a failed create.
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPlotSubdivision", "CreateNTPlotSubdivision", ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Filters by proposal and, when plDivisionID is non-zero, by that division too, then returns a
    ''' fresh object whose ProposalID equals the argument. With no matching row the object keeps its
    ''' defaults (ID 0), so calling Save on it inserts a new row for that proposal; with several
    ''' matches only the first row returned is used.
    ''' </summary>
    Public Function GetNTPlotSubdivisionByID(ByVal plProposalID As Long, Optional ByVal plDivisionID As Long = 0) As Object
        Dim sSQL As New System.Text.StringBuilder
        Dim ActiveRS As Data.DataTable
        Dim lyNTDivision As NTPlotSubdivision
        Try
            sSQL.Append("SELECT DivisionID, ProposalID,").Append("OutwardNo, PlotArea,").Append("DivisionDate, DivisionRemarks").Append(" FROM NT_PlotSubdivision").Append(" WHERE ProposalID = ").Append(plProposalID)
            ' Zero means any division of this proposal; the query has no ORDER BY, so which row
            ' comes first is then left to the database.
            If plDivisionID <> 0 Then
                sSQL.Append(" AND DivisionID = ").Append(plDivisionID)
            End If
            ' Tables(0) is the first table of the returned DataSet; an exception raised here or
            ' while reading it is caught below.
            ActiveRS = DataAccess.clsDataAccessFunctions.GetData(sSQL.ToString(), "", Nothing, "TCDataSource", Nothing).Tables(0)
            lyNTDivision = New NTPlotSubdivision
            ' ProposalID is set before the row check so that even an empty result gives an object
            ' tied to the requested proposal.
            lyNTDivision.ProposalID = plProposalID
            If ActiveRS.Rows.Count <> 0 Then
                Call Initialise_NTPlotSubdivision(lyNTDivision, ActiveRS.Rows(0))
            End If
            GetNTPlotSubdivisionByID = lyNTDivision
        Catch ex As Exception
            ' After logging, the function result is still Nothing, so callers get Nothing rather
            ' than an empty object on error.
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPlotSubdivision", "GetNTPlotSubdivisionByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies one row's columns into the given object through its properties; each value is
    ''' converted implicitly, so a DBNull in any of these columns raises a cast error, which
    ''' GetNTPlotSubdivisionByID catches and logs before returning Nothing.
    ''' </summary>
    Private Sub Initialise_NTPlotSubdivision(ByRef pyNTDivision As BPAMS.NTPlotSubdivision, ByVal pdtNTDivision As Data.DataRow)
        With pyNTDivision
            .PlotSubdivisionID = pdtNTDivision("DivisionID")
            .ProposalID = pdtNTDivision("ProposalID")
            .PlotArea = pdtNTDivision("PlotArea")
            .PlotSubdivisionDate = pdtNTDivision("DivisionDate")
            .OutwardNo = pdtNTDivision("OutwardNo")
            .PlotSubdivisionRemarks = pdtNTDivision("DivisionRemarks")
        End With
    End Sub
#Region "Private Methods To : Create,Update"
    ''' <summary>
    ''' Rewrites every data column, ProposalID included, of the row whose DivisionID equals
    ''' mlDivisionID, and returns what UpdateData gives back; Save reaches it only when that ID is
    ''' above zero.
    ''' </summary>
    Private Function UpdateNTPlotSubdivision()
        Dim sSQL As New System.Text.StringBuilder
        Dim blnStarted As Boolean
        Try

            ' The WHERE clause uses the stored ID, so changing PlotSubdivisionID before Save
            ' redirects the update to another row.
            sSQL.Append("UPDATE NT_PlotSubdivision ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("OutwardNo = ").Append(DataAccess.clsFunctions.GetQuote(msOutwardNo, False) & ", ").Append("PlotArea = ").Append(mdPlotArea & ", ").Append("DivisionDate = ").Append(DataAccess.clsFunctions.GetQuote(mdDivisionDate, False) & ", ").Append("DivisionRemarks = ").Append(DataAccess.clsFunctions.GetQuote(msDivisionRemarks, False)).Append(" WHERE DivisionID  = ").Append(mlDivisionID)
            blnStarted = DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTPlotSubdivision = DataAccess.clsDataAccessFunctions.UpdateData(sSQL.ToString, "TCDataSource", Nothing)
            DataAccess.clsDataAccessFunctions.CommitTrans(blnStarted, "TCDataSource")
        Catch ex As Exception
            ' Unlike the create path, the result is not set here, so a failed update makes Save
            ' return Nothing instead of 0.
            DataAccess.clsDataAccessFunctions.RollBackTrans(blnStarted, "TCDataSource")
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPlotSubdivision", "UpdateNTPlotSubdivision", ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Chooses update or insert purely on the ID field; no lookup confirms the row exists, so a
    ''' positive ID with no matching row still goes to UpdateData.
    ''' </summary>
    Public Function Save()
        If mlDivisionID > 0 Then
            Save = UpdateNTPlotSubdivision()
        Else
            Save = CreateNTPlotSubdivision()
        End If
    End Function

End Class
#End Region

#Region "NT_PlotAmalgamation Class"

''' <summary>
''' Same shape as NTPlotSubdivision but backed by NT_PlotAmalgamation, whose key column is AmlgID
''' and whose date and remarks columns are AmlgDate and AmlgRemarks.
''' </summary>
Public Class NTPlotAmalgamation

#Region "Local Variable Declaration"
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means unsaved; Save inserts until an ID above zero is stored here and updates after
    ''' that.
    ''' </summary>
    Private mlAmlgID As Long = 0
    Private mdPlotArea As Double = 0.0
    Private msOutwardNo As String = ""
    Private msAmlgRemarks As String = ""
    ''' <summary>
    ''' Written as AmlgDate when PlotAmalgamationDate is never set.
    ''' </summary>
    Private mdAmlgDate As Date = #1/1/1900#
#End Region

#Region "Property Procedures"
    Public Property PlotAmalgamationID() As Long
        Get
            Return mlAmlgID
        End Get
        Set(ByVal Value As Long)
            mlAmlgID = Value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property PlotArea() As Double
        Get
            Return mdPlotArea
        End Get
        Set(ByVal Value As Double)
            mdPlotArea = Value
        End Set
    End Property
    Public Property OutwardNo() As String
        Get
            Return msOutwardNo
        End Get
        Set(ByVal Value As String)
            msOutwardNo = Value
        End Set
    End Property
    Public Property PlotAmalgamationDate() As Date
        Get
            Return mdAmlgDate
        End Get
        Set(ByVal Value As Date)
            mdAmlgDate = Value
        End Set
    End Property
    Public Property PlotAmalgamationRemarks() As String
        Get
            Return msAmlgRemarks
        End Get
        Set(ByVal Value As String)
            msAmlgRemarks = Value
        End Set
    End Property
#End Region

#Region "Private Methods To : Create,Update"
    ''' <summary>
    ''' Builds the insert from the fields, runs it between BeginTrans and CommitTrans, and stores
    ''' AddData's result in mlAmlgID so the object switches to update mode on its next Save if that
    ''' result is above zero.
    ''' </summary>
    Private Function CreateNTPlotAmalgamation()
        Dim sSQL As New System.Text.StringBuilder
        Dim blnStarted As Boolean
        Try
            ' Column list and VALUES must stay in the same order: ProposalID, OutwardNo, PlotArea,
            ' AmlgDate, AmlgRemarks.
            sSQL.Append("INSERT INTO NT_PlotAmalgamation").Append("(ProposalID, OutwardNo,").Append("PlotArea, AmlgDate,").Append("AmlgRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(DataAccess.clsFunctions.GetQuote(msOutwardNo, False) & ", ").Append(mdPlotArea & ", ").Append(DataAccess.clsFunctions.GetQuote(mdAmlgDate, False) & ", ").Append(DataAccess.clsFunctions.GetQuote(msAmlgRemarks, False) & ")")
            blnStarted = DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            mlAmlgID = DataAccess.clsDataAccessFunctions.AddData(sSQL.ToString(), "NT_PlotAmalgamation", "TCDataSource", Nothing)
            CreateNTPlotAmalgamation = mlAmlgID
            DataAccess.clsDataAccessFunctions.CommitTrans(blnStarted, "TCDataSource")
        Catch ex As Exception
            ' Resetting mlAmlgID keeps a failed insert from leaving the object in update mode.
            DataAccess.clsDataAccessFunctions.RollBackTrans(blnStarted, "TCDataSource")
            CreateNTPlotAmalgamation = 0
            mlAmlgID = 0
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPlotAmalgamation", "CreateNTPlotAmalgamation", ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Filters on plAmlgID only when it is non-zero; the object returned carries the requested
    ''' ProposalID even when no row matched, and the result is Nothing if an exception was logged.
    ''' </summary>
    Public Function GetNTPlotAmalgamationByID(ByVal plProposalID As Long, Optional ByVal plAmlgID As Long = 0) As Object
        Dim sSQL As New System.Text.StringBuilder
        Dim ActiveRS As Data.DataTable
        Dim lyNTAmlg As NTPlotAmalgamation
        Try
            sSQL.Append("SELECT AmlgID, ProposalID,").Append("OutwardNo, PlotArea,").Append("AmlgDate, AmlgRemarks").Append(" FROM NT_PlotAmalgamation").Append(" WHERE ProposalID = ").Append(plProposalID)
            If plAmlgID <> 0 Then
                sSQL.Append(" AND AmlgID = ").Append(plAmlgID)
            End If
            ActiveRS = DataAccess.clsDataAccessFunctions.GetData(sSQL.ToString(), "", Nothing, "TCDataSource", Nothing).Tables(0)
            lyNTAmlg = New NTPlotAmalgamation
            lyNTAmlg.ProposalID = plProposalID
            ' Only the first row is read; any further rows for the same proposal are ignored.
            If ActiveRS.Rows.Count <> 0 Then
                Call Initialise_NTPlotAmalgamation(lyNTAmlg, ActiveRS.Rows(0))
            End If
            GetNTPlotAmalgamationByID = lyNTAmlg
        Catch ex As Exception
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPlotAmalgamation", "GetNTPlotAmalgamationByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A DBNull in any of the six columns fails conversion to the property type, and the caller's
    ''' handler logs it.
    ''' </summary>
    Private Sub Initialise_NTPlotAmalgamation(ByRef pyNTAmlg As BPAMS.NTPlotAmalgamation, ByVal pdtNTAmlg As Data.DataRow)
        With pyNTAmlg
            .PlotAmalgamationID = pdtNTAmlg("AmlgID")
            .ProposalID = pdtNTAmlg("ProposalID")
            .PlotArea = pdtNTAmlg("PlotArea")
            .PlotAmalgamationDate = pdtNTAmlg("AmlgDate")
            .OutwardNo = pdtNTAmlg("OutwardNo")
            .PlotAmalgamationRemarks = pdtNTAmlg("AmlgRemarks")
        End With
    End Sub
#Region "Private Methods To : Create,Update"
    ''' <summary>
    ''' Overwrites all five data columns for the row keyed by mlAmlgID and returns UpdateData's
    ''' result, or Nothing if an exception was logged.
    ''' </summary>
    Private Function UpdateNTPlotAmalgamation()
        Dim sSQL As New System.Text.StringBuilder
        Dim blnStarted As Boolean
        Try

            sSQL.Append("UPDATE NT_PlotAmalgamation ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("OutwardNo = ").Append(DataAccess.clsFunctions.GetQuote(msOutwardNo, False) & ", ").Append("PlotArea = ").Append(mdPlotArea & ", ").Append("AmlgDate = ").Append(DataAccess.clsFunctions.GetQuote(mdAmlgDate, False) & ", ").Append("AmlgRemarks = ").Append(DataAccess.clsFunctions.GetQuote(msAmlgRemarks, False)).Append(" WHERE AmlgID  = ").Append(mlAmlgID)
            blnStarted = DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTPlotAmalgamation = DataAccess.clsDataAccessFunctions.UpdateData(sSQL.ToString, "TCDataSource", Nothing)
            DataAccess.clsDataAccessFunctions.CommitTrans(blnStarted, "TCDataSource")
        Catch ex As Exception
            DataAccess.clsDataAccessFunctions.RollBackTrans(blnStarted, "TCDataSource")
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPlotAmalgamation", "UpdateNTPlotAmalgamation", ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Example: after GetNTPlotAmalgamationByID finds a row with AmlgID 12, Save on that object
    ''' runs the update WHERE AmlgID = 12; on an object whose lookup found nothing, Save inserts.
    ''' </summary>
    Public Function Save()
        If mlAmlgID > 0 Then
            Save = UpdateNTPlotAmalgamation()
        Else
            Save = CreateNTPlotAmalgamation()
        End If
    End Function

End Class
#End Region

#Region "NT_OwnerPAHAffdvtWater Class"

''' <summary>
''' Same pattern for NT_OwnerPAHAffdvtWater, without a plot area: the data columns are ProposalID,
''' OutwardNo, AffidavitDate and AffidavitRemarks, keyed by AffidavitID.
''' </summary>
Public Class NTOwnerPAHAffidavitWater

#Region "Local Variable Declaration"
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Exposed as AffidavitID; zero or below sends Save to the insert path.
    ''' </summary>
    Private mlWaterAffidavitID As Long = 0
    Private msOutwardNo As String = ""
    Private msAffidavitRemarks As String = ""
    ''' <summary>
    ''' Written as AffidavitDate when that property is never set.
    ''' </summary>
    Private msAffidavitDate As Date = #1/1/1900#
#End Region

#Region "Property Procedures"
    Public Property AffidavitID() As Long
        Get
            Return mlWaterAffidavitID
        End Get
        Set(ByVal Value As Long)
            mlWaterAffidavitID = Value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property OutwardNo() As String
        Get
            Return msOutwardNo
        End Get
        Set(ByVal Value As String)
            msOutwardNo = Value
        End Set
    End Property
    Public Property AffidavitDate() As Date
        Get
            Return msAffidavitDate
        End Get
        Set(ByVal Value As Date)
            msAffidavitDate = Value
        End Set
    End Property
    Public Property AffidavitRemarks() As String
        Get
            Return msAffidavitRemarks
        End Get
        Set(ByVal Value As String)
            msAffidavitRemarks = Value
        End Set
    End Property
#End Region

#Region "Private Methods To : Create,Update"
    ''' <summary>
    ''' Same insert-then-store-ID flow; the value AddData returns is kept in mlWaterAffidavitID and
    ''' returned, or both are set to 0 on failure.
    ''' </summary>
    Private Function CreateNTWaterAffidavit()
        Dim sSQL As New System.Text.StringBuilder
        Dim blnStarted As Boolean
        Try
            ' Four columns only; the outward number, date and remarks go through GetQuote, and
            ' ProposalID is appended as a number.
            sSQL.Append("INSERT INTO NT_OwnerPAHAffdvtWater").Append("(ProposalID, OutwardNo,").Append("AffidavitDate, AffidavitRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(DataAccess.clsFunctions.GetQuote(msOutwardNo, False) & ", ").Append(DataAccess.clsFunctions.GetQuote(msAffidavitDate, False) & ", ").Append(DataAccess.clsFunctions.GetQuote(msAffidavitRemarks, False) & ")")
            blnStarted = DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            mlWaterAffidavitID = DataAccess.clsDataAccessFunctions.AddData(sSQL.ToString(), "NT_OwnerPAHAffdvtWater", "TCDataSource", Nothing)
            CreateNTWaterAffidavit = mlWaterAffidavitID
            DataAccess.clsDataAccessFunctions.CommitTrans(blnStarted, "TCDataSource")
        Catch ex As Exception
            DataAccess.clsDataAccessFunctions.RollBackTrans(blnStarted, "TCDataSource")
            CreateNTWaterAffidavit = 0
            mlWaterAffidavitID = 0
            ' Log entries for this class use "NTWaterAffidavit" as the class name, so search the
            ' error log under that name rather than the type name.
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterAffidavit", "CreateNTWaterAffidavit", ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns a new object for the proposal, filled from the first matching row if any; a non-zero
    ''' plWaterAffidavitID narrows the match to that affidavit.
    ''' </summary>
    Public Function GetNTWaterAffidavitByID(ByVal plProposalID As Long, Optional ByVal plWaterAffidavitID As Long = 0) As Object
        Dim sSQL As New System.Text.StringBuilder
        Dim ActiveRS As Data.DataTable
        Dim lyNTWaterAffidavit As NTOwnerPAHAffidavitWater
        Try
            sSQL.Append("SELECT AffidavitID, ProposalID,").Append("OutwardNo, AffidavitDate,").Append("AffidavitRemarks").Append(" FROM NT_OwnerPAHAffdvtWater").Append(" WHERE ProposalID = ").Append(plProposalID)
            If plWaterAffidavitID <> 0 Then
                sSQL.Append(" AND AffidavitID = ").Append(plWaterAffidavitID)
            End If
            ActiveRS = DataAccess.clsDataAccessFunctions.GetData(sSQL.ToString(), "", Nothing, "TCDataSource", Nothing).Tables(0)
            lyNTWaterAffidavit = New NTOwnerPAHAffidavitWater
            lyNTWaterAffidavit.ProposalID = plProposalID
            If ActiveRS.Rows.Count <> 0 Then
                Call Initialise_NTWaterAffidavit(lyNTWaterAffidavit, ActiveRS.Rows(0))
            End If
            GetNTWaterAffidavitByID = lyNTWaterAffidavit
        Catch ex As Exception
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterAffidavit", "GetNTWaterAffidavitByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads five columns; a DBNull in any of them makes the conversion fail and the lookup returns
    ''' Nothing after logging.
    ''' </summary>
    Private Sub Initialise_NTWaterAffidavit(ByRef pyNTWaterAffidavit As BPAMS.NTOwnerPAHAffidavitWater, ByVal pdtNTWaterAffidavit As Data.DataRow)
        With pyNTWaterAffidavit
            .AffidavitID = pdtNTWaterAffidavit("AffidavitID")
            .ProposalID = pdtNTWaterAffidavit("ProposalID")
            .AffidavitDate = pdtNTWaterAffidavit("AffidavitDate")
            .OutwardNo = pdtNTWaterAffidavit("OutwardNo")
            .AffidavitRemarks = pdtNTWaterAffidavit("AffidavitRemarks")
        End With
    End Sub
#Region "Private Methods To : Create,Update"
    ''' <summary>
    ''' Keyed by mlWaterAffidavitID; returns UpdateData's result, and leaves the result unset when
    ''' building the statement or the transaction fails.
    ''' </summary>
    Private Function UpdateNTWaterAffidavit()
        Dim sSQL As New System.Text.StringBuilder
        Dim blnStarted As Boolean
        Try

            sSQL.Append("UPDATE NT_OwnerPAHAffdvtWater ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("OutwardNo = ").Append(DataAccess.clsFunctions.GetQuote(msOutwardNo, False) & ", ").Append("AffidavitDate = ").Append(DataAccess.clsFunctions.GetQuote(msAffidavitDate, False) & ", ").Append("AffidavitRemarks = ").Append(DataAccess.clsFunctions.GetQuote(msAffidavitRemarks, False)).Append(" WHERE AffidavitID  = ").Append(mlWaterAffidavitID)
            blnStarted = DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTWaterAffidavit = DataAccess.clsDataAccessFunctions.UpdateData(sSQL.ToString, "TCDataSource", Nothing)
            DataAccess.clsDataAccessFunctions.CommitTrans(blnStarted, "TCDataSource")
        Catch ex As Exception
            DataAccess.clsDataAccessFunctions.RollBackTrans(blnStarted, "TCDataSource")
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterAffidavit", "UpdateNTWaterAffidavit", ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Inserts while the ID is 0 or below and updates once it is above zero, so after the create
    ''' path has stored a positive ID the same object updates on later calls.
    ''' </summary>
    Public Function Save()
        If mlWaterAffidavitID > 0 Then
            Save = UpdateNTWaterAffidavit()
        Else
            Save = CreateNTWaterAffidavit()
        End If
    End Function

End Class
#End Region
