' Maps one row of B_ProposalGEOCordinates, a corner point with latitude and longitude values and a
' proposal, plot and building reference, onto properties, and runs its SQL through the shared
' data-access helpers. Save inserts and keeps the returned Id, Update writes every column back by
' that Id, and GetMyDetailId loads a row into the properties through Ini_Process.
' GetProposalCordinates returns a filtered table without touching the properties. The three delete
' methods each run in their own transaction on "TCDataSource". Comma-separated id lists from
' callers are rebuilt by GetSafeIdList before they are placed in SQL.
Imports System.Data
Imports RALNETEC.Utility
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class B_ProposalGEOCordinates
    ''' <summary>
    ''' Row key. Save sets it from AddData's return value, GetMyDetailId sets it through
    ''' Ini_Process, and Update uses it in its Where clause.
    ''' </summary>
    Private miId As Integer
    Private miProposalId As Integer
    Private miPlotId As Integer
    Private msCorner As String
    Private mdLatitude As Double
    Private mdLongitude As Double
    Private miCapturedBy As Integer
    Private msRemarks As String
    ''' <summary>
    ''' The LatitudeMM, LatitudeSS, LongitudeMM and LongitudeSS values are stored and written
    ''' independently of Latitude and Longitude. Nothing in this class derives one set from the
    ''' other.
    ''' </summary>
    Private mdLatitudeMM As Double
    Private mdLatitudeSS As Double
    Private mdLongitudeMM As Double
    Private mdLongitudeSS As Double
    Private miPropBldgID As Integer

#Region "Class Property Declarations"
    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property
    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property
    Public Property PlotId() As Integer
        Get
            Return miPlotId
        End Get
        Set(ByVal Value As Integer)
            miPlotId = Value
        End Set
    End Property
    Public Property Corner() As String
        Get
            Return msCorner
        End Get
        Set(ByVal Value As String)
            msCorner = Value
        End Set
    End Property
    Public Property Latitude() As Double
        Get
            Return mdLatitude
        End Get
        Set(ByVal Value As Double)
            mdLatitude = Value
        End Set
    End Property
    Public Property Longitude() As Double
        Get
            Return mdLongitude
        End Get
        Set(ByVal Value As Double)
            mdLongitude = Value
        End Set
    End Property
    Public Property CapturedBy() As Integer
        Get
            Return miCapturedBy
        End Get
        Set(ByVal Value As Integer)
            miCapturedBy = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property
    Public Property LatitudeMM() As Double
        Get
            Return mdLatitudeMM
        End Get
        Set(ByVal Value As Double)
            mdLatitudeMM = Value
        End Set
    End Property
    Public Property LatitudeSS() As Double
        Get
            Return mdLatitudeSS
        End Get
        Set(ByVal Value As Double)
            mdLatitudeSS = Value
        End Set
    End Property
    Public Property LongitudeMM() As Double
        Get
            Return mdLongitudeMM
        End Get
        Set(ByVal Value As Double)
            mdLongitudeMM = Value
        End Set
    End Property
    Public Property LongitudeSS() As Double
        Get
            Return mdLongitudeSS
        End Get
        Set(ByVal Value As Double)
            mdLongitudeSS = Value
        End Set
    End Property
    Public Property PropBldgID() As Integer
        Get
            Return miPropBldgID
        End Get
        Set(ByVal Value As Integer)
            miPropBldgID = Value
        End Set
    End Property
#End Region

#Region " Class Method Declarations "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Saves information to database
    ''' </summary>    
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Save()
        Dim lsSQL As String
        Try
            ' Corner and Remarks are the only values passed through GetQuote. The rest are
            ' appended as plain number strings, matching the column list order.
            lsSQL = "Insert Into B_ProposalGEOCordinates " _
                    & "(ProposalId , PlotId , Corner , Latitude , Longitude , CapturedBy , Remarks, " _
                    & " LatitudeMM , LatitudeSS , LongitudeMM , LongitudeSS, PropBldgID ) " _
                    & " Values (" & ProposalId & "," & PlotId & "," & GetQuote(Corner) _
                    & "," & Latitude & "," & Longitude & "," & CapturedBy _
                    & "," & GetQuote(Remarks) & "," & LatitudeMM & "," & LatitudeSS _
                    & "," & LongitudeMM & "," & LongitudeSS & "," & PropBldgID & ")"
            ' The new row's key replaces miId, so Update, run next on the same object, targets the
            ' row just inserted.
            miId = AddData(lsSQL.ToString, "B_ProposalGEOCordinates")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalGEOCordinates", "Save", ex.Message)
            ' The error is logged and then raised again through Err, so a failed insert is not
            ' silent.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Update information in database
    ''' </summary>    
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Update()
        Dim lsSQL As String
        Try
            ' Writes every column, including unchanged ones. Load the object with GetMyDetailId
            ' first, or set all properties, or blank values will overwrite stored data.
            lsSQL = " Update B_ProposalGEOCordinates Set " _
                & "ProposalId= " & ProposalId & ", PlotId=" & PlotId _
                & ", Corner=" & GetQuote(msCorner) & ", Latitude=" & Latitude _
                & ", Longitude=" & Longitude & ", CapturedBy=" & CapturedBy _
                & ", LatitudeMM=" & LatitudeMM & ", LatitudeSS=" & LatitudeSS _
                & ", LongitudeMM=" & LongitudeMM & ", LongitudeSS=" & LongitudeSS _
                & ", PropBldgID=" & PropBldgID _
                & ", Remarks=" & GetQuote(Me.Remarks)
            ' The target row comes from miId. An object that was never saved or loaded sends Id=0.
            lsSQL = lsSQL & " Where Id=" & miId
            UpdateData(lsSQL.ToString)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalGEOCordinates", "Update", ex.Message)
            ' Update, GetMyDetailId and DeleteBylID log and rethrow, while the other Get and Delete
            ' methods only log. Callers of those methods get no exception.
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Get record from database for passed Id
    ''' </summary>
    ''' <param name="piId"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function GetMyDetailId(ByVal piId As Integer)
        Dim lsSQL As String
        Dim ldtbData As DataTable
        Try
            lsSQL = "Select  Id , ProposalId , PlotId , Corner , Latitude , Longitude , " _
                  & "CapturedBy , Remarks,  LatitudeMM , LatitudeSS , LongitudeMM , LongitudeSS, PropBldgID " _
                  & "From B_ProposalGEOCordinates Where Id=" & piId
            ' Only the first table of the result is used. No data source name is passed here,
            ' unlike the delete methods.
            ldtbData = GetData(lsSQL).Tables(0)
            ' When no row matches, the properties keep their old values and no error is raised.
            If ldtbData.Rows.Count > 0 Then
                Ini_Process(ldtbData.Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalGEOCordinates", "GetMyDetailId", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
            ldtbData = Nothing
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Get records from database for passed proposal Id
    ''' </summary>
    ''' <param name="piProposalId"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function GetProposalCordinates(ByVal piProposalId As Integer, Optional ByVal psPlotId As String = "", Optional ByVal psCapturedBy As String = "") As DataTable
        Dim lsSQL As String
        Dim ldtbData As DataTable
        Try
            lsSQL = "Select  Id , ProposalId , PlotId , Corner , Latitude , Longitude , " _
                & "CapturedBy , Remarks,  LatitudeMM , LatitudeSS , LongitudeMM , LongitudeSS, PropBldgID " _
                & " From B_ProposalGEOCordinates Where ProposalId=" & piProposalId
            ' A blank or whitespace-only filter adds no condition. A list such as "2, 3" becomes
            ' PlotId In (2,3) after GetSafeIdList.
            If Trim(psPlotId) <> "" Then
                lsSQL = lsSQL & " And PlotId In (" & GetSafeIdList(psPlotId) & ")"
            End If
            If Trim(psCapturedBy) <> "" Then
                lsSQL = lsSQL & " And CapturedBy In (" & GetSafeIdList(psCapturedBy) & ")"
            End If
            ' Rows come back in Id order, i.e. in the order the key values were assigned.
            lsSQL = lsSQL & " order by Id Asc "
            ldtbData = GetData(lsSQL).Tables(0)
            Return ldtbData
        Catch ex As Exception
            ' An invalid id list makes GetSafeIdList throw inside the Try, so it lands here. The
            ' function then returns Nothing instead of a table, and callers must check for that.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalGEOCordinates", "GetProposalCordinates", ex.Message)
        Finally
            lsSQL = Nothing
            ldtbData = Nothing
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Initialize class properties from datarow
    ''' </summary>
    ''' <param name="pyDataRow"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        ' Column names must match the Select lists in GetMyDetailId and GetProposalCordinates. A
        ' DBNull in any column, such as an empty Remarks, makes its conversion throw.
        Id = CInt(pyDataRow("Id"))
        ProposalId = CInt(pyDataRow("ProposalId"))
        PlotId = CInt(pyDataRow("PlotId"))
        Corner = CStr(pyDataRow("Corner"))
        Latitude = CDbl(pyDataRow("Latitude"))
        Longitude = CDbl(pyDataRow("Longitude"))
        CapturedBy = CInt(pyDataRow("CapturedBy"))
        Remarks = CStr(pyDataRow("Remarks"))
        LatitudeMM = CDbl(pyDataRow("LatitudeMM"))
        LatitudeSS = CDbl(pyDataRow("LatitudeSS"))
        LongitudeMM = CDbl(pyDataRow("LongitudeMM"))
        LongitudeSS = CDbl(pyDataRow("LongitudeSS"))
        PropBldgID = CInt(pyDataRow("PropBldgID"))
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Delete information from database
    ''' </summary>    
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function DeleteBylID(ByVal piId As Integer)
        Dim lbDelete As Boolean
        Dim lsSQL As String
        Try
            ' The flag returned by BeginTrans is handed back to CommitTrans or RollBackTrans on
            ' the same data source. If BeginTrans itself fails, the flag keeps its default of
            ' False for the rollback call.
            lbDelete = BeginTrans("TCDataSource")
            lsSQL = " Delete From B_ProposalGEOCordinates where Id = " & piId
            ' The delete runs on "TCDataSource", the same source the transaction was opened on, so
            ' it falls inside that transaction.
            DeleteData(lsSQL.ToString, "TCDataSource")
            CommitTrans(lbDelete, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalGEOCordinates", "DeleteBylID", ex.Message)
            ' Rollback runs only after the error has been logged. The exception is then rethrown,
            ' so the caller can tell that nothing was deleted.
            RollBackTrans(lbDelete, "TCDataSource")
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Delete information from database
    ''' </summary>    
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function DeleteByProposalID(ByVal piPoposalId As Integer)
        Dim lbDelete As Boolean
        Dim lsSQL As String
        Try
            ' Same transaction pattern as DeleteBylID, but a failure is rolled back without being
            ' rethrown.
            lbDelete = BeginTrans("TCDataSource")
            ' Removes every corner row of the proposal in one statement, so the transaction covers
            ' all of them together.
            lsSQL = " Delete From B_ProposalGEOCordinates where ProposalId = " & piPoposalId
            DeleteData(lsSQL.ToString, "TCDataSource")
            CommitTrans(lbDelete, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalGEOCordinates", "DeleteByProposalID", ex.Message)
            RollBackTrans(lbDelete, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Delete information from database
    ''' </summary>    
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function DeleteBylIDs(ByVal psId As String)
        Dim lbDelete As Boolean
        Dim lsSQL As String
        Try
            lbDelete = BeginTrans("TCDataSource")
            ' An id list such as "4,9" becomes Id IN ( 4,9). Because GetSafeIdList is called after
            ' BeginTrans, a bad list still ends in the rollback below.
            lsSQL = " Delete From B_ProposalGEOCordinates where Id IN ( " & GetSafeIdList(psId) & ")"
            DeleteData(lsSQL.ToString, "TCDataSource")
            CommitTrans(lbDelete, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalGEOCordinates", "DeleteBylIDs", ex.Message)
            RollBackTrans(lbDelete, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Rebuilds a comma separated list of numeric ids, rejecting anything else
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Function GetSafeIdList(ByVal psIds As String) As String
        ' Called from GetProposalCordinates and DeleteBylIDs to put caller-supplied id lists into
        ' IN clauses.
        Dim lsParts() As String
        Dim liIndex As Integer
        Dim llValue As Long
        ' A Nothing list returns an empty string rather than throwing.
        If psIds Is Nothing Then
            Return ""
        End If
        ' Splits on commas only. A trailing comma, as in "1,2,", leaves an empty last part that
        ' fails to parse.
        lsParts = psIds.Split(","c)
        For liIndex = 0 To lsParts.Length - 1
            ' Each part is trimmed and must parse as a Long. One bad part rejects the whole list.
            If Not Long.TryParse(Trim(lsParts(liIndex)), llValue) Then
                Throw New ArgumentException("Invalid id list")
            End If
            ' Each part is replaced with the parsed number's own text, so " 3" and "07" become "3"
            ' and "7". "3, 07,12" therefore returns "3,7,12".
            lsParts(liIndex) = CStr(llValue)
        Next
        Return String.Join(",", lsParts)
    End Function
#End Region
End Class
