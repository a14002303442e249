' Reads and writes FR_AppHead rows, which hold a proposal's plot status and building height. One
' instance mirrors the four columns. Save inserts the current values and keeps the new key in Id.
' Update writes PlotStatus and BuildingHeight back to the row named by Id. GetFRDetail and
' Initialize_Data load one row into the instance, while GetFRDetailByProposalId returns all rows
' for a proposal as a DataSet, and Delete removes rows by proposal rather than by Id.
Imports System.Data.SqlClient
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class FR_AppHead

#Region "Private Variables"

    Private miId As Integer
    Private miProposalId As Integer
    Private msPlotStatus As String
    Private mdBuildingHeight As Double

#End Region

#Region "Constructors"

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
    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property
    Public Property PlotStatus() As String
        Get
            Return msPlotStatus
        End Get
        Set(ByVal Value As String)
            msPlotStatus = Value
        End Set
    End Property
    Public Property BuildingHeight() As Double
        Get
            Return mdBuildingHeight
        End Get
        Set(ByVal Value As Double)
            mdBuildingHeight = Value
        End Set
    End Property

#End Region

#Region "Public Methods"

    Public Function Save()
        Try
            Dim lsSQL As String
            ' For ProposalId 7 and BuildingHeight 12.5 the statement ends with Values (7,<status
            ' quoted by GetQuote>,12.5). Id is not listed, so the key comes from the database
            ' through AddData's return value.
            lsSQL = "Insert Into FR_AppHead (ProposalId, PlotStatus, BuildingHeight )  Values (" _
                        & ProposalId _
                        & "," & clsFunctions.GetQuote(PlotStatus, False) _
                        & "," & BuildingHeight & ")"
            miId = AddData(lsSQL.ToString, "FR_AppHead", "DataSource", Nothing)
        Catch lobjException As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "FR_AppHead", "Save", lobjException.Message)
            ' After logging, the error is raised again from the Err object so the caller still
            ' sees it. miId keeps its earlier value because the assignment never ran.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function


    ''' <summary>
    ''' Loads the row whose Id matches into this instance. When nothing matches or the load fails, Id
    ''' becomes 0 but the other properties keep their earlier values, so callers should test Id = 0.
    ''' </summary>
    Public Function GetFRDetail(ByVal piId As Integer)
        Dim lsSQL As String
        Dim lDataSet As DataSet

        Try
            lsSQL = "Select  Id, ProposalId, PlotStatus, BuildingHeight From FR_AppHead Where Id=" & piId
            lDataSet = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)

            If lDataSet.Tables(0).Rows.Count > 0 Then
                Initialize_Data(lDataSet.Tables(0).Rows(0))
            Else
                Id = 0
            End If

        Catch lobjException As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "FR_AppHead", "GetFRDetails", lobjException.Message)
            Id = 0
        Finally
            lsSQL = Nothing
            lDataSet = Nothing
        End Try
    End Function

    Friend Sub Initialize_Data(ByVal pyDataRow As DataRow)

        ' Each column is converted implicitly to its property's type, so a DBNull in any of the
        ' four columns raises a cast error. When this is called from GetFRDetail, that error is
        ' caught there and Id is reset to 0.
        Id = pyDataRow.Item("Id")
        ProposalId = pyDataRow.Item("ProposalId")
        PlotStatus = pyDataRow.Item("PlotStatus")
        BuildingHeight = pyDataRow.Item("BuildingHeight")

    End Sub

    ''' <summary>
    ''' Returns every header for the proposal in ascending Id order. On an error it logs and
    ''' rethrows.
    ''' </summary>
    Public Function GetFRDetailByProposalId(ByVal piProposalId As Integer) As DataSet
        Dim lsSQL As String
        Dim lDataSet As DataSet

        Try
            lsSQL = "Select  Id, ProposalId, PlotStatus, BuildingHeight From FR_AppHead Where ProposalId=" & piProposalId
            lsSQL = lsSQL & " Order by Id Asc "
            lDataSet = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lDataSet
        Catch lobjException As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "FR_AppHead", "GetFRDetailByProposalId", lobjException.Message)
            Throw
        Finally
            ' Clearing the locals here runs after the Return value has been taken, so the caller
            ' still receives the DataSet.
            lsSQL = Nothing
            lDataSet = Nothing
        End Try
    End Function

    Public Function Update()
        Dim lbBeginTrans As Boolean
        Dim lsSQL As String
        Try

            ' The flag BeginTrans returns is passed unchanged to CommitTrans on success and to
            ' RollBackTrans on failure.
            lbBeginTrans = BeginTrans("TCDataSource")

            ' Only PlotStatus and BuildingHeight are written; ProposalId stays as stored. With Id
            ' = 0 the WHERE clause matches no row.
            lsSQL = "UPDATE FR_AppHead SET "
            lsSQL = lsSQL & " PlotStatus = " & clsFunctions.GetQuote(PlotStatus, False) & "," & vbCrLf & " BuildingHeight = " & BuildingHeight & ""
            lsSQL = lsSQL & " WHERE Id = " & Id & ""

            UpdateData(lsSQL, "TCDataSource", Nothing)

            CommitTrans(lbBeginTrans, "TCDataSource")
        Catch lobjException As Exception
            ' Rolls back before logging, then Throw rethrows the original exception with its stack
            ' trace.
            RollBackTrans(lbBeginTrans, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "FR_AppHead", "Update", lobjException.Message)
            Throw
        Finally
            lbBeginTrans = Nothing
            lsSQL = Nothing
        End Try
    End Function

    Public Function Delete(ByVal piProposalId As Integer)
        Dim lbBeginTrans As Boolean
        Dim lsSQL As String
        Try
            lbBeginTrans = BeginTrans("TCDataSource")
            ' Removes every header row of the proposal, not only the one whose key is in Id.
            lsSQL = " Delete From FR_AppHead Where ProposalId = " & piProposalId
            DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lbBeginTrans, "TCDataSource")
        Catch loException As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "FR_AppHead", "Delete", loException.Message)
            ' Unlike Update, this method logs first and rolls back second before rethrowing.
            RollBackTrans(lbBeginTrans, "TCDataSource")
            Throw
        Finally
            lsSQL = Nothing
        End Try
    End Function

#End Region

End Class
