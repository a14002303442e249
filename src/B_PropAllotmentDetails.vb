' Holds one row of B_PropAllotmentDetails in memory and moves it to and from the database through
' the RALNETEC.DataAccess helpers. Save inserts the fields as a new row and keeps the key it gets
' back in miId. UpdateOnHold and Update both write to the row chosen by that key, so they rely on
' Id having been set first by Save or by a load. GetDetailByProposalId fills the properties from
' the first matching row through Ini_Details, while GetDetailListByParentId returns the matching
' rows as a DataSet and leaves the properties alone. Update recomputes the day, hour and minute
' totals from InwardDate and OutwardDate before it writes them.
Imports RALNETEC.DataAccess

Public Class B_PropAllotmentDetails


#Region "Class Property Declarations"
    ''' <summary>
    ''' Key of the row. Save sets it from the result of AddData, Ini_Details sets it from a loaded
    ''' row, and GetDetailByProposalId resets it to 0 when nothing matches. Both update methods use
    ''' it as their WHERE target.
    ''' </summary>
    Private miId As Integer
    Private miParentId As Integer
    Private miProposalId As Integer
    Private msFileNo As String
    Private mdtInwardDate As Date
    Private mdtOutwardDate As Date
    ''' <summary>
    ''' The three totals are parts of the one span OutwardDate minus InwardDate, not separate
    ''' totals. Update stores the span's Days, Hours and Minutes components, so for a forward span
    ''' hours stay in 0 to 23 and minutes in 0 to 59.
    ''' </summary>
    Private miTotalDays As Integer
    Private miTotalMinutes As Integer
    Private miTotalHrs As Integer
    Private miStatus As Integer
#End Region

#Region "Class Property Definitions"

    Public Property Id() As Integer
        Get
            Id = miId
        End Get
        Set(ByVal value As Integer)
            miId = value
        End Set
    End Property

    Public Property ParentId() As Integer
        Get
            ParentId = miParentId
        End Get
        Set(ByVal value As Integer)
            miParentId = value
        End Set
    End Property

    Public Property ProposalId() As Integer
        Get
            ProposalId = miProposalId
        End Get
        Set(ByVal value As Integer)
            miProposalId = value
        End Set
    End Property

    Public Property FileNo() As String
        Get
            FileNo = msFileNo
        End Get
        Set(ByVal value As String)
            msFileNo = value
        End Set
    End Property

    Public Property InwardDate() As Date
        Get
            InwardDate = mdtInwardDate
        End Get
        Set(ByVal value As Date)
            mdtInwardDate = value
        End Set
    End Property

    Public Property OutwardDate() As Date
        Get
            OutwardDate = mdtOutwardDate
        End Get
        Set(ByVal value As Date)
            mdtOutwardDate = value
        End Set
    End Property
    Public Property TotalDays() As Integer
        Get
            TotalDays = miTotalDays
        End Get
        Set(ByVal value As Integer)
            miTotalDays = value
        End Set
    End Property

    Public Property TotalMinutes() As Integer
        Get
            TotalMinutes = miTotalMinutes
        End Get
        Set(ByVal value As Integer)
            miTotalMinutes = value
        End Set
    End Property

    Public Property TotalHrs() As Integer
        Get
            TotalHrs = miTotalHrs
        End Get
        Set(ByVal value As Integer)
            miTotalHrs = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = miStatus
        End Get
        Set(ByVal value As Integer)
            miStatus = value
        End Set
    End Property

#End Region 'Class Property Definitions

#Region "Data Access Methods"

    ''' <summary>
    ''' Runs the insert inside a transaction opened on "DataSource" and returns the new key. On any
    ''' error it rolls back, logs and returns 0 instead of throwing, so callers test for 0.
    ''' </summary>
    Public Function Save()
        Dim lbTrans As Boolean
        Dim lsSQL As String
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            ' Id is left out of the column list, so the database supplies it.
            lsSQL = "INSERT INTO B_PropAllotmentDetails(ParentId, ProposalId, FileNo, InwardDate, OutwardDate, TotalDays, TotalMinutes, TotalHrs, Status "
            ' Text and date values go through GetQuote, while the integer fields are joined in as
            ' their numeric text.
            lsSQL += ")" & vbCrLf & _
                "VALUES (" & miParentId & _
                             "," & miProposalId & _
                             "," & clsFunctions.GetQuote(msFileNo, False) & "," & _
                             clsFunctions.GetQuote(mdtInwardDate, False) & "," & _
                             clsFunctions.GetQuote(mdtOutwardDate, False) & "," & _
                             miTotalDays & "," & miTotalMinutes & "," & miTotalHrs & "," & _
                              miStatus & ")"

            miId = clsDataAccessFunctions.AddData(lsSQL, "Save", "TCDataSource", Nothing)
            ' The commit is reached only after AddData returns, so a failed insert goes to the
            ' rollback instead.
            clsDataAccessFunctions.CommitTrans(lbTrans, "DataSource")

            Return miId

        Catch ex As Exception
            ' lbTrans holds whatever BeginTrans returned, or False if BeginTrans threw before the
            ' assignment.
            clsDataAccessFunctions.RollBackTrans(lbTrans, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropAllotmentDetails", "Save", ex.Message)
            Return 0
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Writes only the Status column of the row whose Id is miId, so the caller sets Status first.
    ''' It opens no transaction; errors are logged and rethrown.
    ''' </summary>
    Public Function UpdateOnHold()
        Dim lsSQL As String
        Try
            lsSQL = " UPDate B_PropAllotmentDetails set  " & _
            " Status = " & Status & " Where Id = " & miId
            clsDataAccessFunctions.UpdateData(lsSQL.ToString(), "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropAllotmentDetails", "UpdateOnHold", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the totals from the two dates and takes off the holidays that the database
    ''' function getHoliday reports for the same range. It then writes OutwardDate, Status and the
    ''' totals to row miId. InwardDate is read here but not written.
    ''' </summary>
    Public Function Update()
        Dim lsSQL As String
        Try
            Dim ldsHoliday As DataSet
            Dim dateStart As Date = InwardDate
            Dim dateEnd As Date = OutwardDate
            ' Example: an InwardDate of 1 March 09:00 and an OutwardDate of 4 March 11:30 give a
            ' span of 3 days 2 hours 30 minutes. That becomes TotalDays 3, TotalHrs 2 and
            ' TotalMinutes 30. If OutwardDate is earlier than InwardDate, each component comes out
            ' negative.
            Dim difference As TimeSpan = dateEnd.Subtract(dateStart)
            Dim total As TimeSpan
            ' total starts as a zero TimeSpan, so after Add it equals difference.
            total = total.Add(difference)
            TotalDays = total.Days
            TotalMinutes = total.Minutes
            TotalHrs = total.Hours
            Dim liHoliday As Integer

            Dim loParams As New SortedList
            loParams.Add("@InwardDate", New DBParameter("@InwardDate", DbType.DateTime, InwardDate))
            loParams.Add("@OutwardDate", New DBParameter("@OutwardDate", DbType.DateTime, OutwardDate))
            ' The two dates reach the holiday query as typed parameters through loParams rather
            ' than as concatenated text.
            lsSQL = "Select DBO.getHoliday(@InwardDate, @OutwardDate) as Holidays "
            ldsHoliday = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", loParams)
            ' When the query returns a row, the Holidays column of its first row becomes the
            ' holiday count; with no row the count is 0.
            If ldsHoliday.Tables(0).Rows.Count > 0 Then
                liHoliday = clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "DataSource", loParams).Tables(0).Rows(0)("Holidays")
            Else
                liHoliday = 0
            End If
            ' Holidays reduce only TotalDays, and never below zero. With TotalDays 3, two holidays
            ' leave 1 and five holidays leave 0. Hours and minutes are not changed.
            If liHoliday > 0 Then
                If TotalDays >= liHoliday Then
                    TotalDays = TotalDays - liHoliday
                Else
                    TotalDays = 0
                End If
            End If
            ' OutwardDate is quoted through GetQuote, and the row is chosen by miId.
            lsSQL = " UPDate B_PropAllotmentDetails set  " & _
            " OutwardDate = " & clsFunctions.GetQuote(OutwardDate, False) & ", " & _
            "Status = " & Status & ", " & _
             "TotalDays=" & TotalDays & ", TotalMinutes=" & TotalMinutes & "" & _
             ", TotalHrs=" & TotalHrs & " Where Id = " & miId
            clsDataAccessFunctions.UpdateData(lsSQL.ToString(), "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropAllotmentDetails", "Update", ex.Message)
            Throw ex

        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads into the properties the first row that matches all four values, ordered by
    ''' TotalFileInHand and then Priority. With no match only Id is reset to 0 and the other
    ''' properties keep their earlier values, so callers check Id. Errors are logged and rethrown.
    ''' </summary>
    Public Function GetDetailByProposalId(ByVal piProposalId As Integer, ByVal piParentId As Integer, ByVal piPostId As Integer, ByVal piStatus As Integer)
        Try
            Dim lsSQL As String
            Dim ldsDetail As DataSet

            lsSQL = "Select Top 1 AD.Id, AD.ParentId, AD.ProposalId, AD.FileNo, AD.InwardDate, AD.OutwardDate, AD.TotalDays, " & _
                   "AD.TotalMinutes, AD.TotalHrs, AD.Status  From B_PropAllotmentDetails AD " & _
                   "Inner Join B_PropAllotment PA ON PA.Id=AD.ParentId " & _
                   "Where AD.ParentId=" & piParentId & " And  AD.Status = " & piStatus & " And PA.PostId = " & piPostId & " And AD.ProposalId=" & piProposalId
            lsSQL = lsSQL + " Order By TotalFileInHand, Priority ASC "
            ldsDetail = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If ldsDetail.Tables(0).Rows.Count > 0 Then
                Ini_Details(ldsDetail.Tables(0).Rows(0))
            Else
                Id = 0
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropAllotmentDetails", "GetDetailByProposalId", ex.Message)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns every detail row for the parent and post, optionally limited to the statuses in
    ''' psStatus, without changing this object's properties. On an error it logs the error and
    ''' reaches no Return, so it yields Nothing.
    ''' </summary>
    Public Function GetDetailListByParentId(ByVal piParentId As Integer, ByVal piPostId As Integer, Optional ByVal psStatus As String = "") As DataSet
        Try
            Dim lsSQL As String
            Dim ldsDetail As DataSet

            lsSQL = "Select AD.Id, AD.ParentId, AD.ProposalId, AD.FileNo, AD.InwardDate, AD.OutwardDate, AD.TotalDays, " & _
                   "AD.TotalMinutes, AD.TotalHrs, AD.Status  From B_PropAllotmentDetails AD " & _
                   "Inner Join B_PropAllotment PA ON PA.Id=AD.ParentId " & _
                   "Where AD.ParentId=" & piParentId & " And PA.PostId = " & piPostId
            ' A blank or whitespace-only psStatus adds no status filter. Otherwise ToIntegerList
            ' rewrites it, so "1, 3" becomes IN (1,3). A non-number such as "1,x" raises
            ' ArgumentException, which the Catch below logs.
            If Trim(psStatus) <> "" Then
                lsSQL += "And  AD.Status IN (" & ToIntegerList(psStatus) & ")"
            End If
            lsSQL = lsSQL + " Order By TotalFileInHand, Priority ASC "
            ldsDetail = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return ldsDetail

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropAllotmentDetails", "GetDetailByProposalId", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Parses each comma-separated piece as an invariant-culture integer and joins the results back
    ''' with commas. The output therefore holds only signed whole numbers and commas. An empty
    ''' piece, as in "1,,2", fails to parse and throws.
    ''' </summary>
    Private Shared Function ToIntegerList(ByVal psValues As String) As String
        Dim laValues As New System.Collections.Generic.List(Of String)
        For Each lsPart As String In psValues.Split(","c)
            Dim liValue As Integer
            If Not Integer.TryParse(Trim(lsPart), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, liValue) Then
                Throw New ArgumentException("Status list must contain whole numbers separated by commas.", "psStatus")
            End If
            laValues.Add(liValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", laValues)
    End Function

    ''' <summary>
    ''' Fills every property from one result row for GetDetailByProposalId. The column names read
    ''' here must match the select lists above.
    ''' </summary>
    Friend Sub Ini_Details(ByVal pyDataRow As DataRow)
        Id = pyDataRow("Id")
        ParentId = pyDataRow("ParentId")
        ProposalId = pyDataRow("ProposalId")
        FileNo = pyDataRow("FileNo")
        InwardDate = pyDataRow("InwardDate")
        OutwardDate = pyDataRow("OutwardDate")
        TotalDays = pyDataRow("TotalDays")
        TotalMinutes = pyDataRow("TotalMinutes")
        TotalHrs = pyDataRow("TotalHrs")
        Status = pyDataRow("Status")
    End Sub

#End Region 'Data Access Methods
End Class
