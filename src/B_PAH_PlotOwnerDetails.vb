' Maps one row of the B_PAH_PlotOwnerDetails table onto an object whose private fields back its
' public properties. Save inserts the fields as a new row and keeps the new key in Id.
' GetDetailById reads a row back into the fields through Ini_Process, and Update and DeleteByID
' act on the row whose ID matches. GetPlotOwnerDetails returns matching rows as a DataTable and
' does not touch the fields. Every method catches its own exceptions and sends them to
' clsFunctions.ErrorLog, so callers never receive an exception from this class.
Option Strict On
Option Explicit On

Imports System
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess

Public Class B_PAH_PlotOwnerDetails
    Private miId As Integer
    Private miProposalId As Integer
    Private miPlotId As Integer
    Private msOwnerName As String
    ''' <summary>
    ''' Held as Short and written into SQL without quotes, so it must be set to a number before Save
    ''' or Update.
    ''' </summary>
    Private miPAHStatus As Short
    Private msPAHDetails As String
    Private msRemarks As String

    Public Sub New()
    End Sub

    Public Property Id() As Integer
        Get
            Return Me.miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property
    Public Property ProposalId() As Integer
        Get
            Return Me.miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property
    Public Property PlotId() As Integer
        Get
            Return Me.miPlotId
        End Get
        Set(ByVal Value As Integer)
            miPlotId = Value
        End Set
    End Property
    Public Property OwnerName() As String
        Get
            Return Me.msOwnerName
        End Get
        Set(ByVal Value As String)
            msOwnerName = Value
        End Set
    End Property
    Public Property PAHStatus() As Short
        Get
            Return Me.miPAHStatus
        End Get
        Set(ByVal Value As Short)
            miPAHStatus = Value
        End Set
    End Property
    Public Property PAHDetails() As String
        Get
            Return Me.msPAHDetails
        End Get
        Set(ByVal value As String)
            msPAHDetails = value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return Me.msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property
    ''' <summary>
    ''' Id is left out of the column list. The value returned by AddData is converted with CInt and
    ''' stored in miId, so Update or DeleteByID can target the new row afterwards. If the insert
    ''' throws, miId keeps its previous value because that assignment is the last step.
    ''' </summary>
    Public Function Save() As Object
        Try
            Dim sql As String
            sql = "INSERT INTO B_PAH_PlotOwnerDetails( ProposalId, PlotId, OwnerName, PAHStatus, PAHDetails, Remarks "
            sql += ")" & vbCrLf & "VALUES (" & miProposalId & "," & miPlotId & "," & clsFunctions.GetQuote(msOwnerName, False) & "," & miPAHStatus & "," & clsFunctions.GetQuote(msPAHDetails, False) & "," & clsFunctions.GetQuote(msRemarks, False) & ")"
            Me.miId = CInt(clsDataAccessFunctions.AddData(sql, "B_PAH_PlotOwnerDetails", "TCDataSource", Nothing))
        Catch mb As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PAH_PlotOwnerDetails", "Save", mb.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rewrites all six non-key columns from the current fields. The object should be loaded with
    ''' GetDetailById or fully populated first, because numeric fields that were never set are
    ''' written as 0.
    ''' </summary>
    Public Function Update() As Object
        Dim lTran As Boolean
        Dim lSql As String
        Try
            ' The Boolean returned by BeginTrans is handed back to CommitTrans on success and to
            ' RollBackTrans from the handler, so both calls refer to the same transaction state.
            lTran = clsDataAccessFunctions.BeginTrans("DataSource")
            lSql = "UPDATE B_PAH_PlotOwnerDetails SET "
            lSql = lSql & " ProposalId =" & miProposalId & "," & vbCrLf & _
            " PlotId =" & miPlotId & "," & vbCrLf & _
            " OwnerName = " & clsFunctions.GetQuote(msOwnerName, False) & "," & vbCrLf & _
            " PAHStatus = " & miPAHStatus & "," & vbCrLf & _
            " PAHDetails = " & clsFunctions.GetQuote(msPAHDetails, False) & "," & vbCrLf & _
            " Remarks = " & clsFunctions.GetQuote(msRemarks, False)
            ' Only the row whose ID equals the current Id is changed.
            lSql = lSql & " WHERE ID = " & miId
            clsDataAccessFunctions.UpdateData(lSql, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lTran, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lTran, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_PAH_PlotOwnerDetails", "Update", ex.Message)
        Finally
            lSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fills the fields from the first row with the given key. When no row matches, Ini_Process is
    ''' skipped and every field keeps whatever value it already had.
    ''' </summary>
    Public Function GetDetailById(ByVal piID As Long) As Object
        Dim lSql As String, ldt As DataTable
        Try
            lSql = "Select Id, ProposalId, PlotId, OwnerName, PAHStatus, PAHDetails, Remarks From B_PAH_PlotOwnerDetails  Where Id=" & piID
            ldt = clsDataAccessFunctions.GetData(lSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If ldt.Rows.Count > 0 Then Ini_Process(ldt.Rows(0))
        Catch Ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_PAH_PlotOwnerDetails", "GetDetailById", Ex.Message)
        Finally
            lSql = Nothing
            ldt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every row for the proposal, optionally narrowed to a list of plots. Any failure is
    ''' logged, and the function then returns Nothing because its name is never assigned.
    ''' </summary>
    Public Function GetPlotOwnerDetails(ByVal piProposalID As Long, Optional ByVal psPlotId As String = "") As DataTable
        Dim lSql As String, ldt As DataTable
        Try
            lSql = "Select Id, ProposalId, PlotId, OwnerName, PAHStatus, PAHDetails, Remarks From B_PAH_PlotOwnerDetails  Where ProposalId=" & piProposalID
            ' Trim treats Nothing as an empty string, so Nothing, "" or blanks all skip the plot
            ' filter.
            If Trim(psPlotId) <> "" Then
                ' The pattern accepts comma-separated, optionally signed integers, each of which
                ' may be wrapped in single quotes. For example, "3, '-7',12" passes, while "3;4"
                ' or "3 4" throws; that exception is caught below and logged.
                If Not Regex.IsMatch(psPlotId, "^\s*'?-?\d+'?(\s*,\s*'?-?\d+'?)*\s*$") Then Throw New ArgumentException("Invalid plot list.", "psPlotId")
                lSql += " And PlotId IN (" & psPlotId & ")"
            End If
            GetPlotOwnerDetails = clsDataAccessFunctions.GetData(lSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
        Catch Ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_PAH_PlotOwnerDetails", "GetPlotOwnerDetails", Ex.Message)
        Finally
            lSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies each column by name through CStr, CInt or CShort, and these conversions throw on
    ''' DBNull. A NULL column therefore aborts the copy partway, leaving the fields assigned before
    ''' it already changed.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = CInt(pyDataRow.Item("ID"))
        ProposalId = CInt(pyDataRow.Item("ProposalId"))
        PlotId = CInt(pyDataRow.Item("PlotId"))
        OwnerName = CStr(pyDataRow.Item("OwnerName"))
        PAHStatus = CShort(pyDataRow.Item("PAHStatus"))
        PAHDetails = CStr(pyDataRow.Item("PAHDetails"))
        Remarks = CStr(pyDataRow.Item("Remarks"))
    End Sub

    ''' <summary>
    ''' The transaction and the DELETE both use the "TCDataSource" connection name. Any failure is
    ''' logged first and the transaction is then rolled back.
    ''' </summary>
    Public Function DeleteByID(ByVal piID As Integer) As Object
        Dim lTran As Boolean
        Dim mysql As String
        Try
            lTran = clsDataAccessFunctions.BeginTrans("TCDataSource")
            mysql = " Delete From B_PAH_PlotOwnerDetails Where ID = " & piID
            clsDataAccessFunctions.DeleteData(mysql.ToString(), "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lTran, "TCDataSource")
        Catch mb As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PAH_PlotOwnerDetails", "Delete", mb.Message)
            clsDataAccessFunctions.RollBackTrans(lTran, "TCDataSource")
        Finally
            mysql = Nothing
        End Try
    End Function
End Class
