Option Explicit On
Imports System
Imports System.Drawing
Imports System.Data
Imports System.Data.OracleClient
Imports System.Xml.XPath
Imports RALNETEC.DataAccess
Imports RALNETEC.Utility

Public Class WR_AppHead
#Region "Variables"
    ''' <summary>
    ''' Row key. Save sets it from AddData and a load sets it from the Id column. GetFRDetail sets
    ''' it to 0 when nothing is found or the read fails, and Update uses it in its WHERE clause.
    ''' </summary>
    Private miId As Integer
    Private miProposalId As Integer
    Private msSourceType As String
    Private msConnectionStatus As String
    Private miJurisdictionId As Integer

#End Region

#Region "Property"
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
        Set(ByVal value As Integer)
            miProposalId = value
        End Set
    End Property
    Public Property SourceType() As String
        Get
            Return msSourceType
        End Get
        Set(ByVal Value As String)
            msSourceType = Value
        End Set
    End Property

    Public Property ConnectionStatus() As String
        Get
            Return msConnectionStatus
        End Get
        Set(ByVal Value As String)
            msConnectionStatus = Value
        End Set
    End Property

    Public Property JurisdictionId() As Integer
        Get
            Return miJurisdictionId
        End Get
        Set(ByVal Value As Integer)
            miJurisdictionId = Value
        End Set
    End Property

#End Region
#Region "Constructor Method"
    ' This constructor method can be used to create a blank instance of the class.
    Sub New()

    End Sub
#End Region

#Region "Save Method "
    ''' <summary>
    ''' Inserts ProposalId, SourceType, ConnectionStatus and JurisdictionId and stores the key from
    ''' AddData in Id. It uses the connection name "DataSource", where the other methods use
    ''' "TCDataSource", and opens no transaction. Errors are logged and then raised again through
    ''' Err.Raise with the same number, source and description.
    ''' </summary>
    Public Function Save()
        Dim lsSql As String
        Try
            lsSql = "Insert Into WR_AppHead (ProposalId, SourceType, ConnectionStatus, JurisdictionId " & _
                       " )  Values (" & Me.ProposalId & "," & _
                       RALNETEC.DataAccess.clsFunctions.GetQuote(Me.SourceType, False) & "," & _
                       RALNETEC.DataAccess.clsFunctions.GetQuote(Me.ConnectionStatus, False) & "," & _
                       miJurisdictionId & ")"
            miId = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsSql.ToString, "WR_AppHead", "DataSource", Nothing)
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "WR_AppHead", "Save", ex.Message)
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function


#End Region

#Region " Get Detail "
    ''' <summary>
    ''' Loads one row by Id into the properties and returns no value. When no row exists or the read
    ''' fails, Id becomes 0; that is the caller's only signal, since the other properties keep their
    ''' old values.
    ''' </summary>
    Public Function GetFRDetail(ByVal piId As Integer)
        Dim lsSql As String
        Dim lds As DataSet
        Try


            lsSql = "Select  Id, ProposalId, SourceType, ConnectionStatus, JurisdictionId From WR_AppHead Where Id=" & piId

            lds = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            If lds.Tables(0).Rows.Count > 0 Then
                Initialize_Data(lds.Tables(0).Rows(0))
            Else
                Id = 0
            End If
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "WR_AppHead", "GetFRDetails", ex.Message)
            Id = 0

        Finally
            lsSql = Nothing
            lds = Nothing
        End Try
    End Function
#End Region

#Region " Initialize Data "
    ''' <summary>
    ''' Columns convert implicitly to the property types, so each of the five columns must be
    ''' present and non-null.
    ''' </summary>
    Friend Sub Initialize_Data(ByVal pyDataRow As DataRow)
        Me.Id = pyDataRow("Id")
        Me.ProposalId = pyDataRow("ProposalId")
        Me.SourceType = pyDataRow("SourceType")
        Me.ConnectionStatus = pyDataRow("ConnectionStatus")
        Me.JurisdictionId = pyDataRow("JurisdictionId")

    End Sub

#End Region

#Region " GetWRDetailByProposalId "
    ''' <summary>
    ''' Returns every row for a proposal as a DataSet ordered by Id ascending and does not load any
    ''' properties. Errors are logged and rethrown.
    ''' </summary>
    Public Function GetWRDetailByProposalId(ByVal piProposalId As Integer) As DataSet
        Dim lsSql As String
        Dim lDS As DataSet
        Try


            lsSql = "Select  Id, ProposalId, SourceType, ConnectionStatus, JurisdictionId " & _
                        " From WR_AppHead Where ProposalId=" & piProposalId
            lsSql = lsSql & " Order by Id Asc "
            lDS = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            Return lDS

        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "WR_AppHead", "GetWRDetailByProposalId", ex.Message)
            Throw

        Finally

            lsSql = Nothing
            ' Clearing the local after Return does not affect the caller, who already holds the
            ' DataSet reference.
            lDS = Nothing
        End Try
    End Function

#End Region

#Region "Update"
    ''' <summary>
    ''' Writes only SourceType, ConnectionStatus and JurisdictionId for the row with this Id;
    ''' ProposalId is left unchanged. On failure it rolls back first, then logs, then rethrows.
    ''' </summary>
    Public Function Update()
        Dim lblnTxn As Boolean
        Dim lsSql As String

        Try
            lblnTxn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSql = "UPDATE WR_AppHead SET "
            ' The vbCrLf pieces only break lines inside the SQL text and do not alter the
            ' statement.
            lsSql = lsSql & " SourceType = " & RALNETEC.DataAccess.clsFunctions.GetQuote(SourceType, False) & _
                            "," & vbCrLf & " ConnectionStatus = " & RALNETEC.DataAccess.clsFunctions.GetQuote(ConnectionStatus, False) & _
                            "," & vbCrLf & " JurisdictionId = " & JurisdictionId
            lsSql = lsSql & " WHERE Id = " & Id & ""
            RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lblnTxn, "TCDataSource")
        Catch ex As Exception
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lblnTxn, "TCDataSource")
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "WR_AppHead", "Update", ex.Message)
            Throw

        End Try

    End Function
#End Region

#Region "Delete "
    ''' <summary>
    ''' Removes every row whose ProposalId matches, not a single Id, inside its own transaction. On
    ''' failure it logs, rolls back and rethrows.
    ''' </summary>
    Public Function Delete(ByVal piProposalId As Integer)
        Dim lblnTxn As Boolean
        Dim lsSql As String
        Try
            lblnTxn = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSql = " Delete From WR_AppHead Where ProposalId = " & piProposalId

            RALNETEC.DataAccess.clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource", Nothing)
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lblnTxn, "TCDataSource")
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "WR_AppHead", "Delete", ex.Message)
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lblnTxn, "TCDataSource")
            Throw
        Finally
            lsSql = Nothing
        End Try
    End Function

#End Region

End Class
