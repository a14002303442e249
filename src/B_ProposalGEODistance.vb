' Stores the distance between two points of a proposal in the B_ProposalGEODistance table and
' reads those rows back. Save inserts the instance's fields inside a transaction on TCDataSource
' and reports success as a nonzero new key. The two delete methods remove either one row by key or
' every row of a proposal, each in its own transaction. GetProposalGEODistance lists a proposal's
' rows ordered by ID. Failures are logged through ErrorLog and not rethrown.
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports System.Text
Imports RALNETEC.DataAccess.clsEnums
Imports RALNETEC.DataAccess.clsFunctions

Public Class B_ProposalGEODistance
    Private miID As Integer
    Private miProposalID As Integer
    Private miStartId As Integer
    Private miEndId As Integer
    ''' <summary>
    ''' Despite its prefix, this field holds text, and it is inserted as the DisplayText column.
    ''' </summary>
    Private miDisplayText As String
    Private miLength As Double


    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal Value As Integer)
            miID = Value
        End Set
    End Property
    Public Property ProposalID() As Integer
        Get
            Return miProposalID
        End Get
        Set(ByVal Value As Integer)
            miProposalID = Value
        End Set
    End Property
    Public Property StartId() As Integer
        Get
            Return miStartId
        End Get
        Set(ByVal Value As Integer)
            miStartId = Value
        End Set
    End Property
    Public Property EndId() As Integer
        Get
            Return miEndId
        End Get
        Set(ByVal Value As Integer)
            miEndId = Value
        End Set
    End Property

    Public Property DisplayText() As String
        Get
            Return miDisplayText
        End Get
        Set(ByVal Value As String)
            miDisplayText = Value
        End Set
    End Property

    Public Property Length() As Double
        Get
            Return miLength
        End Get
        Set(ByVal Value As Double)
            miLength = Value
        End Set
    End Property

    ''' <summary>
    ''' The flag returned by BeginTrans is kept in Save and handed to CommitTrans or RollBackTrans,
    ''' and afterwards Save is reused as the result. The result is True only when AddData yields a
    ''' nonzero key, and False after any exception.
    ''' </summary>
    Public Function Save() As Boolean
        Dim lsSQL As New StringBuilder
        Save = False
        Try
            ' Length is formatted with the invariant culture, so 12.5 is always sent as
            ' '12.5' whatever the decimal separator.
            lsSQL.Append("Insert Into B_ProposalGEODistance ").Append(" (ProposalID,StartId,EndId,DisplayText,Length)").Append(" Values (" & miProposalID & "," & miStartId & "," & miEndId & "," & GetQuote(miDisplayText) & "," & GetQuote(miLength.ToString(System.Globalization.CultureInfo.InvariantCulture)) & ")")
            Save = BeginTrans("TCDataSource")
            ' The new key is written straight to the field, so ID reads it after the insert.
            miID = CInt(AddData(lsSQL.ToString, "B_ProposalGEODistance", "TCDataSource"))
            CommitTrans(Save, "TCDataSource")

            ' A returned key of 42 gives True. A key of 0 gives False even though the commit has
            ' already run.
            Save = (miID <> 0)
            Return Save
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalGEODistance", "Save", ex.Message)
            RollBackTrans(Save, "TCDataSource")
            Save = False
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the single row with this key inside its own transaction, and returns no value.
    ''' </summary>
    Public Function DeleteBylID(ByVal piId As Integer)
        Dim lblnSaved As Boolean
        Dim lsSQL As String
        Try
            lblnSaved = BeginTrans("TCDataSource")
            lsSQL = " Delete From B_ProposalGEODistance where ID = " & piId
            DeleteData(lsSQL.ToString, "TCDataSource")
            CommitTrans(lblnSaved, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalGEODistance", "DeleteBylID", ex.Message)
            RollBackTrans(lblnSaved, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes every distance row of the proposal in one transaction, so either all of them are
    ''' deleted or, on an error, the rollback runs.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal piPoposalId As Integer)
        Dim lblnSaved As Boolean
        Dim lsSQL As String
        Try
            lblnSaved = BeginTrans("TCDataSource")
            lsSQL = " Delete From B_ProposalGEODistance where ProposalID = " & piPoposalId
            DeleteData(lsSQL.ToString, "TCDataSource")
            CommitTrans(lblnSaved, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalGEODistance", "DeleteByProposalID", ex.Message)
            RollBackTrans(lblnSaved, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the proposal's rows ordered by ID and calls GetData with the SQL alone. On an error
    ''' it logs and returns Nothing.
    ''' </summary>
    Public Function GetProposalGEODistance(ByVal piProposalId As Integer) As DataTable
        Dim Lsql As String
        Dim lodt As DataTable
        Try
            Lsql = "Select ID, ProposalID, StartId, EndId, DisplayText, Length " & _
                    "From B_ProposalGEODistance " & _
                    "Where ProposalID = " & piProposalId
            Lsql += " order by ID "
            lodt = GetData(Lsql).Tables(0)
            GetProposalGEODistance = lodt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalGEODistance", "GetProposalCordinates", ex.Message)
        Finally
            Lsql = Nothing
            lodt = Nothing
        End Try
    End Function
End Class
