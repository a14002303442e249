' Represents one row of the proposal master lookup table, keyed by a numeric EnumType and a text
' EnumId, with a display Name. GetDetailByType returns all rows of one type as a DataSet.
' GetMyDetail finds the row for a given type and id and copies it into this instance's properties
' through Ini_Process. Errors in either query are logged, not raised.
Option Explicit On

Imports RALNETEC.DataAccess

Public Class Mst_ProposalMaster

    Private miId As Integer
    Private msName As String
    Private msEnumId As String
    Private miEnumType As Integer

    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal value As Integer)
            miId = value
        End Set
    End Property

    Public Property EnumType() As Integer
        Get
            Return miEnumType
        End Get
        Set(ByVal value As Integer)
            miEnumType = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal value As String)
            msName = value
        End Set
    End Property

    Public Property EnumId() As String
        Get
            Return msEnumId
        End Get
        Set(ByVal value As String)
            msEnumId = value
        End Set
    End Property

#Region " Functions"


    Public Function GetDetailByType(ByVal piEnumType As Integer) As DataSet
        Dim lsSql As String
        Dim lds As DataSet

        Try
            lsSql = "Select  Id, EnumId, EnumType, Name From Mst_ProposalMaster Where EnumType=" & piEnumType
            lsSql = lsSql & " order by Id Asc "
            lds = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            Return lds

        Catch oExp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Mst_ProposalMaster", "GetDetailByType", oExp.Message)
        Finally
            lsSql = Nothing
            ' Clearing lds after Return does not affect the DataSet the caller receives.
            lds = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fills the properties from the first row matching both keys, doubling single quotes in
    ''' psEnumId so it stays one literal. With no match the properties are unchanged, and the call
    ''' returns Nothing on every path.
    ''' </summary>
    Public Function GetMyDetail(ByVal piEnumType As Integer, ByVal psEnumId As String)

        Dim lsSql As String
        Dim lds As DataSet
        Try

            lsSql = "Select  Id, EnumId, EnumType, Name From Mst_ProposalMaster Where EnumType=" & piEnumType & " And EnumId='" & Replace(psEnumId, "'", "''") & "'"
            lds = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            If lds.Tables(0).Rows.Count > 0 Then
                Ini_Process(lds.Tables(0).Rows(0))
            End If

        Catch oExp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Mst_ProposalMaster", "GetDetailByType", oExp.Message)
        Finally
            lsSql = Nothing
            lds = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Assigns each column by name; a DBNull value makes the matching CType throw, which
    ''' GetMyDetail logs.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = CType(pyDataRow.Item("Id"), Integer)
        Name = CType(pyDataRow.Item("Name"), String)
        EnumId = CType(pyDataRow.Item("EnumId"), String)
        EnumType = CType(pyDataRow.Item("EnumType"), Integer)
    End Sub

#End Region

End Class
