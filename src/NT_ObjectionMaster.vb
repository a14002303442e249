Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.StringBuilder
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class NT_ObjectionMaster

    ''' <summary>
    ''' Backing fields for the properties; Update uses mlObjectionID as its row key, and both
    ''' CreateObjection and Update write msObjectionDescription.
    ''' </summary>
    Private mlObjectionID As Long
    Private msObjectionDescription As String
    Private msDocumentName As String
    Private miDocumentID As Integer


#Region " Public Properties "

    Public Property ObjectionID() As Long
        Get
            Return (mlObjectionID)
        End Get
        Set(ByVal Value As Long)
            mlObjectionID = Value
        End Set
    End Property

    Public Property ObjectionDescription() As String
        Get
            Return (msObjectionDescription)
        End Get
        Set(ByVal Value As String)
            msObjectionDescription = Value
        End Set
    End Property

    Public Property DocumentName() As String
        Get
            Return (msDocumentName)
        End Get
        Set(ByVal Value As String)
            msDocumentName = Value
        End Set
    End Property
    Public Property DocumentID() As Integer
        Get
            Return (miDocumentID)
        End Get
        Set(ByVal Value As Integer)
            miDocumentID = Value
        End Set
    End Property

#End Region

#Region "Objection Master"
    ''' <summary>
    ''' Returns the first table of the DataSet that GetData loads from "TCDataSource". With the
    ''' default of 0 every row comes back; any other value adds a filter, so 5 gives "SELECT * FROM
    ''' NT_ObjectionMaster  where ObjectionID = 5".
    ''' </summary>
    Public Function GetObjection(Optional ByVal plObjectionID As Long = 0) As DataTable
        Dim lstrSQLStmt As String
        Dim ldsObjection As DataSet
        Dim ldtObjection As DataTable
        Try
            lstrSQLStmt = "SELECT * FROM NT_ObjectionMaster "
            If (plObjectionID <> 0) Then
                lstrSQLStmt = lstrSQLStmt + " where ObjectionID = " & plObjectionID
            End If
            ldsObjection = GetData(lstrSQLStmt, "", Nothing, "TCDataSource", Nothing)
            ldtObjection = ldsObjection.Tables(0)
            Return ldtObjection
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_ObjectionMaster", "GetObjection", ex.Message)
            ' The failure is logged and then rethrown, so callers still see the exception.
            Throw
        Finally
            ' Return has already evaluated the table, so clearing the local here does not affect
            ' what the caller receives.
            ldtObjection = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Inserts a row with only the description and returns whatever AddData returns. On any error
    ''' it rolls back, logs and returns 0 instead of throwing, so callers must check for 0 to detect
    ''' failure.
    ''' </summary>
    Public Function CreateObjection() As Object
        Dim lObjStmt As String
        Dim lblnXactionStarted As Boolean
        Try
            ' The flag from BeginTrans is handed to both CommitTrans and RollBackTrans, so both
            ' ends of the transaction refer to the same start.
            lblnXactionStarted = BeginTrans("DataSource")
            lObjStmt = "INSERT INTO NT_ObjectionMaster ( ObjectionDesciption "
            lObjStmt += ")" & vbNewLine & "VALUES("
            lObjStmt += GetQuote(msObjectionDescription, False)
            lObjStmt += ")" & vbNewLine
            CreateObjection = AddData(lObjStmt, "NT_ObjectionMaster", "TCDataSource", Nothing)
            CommitTrans(lblnXactionStarted, "DataSource")
        Catch ex As Exception
            RollBackTrans(lblnXactionStarted, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_ObjectionMaster", "CreateObjection", ex.Message)
            Return 0
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Overwrites the description of the row whose ID equals mlObjectionID, so ObjectionID must be
    ''' set first; an ID of 7 produces "... Where ObjectionID =7". Unlike CreateObjection, errors
    ''' are logged and rethrown.
    ''' </summary>
    Public Function Update()
        Dim lslmSqlString As New StringBuilder

        Try
            lslmSqlString.Append("Update NT_ObjectionMaster set ObjectionDesciption = ").Append(GetQuote(msObjectionDescription, False)).Append(" Where ObjectionID =").Append(mlObjectionID)
            UpdateData(lslmSqlString.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_ObjectionMaster", "Update", ex.Message)
            Throw ex
        Finally
            lslmSqlString = Nothing

        End Try

    End Function
#End Region

End Class
