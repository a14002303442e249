' Stores and reads links between an office and a scrutiny flow, one row per pair. Save inserts
' OfficeId and ScrutinyFlowId and keeps the returned key as ID. Update rewrites both columns of
' the row with that ID, so ID must first be set by Save, GetMyDetail or the ID property.
' GetMyDetail fills the instance from one row by ID through Ini_MstFlow, GetScrutinyMappingList
' returns every office row for one flow, and Delete removes all of a flow's rows at once. Save,
' Update and Delete each wrap their statement in BeginTrans and CommitTrans, rolling back and
' logging on any exception.
Option Explicit On

Imports RALNETEC.DataAccess

#Region "Class : Mst_ScrutinyFlowMapping"

#Region "Scrutiny Flow Mapping"

Public Class Mst_ScrutinyFlowMapping

#Region "properties declaration"

#Region "primary key"
    Private miId As Integer

    Public Property ID() As Integer
        Get
            Return miId
        End Get
        Set(ByVal value As Integer)
            miId = value
        End Set
    End Property
#End Region

    '' Varuables
    ''''''''''''''''''''''''''''''''''''''''
    '''''''''private object variables'''''''
    ''''''''''''''''''''''''''''''''''''''''

#Region "private object variables"
    Private miOfficeId As Integer
    Private miScrutinyFlowId As Integer


#End Region


#Region "public properties"

    Public Property OfficeId() As Integer
        Get
            Return miOfficeId
        End Get
        Set(ByVal value As Integer)
            miOfficeId = value
        End Set
    End Property
    Public Property ScrutinyFlowId() As Integer
        Get
            Return miScrutinyFlowId
        End Get
        Set(ByVal value As Integer)
            miScrutinyFlowId = value
        End Set
    End Property

#End Region

#End Region
#Region "Save"

    Public Function Save()
        Try
            Dim pbTransStarted As Boolean
            Dim pssql As String
            Dim plErr As System.Exception
            pbTransStarted = clsDataAccessFunctions.BeginTrans("DataSource")

            pssql = "INSERT INTO Mst_ScrutinyFlowMapping(OfficeId, ScrutinyFlowId "
            pssql = pssql & ")" & vbCrLf & _
                    "VALUES (" & _
                    miOfficeId & "," & _
                    miScrutinyFlowId & ")"
            ' AddData's result is converted implicitly and becomes ID, so Update can target the
            ' new row.
            miId = clsDataAccessFunctions.AddData(pssql, "Mst_ScrutinyFlowMapping", "TCDataSource", Nothing)

            clsDataAccessFunctions.CommitTrans(True, "DataSource")

        Catch plErr As Exception
            ' Rolls back the transaction begun above and logs the error; the exception goes no
            ' further, so the caller sees no failure apart from the log.
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Mst_ScrutinyFlowMapping", "Save", plErr.Message)
        Finally
        End Try

    End Function
#End Region

#Region "Update"

    Public Function Update()
        Dim pbTransStarted As Boolean
        Dim SQL As String
        Try
            Dim plErr As System.Exception
            pbTransStarted = clsDataAccessFunctions.BeginTrans("DataSource")

            SQL = "UPDATE Mst_ScrutinyFlowMapping SET "

            SQL = SQL & " OfficeId = " & miOfficeId & "," & vbCrLf & _
                        " ScrutinyFlowId = " & miScrutinyFlowId

            ' Only the row whose ID equals the held value changes; other rows for the same flow
            ' are untouched.
            SQL = SQL & " WHERE ID = " & miId
            clsDataAccessFunctions.UpdateData(SQL, "TCDataSource", Nothing)

            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch plErr As Exception
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "Mst_ScrutinyFlowMapping", "Update", plErr.Message)
        Finally
            SQL = Nothing
        End Try
    End Function
#End Region

#Region "     Get Details"


    ''' <summary>
    ''' Loads the row with this ID into the properties; when none matches, they keep their earlier
    ''' values. The function returns Nothing on every path.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Integer)
        Dim lsSql As String
        Dim lds As DataSet
        Try
            lsSql = "SELECT ID,OfficeId, ScrutinyFlowId From Mst_ScrutinyFlowMapping Where ID = " & piID
            lds = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            If lds.Tables(0).Rows.Count > 0 Then
                Ini_MstFlow(lds.Tables(0).Rows(0))
            End If

        Catch oExp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "Mst_ScrutinyFlowTemplate", "GetMyDetail", oExp.Message)
        Finally
            lds = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns every office mapped to the given flow, for example all rows with ScrutinyFlowId 5;
    ''' on error it logs and returns Nothing.
    ''' </summary>
    Public Function GetScrutinyMappingList(ByVal piScrutinyFlowId As Integer) As DataSet
        Dim lsSql As String
        Dim lds As DataSet
        Try
            lsSql = "SELECT ID,OfficeId, ScrutinyFlowId From Mst_ScrutinyFlowMapping Where ScrutinyFlowId = " & piScrutinyFlowId
            lds = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            Return lds

        Catch oExp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "Mst_ScrutinyFlowTemplate", "GetScrutinyMappingList", oExp.Message)
        Finally
            lds = Nothing
        End Try
    End Function

#End Region


#Region " '' Static methods"

    ''' <summary>
    ''' A DBNull in any of the three columns makes its CType throw, which the caller's Catch logs,
    ''' leaving the columns before it assigned.
    ''' </summary>
    Friend Sub Ini_MstFlow(ByVal pyDataRow As DataRow)
        ID = CType(pyDataRow.Item("ID"), Integer)
        OfficeId = CType(pyDataRow.Item("OfficeId"), Integer)
        ScrutinyFlowId = CType(pyDataRow.Item("ScrutinyFlowId"), Integer)

    End Sub


#End Region

#Region "Delete Function"

    ''' <summary>
    ''' Deletes by ScrutinyFlowId, not by ID: Delete(5) removes every office mapping for flow 5 and
    ''' leaves the instance's properties untouched.
    ''' </summary>
    Public Function Delete(ByVal piScrutinyFlowId As Integer)
        Dim pbTransStarted As Boolean
        Dim pssql As String
        Try
            Dim plErr As System.Exception
            pbTransStarted = clsDataAccessFunctions.BeginTrans("DataSource")

            pssql = ("DELETE Mst_ScrutinyFlowMapping WHERE ScrutinyFlowId = " & piScrutinyFlowId)

            clsDataAccessFunctions.DeleteData(pssql, "TCDataSource", Nothing)

            ' Reached only when DeleteData returns without an exception; otherwise the Catch rolls
            ' back.
            clsDataAccessFunctions.CommitTrans(True, "DataSource")

        Catch plErr As Exception
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Mst_ScrutinyFlowMapping", "Delete", plErr.Message)
        Finally
        End Try

    End Function

#End Region

End Class
#End Region
#End Region
