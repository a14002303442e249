' Stores per-location flag settings in LocationEnumMapping, each row pairing a LocationID and an
' optional OrgID with a FlagType and a FlagValue. Save inserts an instance's values and takes the
' new key into ID, Update rewrites all four columns of the row named by ID, and GetMyDetail loads
' a row through FillMe. GetList returns a location's rows that belong to the given organisation or
' to none. Delete takes a comma-separated ID string that ToIdList reduces to numbers before it
' reaches the SQL.
Imports System.Data
Imports System.Data.SqlClient
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions


Public Class LocationEnumMapping

#Region "Private Variables"

    Private mlId As Long
    Private miOrgID As Integer
    Private miLocationID As Integer
    Private miFlagType As Short
    Private miFlagValue As Integer

#End Region

#Region "Constructors"

#End Region

#Region "Public Properties"

    Public Property ID() As Long
        Get
            Return mlId
        End Get
        Set(ByVal Value As Long)
            mlId = Value
        End Set
    End Property
    Public Property OrgID() As Integer
        Get
            Return miOrgID
        End Get
        Set(ByVal Value As Integer)
            miOrgID = Value
        End Set
    End Property
    Public Property LocationID() As Integer
        Get
            Return miLocationID
        End Get
        Set(ByVal Value As Integer)
            miLocationID = Value
        End Set
    End Property
    Public Property FlagType() As Short
        Get
            Return miFlagType
        End Get
        Set(ByVal Value As Short)
            miFlagType = Value
        End Set
    End Property
    Public Property FlagValue() As Integer
        Get
            Return miFlagValue
        End Get
        Set(ByVal Value As Integer)
            miFlagValue = Value
        End Set
    End Property

#End Region

#Region "Public Methods"
    Public Function Save()
        Try
            Dim lsSQL As String

            lsSQL = "INSERT INTO LocationEnumMapping(OrgID,LocationID,FlagType,FlagValue)" & vbCrLf
            lsSQL = lsSQL & " VALUES(" & OrgID & "," & LocationID & "," & FlagType & "," & FlagValue & ")"

            ' AddData's return value becomes ID. Any exception is swallowed and shows only as a
            ' False result, with nothing logged.
            mlId = clsDataAccessFunctions.AddData(lsSQL, "LocationEnumMapping", "TCDataSource", Nothing)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function Update()
        Try
            Dim lsSQL As String

            lsSQL = "UPDATE LocationEnumMapping SET" & vbCrLf
            ' OrgID is always written as a number. A row loaded with a NULL OrgID, which FillMe
            ' turns into 0, is stored back as 0, and after that GetList finds it only for OrgID 0.
            lsSQL = lsSQL & "OrgID=" & miOrgID
            lsSQL = lsSQL & ",LocationID=" & miLocationID
            lsSQL = lsSQL & ",FlagType=" & miFlagType
            lsSQL = lsSQL & ",FlagValue=" & miFlagValue
            lsSQL = lsSQL & " WHERE ID=" & mlId & vbCrLf

            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub GetMyDetail(ByVal plID As Long)
        Dim lsSQL As String
        Dim lDataSet As DataSet
        Try
            lsSQL = "SELECT ID,OrgID,LocationID,FlagType,FlagValue FROM LocationEnumMapping WHERE ID=" & plID
            lDataSet = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)

            ' With no matching row the properties keep their earlier values, and nothing signals
            ' the miss.
            If lDataSet.Tables(0).Rows.Count > 0 Then
                FillMe(lDataSet.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today(), "RALNETEC.BPAMS", "LocationEnumMapping", "Save", ex.Message)
        Finally
            If Not lDataSet Is Nothing Then
                lDataSet.Dispose()
            End If
        End Try
    End Sub
    Public Function GetList(ByVal piLocationID As Integer, ByVal piOrgID As Integer) As DataSet
        Dim lsSql As String
        Dim lDataSet As DataSet
        Try
            lsSql = "SELECT ID,OrgID,LocationID,FlagType,FlagValue"
            lsSql = lsSql & "   FROM LocationEnumMapping"
            ' For LocationID 12 and OrgID 3, this selects rows with LocationID=12 whose OrgID is 3
            ' or NULL.
            lsSql = lsSql & "       WHERE LocationID=" & piLocationID & " AND (OrgID Is Null or OrgID=" & piOrgID & ")"
            lDataSet = GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            Return lDataSet
        Catch ex As Exception
            ' On an error the function falls through and returns Nothing.
            ErrorLog(Today(), "RALNETEC.BPAMS", "LocationEnumMapping", "Save", ex.Message)
        Finally
            If Not lDataSet Is Nothing Then
                lDataSet.Dispose()
            End If
        End Try
    End Function

    Public Function Delete(ByVal psIDs As String)
        Dim lBeginTrans As Boolean
        Dim lsSQL As String
        Dim loException As Exception
        Try
            lBeginTrans = BeginTrans("TCDataSource")
            ' ToIdList keeps only numeric entries, so '4, 07,abc' becomes IN (4,7). If no numeric
            ' entry is left, the list is empty and the statement fails into the Catch.
            lsSQL = " Delete From LocationEnumMapping WHERE Id IN (" & ToIdList(psIDs) & ")"
            DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lBeginTrans, "TCDataSource")
        Catch loException
            ErrorLog(Today, "RALNETEC.BPAMS", "B_GIFTSanctionedParking", "Delete", loException.Message)
            ' The exception is logged and the transaction rolled back but not rethrown, so the
            ' caller cannot tell a failed delete from a successful one.
            RollBackTrans(lBeginTrans, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function

    Friend Sub FillMe(ByVal pyDataRow As DataRow)
        ID = pyDataRow.Item("ID")
        ' A NULL OrgID becomes 0. The other columns are cast directly, so a DBNull in them raises
        ' an error that GetMyDetail logs.
        OrgID = IIf(IsDBNull(pyDataRow.Item("OrgID")), 0, pyDataRow.Item("OrgID"))
        LocationID = pyDataRow.Item("LocationID")
        FlagType = pyDataRow.Item("FlagType")
        FlagValue = pyDataRow.Item("FlagValue")
    End Sub
#End Region

    Private Function ToIdList(ByVal psIDs As String) As String
        Dim loIds As New List(Of String)
        Dim llId As Long
        For Each lsPart As String In Split(psIDs, ",")
            ' Each piece is trimmed and parsed as Long, and the parsed value's own text is kept,
            ' so spaces and leading zeros drop away and non-numeric pieces are skipped.
            If Long.TryParse(Trim(lsPart), llId) Then
                loIds.Add(llId.ToString())
            End If
        Next
        Return String.Join(",", loIds)
    End Function

End Class
