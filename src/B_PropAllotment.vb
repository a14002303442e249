' Loads rows of the B_PropAllotment table into this object's properties and writes its file
' counters back to the table. GetPriorityList, GetDetailByPostId and GetMyDetails each run a
' query, pass the first matching row to Ini_Details, and set Id to 0 when nothing matches or the
' query fails. Callers then change the counters and call Update, which picks its target row by the
' held Id, so a load or an explicit Id must come first. GetAllList and GetAllAlloties return whole
' DataSets and leave the object's state untouched.
Imports System.Text
Imports RALNETEC.DataAccess

Public Class B_PropAllotment

#Region "Private Members"

    Private miId As Integer
    Private miDesignId As Integer
    Private miPostId As Integer
    Private miPriority As Integer
    ''' <summary>
    ''' Kept as Short even though the Status property exposes Integer, so the setter narrows every
    ''' value it is given.
    ''' </summary>
    Private miStatus As Short
    Private miTotalFileReceived As Integer
    Private miTotalFileInHand As Integer
    Private miTotalFileOnHold As Integer
    Private miTotalFileClear As Integer

#End Region

#Region "Constructor"

    Public Sub New()
    End Sub

#End Region

#Region "Public Properties"

    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property DesignId() As Integer
        Get
            Return miDesignId
        End Get
        Set(ByVal Value As Integer)
            miDesignId = Value
        End Set
    End Property

    Public Property PostId() As Integer
        Get
            Return miPostId
        End Get
        Set(ByVal Value As Integer)
            miPostId = Value
        End Set
    End Property

    Public Property Priority() As Integer
        Get
            Return miPriority
        End Get
        Set(ByVal Value As Integer)
            miPriority = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Return miStatus
        End Get
        Set(ByVal Value As Integer)
            ' CShort throws an OverflowException for any value outside -32768 to 32767, so
            ' out-of-range statuses fail here rather than at the database.
            miStatus = CShort(Value)
        End Set
    End Property

    Public Property TotalFileReceived() As Integer
        Get
            Return miTotalFileReceived
        End Get
        Set(ByVal Value As Integer)
            miTotalFileReceived = Value
        End Set
    End Property

    Public Property TotalFileInHand() As Integer
        Get
            Return miTotalFileInHand
        End Get
        Set(ByVal Value As Integer)
            miTotalFileInHand = Value
        End Set
    End Property

    Public Property TotalFileClear() As Integer
        Get
            Return miTotalFileClear
        End Get
        Set(ByVal Value As Integer)
            miTotalFileClear = Value
        End Set
    End Property

    Public Property TotalFileOnHold() As Integer
        Get
            Return miTotalFileOnHold
        End Get
        Set(ByVal Value As Integer)
            miTotalFileOnHold = Value
        End Set
    End Property

#End Region

#Region "Public Methods (Functions/Sub Routines)"
    ''' <summary>
    ''' Returns every allotment row, unfiltered and unordered. On an error the message is only
    ''' logged and Nothing is returned, so callers must check for Nothing before reading Tables.
    ''' </summary>
    Public Function GetAllList() As DataSet
        Dim lsSQL As String
        Dim lDataSet As DataSet = Nothing
        Try
            lsSQL = "Select Id, DesignId, PostId, Priority, Status, TotalFileReceived, TotalFileInHand, TotalFileClear, TotalFileOnHold  "
            lsSQL = lsSQL & " From B_PropAllotment "
            lDataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
        Catch Exc As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropAllotment", "GetAllList", Exc.Message)
        End Try
        Return lDataSet
    End Function

    Public Function GetAllAlloties() As DataSet
        Dim lsSQL As String
        Dim lDataSet As DataSet = Nothing
        Try
            ' Replace turns every '$' in the person's name into a space for display.
            lsSQL = "Select PA.Id, PA.DesignId, PA.PostId, PA.Priority, PA.Status, PA.TotalFileReceived, PA.TotalFileInHand, PA.TotalFileClear, PA.TotalFileOnHold, Replace(P.Name,'$', ' ') as Name, DesignationName  "
            ' Both joins are left outer joins, so allotments with no matching designation or
            ' person are still listed, with null Name or DesignationName. A post with several
            ' Person rows appears once per person.
            lsSQL = lsSQL & " From B_PropAllotment PA Left Outer Join Designation D ON D.DesignationId=PA.DesignId "
            lsSQL = lsSQL & " Left Outer Join Person P ON P.PostId=PA.PostId Order By PA.DesignId "
            lDataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
        Catch Exc As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropAllotment", "GetAllAlloties", Exc.Message)
        End Try
        Return lDataSet
    End Function

    'Check Added On 3 Dec 2006 
    Public Function GetPriorityList(ByVal piDesignId As Integer) As Object
        ' If the query or load fails, the error is only logged and Id is reset to 0; the other
        ' properties may be left as they were or partly filled.
        Try
            Dim lsSQL As String
            Dim lDataSet As DataSet
            lsSQL = "Select Top 1 Id, DesignId, PostId, Priority, Status, TotalFileReceived, TotalFileInHand, TotalFileClear,  "
            ' Because the grouping covers every selected column, each group is a single row, so
            ' final is simply that row's TotalFileInHand plus TotalFileOnHold.
            lsSQL = lsSQL & " TotalFileOnHold, Sum(TotalFileInHand + TotalFileOnHold ) as final From B_PropAllotment Where DesignId=" & piDesignId
            lsSQL = lsSQL & " Group By Id, DesignId, PostId, Priority, Status, TotalFileReceived, TotalFileInHand, TotalFileClear, TotalFileOnHold "
            ' The least-loaded allotment for the designation comes first, and the lower Priority
            ' value breaks ties. For example, rows with (in hand 3, on hold 1, priority 2) and (2,
            ' 2, 1) both give final 4, so the second row is loaded. Unlike GetDetailByPostId, rows
            ' of any Status are considered.
            lsSQL = lsSQL & " Order By final, Priority ASC "
            lDataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            ' Only the top row is loaded. Id = 0 is the caller's signal that the designation has
            ' no allotment.
            If lDataSet.Tables(0).Rows.Count > 0 Then
                Ini_Details(lDataSet.Tables(0).Rows(0))
            Else
                Id = 0
            End If
        Catch Exc As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropAllotment", "GetPriorityList", Exc.Message)
            Id = 0
        End Try
    End Function

    Public Function GetDetailByPostId(ByVal piPostId As Integer) As Object
        Try
            Dim lsSQL As String
            Dim lDataSet As DataSet
            lsSQL = "Select Top 1 Id, DesignId, PostId, Priority, Status, TotalFileReceived, TotalFileInHand, TotalFileClear, TotalFileOnHold  "
            ' Only Status 0 rows for the post are candidates. Among them, the one with the fewest
            ' files in hand wins, then the lowest Priority. On-hold files are ignored here.
            lsSQL = lsSQL & " From B_PropAllotment Where Status=0 And PostId=" & piPostId
            lsSQL = lsSQL & " Order By TotalFileInHand, Priority ASC "
            lDataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lDataSet.Tables(0).Rows.Count > 0 Then
                Ini_Details(lDataSet.Tables(0).Rows(0))
            Else
                Id = 0
            End If
        Catch Exc As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropAllotment", "GetDetailByPostId", Exc.Message)
            Id = 0
        End Try
    End Function

    Public Function GetMyDetails(ByVal piId As Integer) As Object
        Try
            Dim lsSQL As String
            Dim lDataSet As DataSet
            lsSQL = "Select Id, DesignId, PostId, Priority, Status, TotalFileReceived, TotalFileInHand, TotalFileClear, TotalFileOnHold  "
            lsSQL = lsSQL & " From B_PropAllotment Where Id=" & piId
            lDataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            ' Only row 0 is used, so if several rows shared an Id the others would be ignored.
            If lDataSet.Tables(0).Rows.Count > 0 Then
                Ini_Details(lDataSet.Tables(0).Rows(0))
            Else
                Id = 0
            End If
        Catch Exc As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropAllotment", "GetMyDetails", Exc.Message)
            Id = 0
        End Try
    End Function


    ''' <summary>
    ''' Copies one row's columns into the properties, in order. Each named column must exist, be
    ''' non-null and convert to Integer, or CInt throws part way through. In that case the earlier
    ''' properties keep their new values, and the calling loader logs the error and resets Id to 0.
    ''' </summary>
    Friend Sub Ini_Details(ByVal pyDataRow As DataRow)
        Id = CInt(pyDataRow("Id"))
        DesignId = CInt(pyDataRow("DesignId"))
        PostId = CInt(pyDataRow("PostId"))
        Priority = CInt(pyDataRow("Priority"))
        Status = CInt(pyDataRow("Status"))
        TotalFileReceived = CInt(pyDataRow("TotalFileReceived"))
        TotalFileInHand = CInt(pyDataRow("TotalFileInHand"))
        TotalFileClear = CInt(pyDataRow("TotalFileClear"))
        TotalFileOnHold = CInt(pyDataRow("TotalFileOnHold"))
    End Sub

    ''' <summary>
    ''' Persists only the four file counters. Changes to DesignId, PostId, Priority or Status are
    ''' not saved by this method. The Where clause targets the single row matching the held Id.
    ''' </summary>
    Public Function Update() As Object
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" UPDate B_PropAllotment set  ") _
                 .Append(" TotalFileReceived = ").Append(miTotalFileReceived).Append(",") _
                 .Append(" TotalFileInHand = ").Append(miTotalFileInHand).Append(",") _
                 .Append(" TotalFileOnHold = ").Append(miTotalFileOnHold).Append(",") _
                 .Append(" TotalFileClear = ").Append(miTotalFileClear)
            lsSQL.Append(" Where Id = ").Append(miId)
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_PropAllotment", "Update", ex.Message)
            ' Unlike the loaders, a failed write is logged and then rethrown, so the caller learns
            ' the counters were not saved.
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

#End Region

End Class
