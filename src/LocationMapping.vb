' Holds one LocationMapping row and offers insert, query and delete on that table, plus a lookup
' of BP_Misc descriptions linked to a location. Save inserts CategoryId, LocationId and LocMapId
' and keeps the generated key in Id. The other methods take their keys as arguments and do not
' read or set the properties. The query and delete methods log errors without rethrowing, so a
' failed read returns Nothing and a failed delete is not reported to the caller.
Imports RALNETEC.DataAccess
Imports Microsoft.VisualBasic

Public Class LocationMapping
#Region " Variables "
    ''' <summary>
    ''' Backing fields for one mapping row; only Save reads them, and nothing in this class fills
    ''' them from the database.
    ''' </summary>
    Private miId As Integer
    Private miCategoryId As Integer
    Private miLocationId As Integer
    Private miLocMapId As Integer
#End Region

#Region " Properties "
    Public Property Id() As Integer
        Get
            Id = miId
        End Get
        Set(ByVal value As Integer)
            miId = value
        End Set
    End Property

    Public Property CategoryId() As Integer
        Get
            CategoryId = miCategoryId
        End Get
        Set(ByVal value As Integer)
            miCategoryId = value
        End Set
    End Property

    Public Property LocationId() As Integer
        Get
            LocationId = miLocationId
        End Get
        Set(ByVal value As Integer)
            miLocationId = value
        End Set
    End Property

    Public Property LocMapId() As Integer
        Get
            LocMapId = miLocMapId
        End Get
        Set(ByVal value As Integer)
            miLocMapId = value
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Inserts the three mapping values as bare numbers through the "DataSource" name and stores
    ''' the returned key in Id. It re-raises any error after logging it.
    ''' </summary>
    Public Function Save()
        'Save record in LocationMapping Table
        Dim lsSql As String
        Try
            'insert record
            lsSql = "Insert Into LocationMapping (CategoryId, LocationId, LocMapId ) " _
                               & " Values (" & CategoryId & "" _
                               & "," & LocationId & "" _
                               & "," & LocMapId & "" _
                               & ")"
            'Execute sql query
            miId = clsDataAccessFunctions.AddData(lsSql.ToString, "LocationMapping", "DataSource", Nothing)

        Catch lerrException As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LocationMapping", "Save", lerrException.Message)
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function

    'Purpose : This function is used to get the list of location mappings
    Public Function GetLocMapList(ByVal piLocId As Integer, Optional ByVal piCategoryId As Integer = 0) As DataSet
        ' Lists mappings for one location, optionally narrowed to a category. For example, piLocId
        ' 5 and piCategoryId 2 give "... Where LocationId IN (5) And CategoryId=2 order by Id
        ' Asc".
        Dim lsSQL As String
        Dim lItem_dataSet As DataSet
        Try
            lsSQL = "Select  Id, CategoryId, LocationId, LocMapId " _
                 & " From LocationMapping Where LocationId IN (" & piLocId & ")"
            ' A category of 0, the default, or any negative value skips the category filter and
            ' returns all categories for the location.
            If piCategoryId > 0 Then
                lsSQL = lsSQL & " And  CategoryId=" & piCategoryId
            End If

            lsSQL = lsSQL & " order by Id Asc "

            lItem_dataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lItem_dataSet
        Catch lerrException As Exception
            ' The exception is swallowed and the function ends without a Return, so a failed query
            ' returns Nothing; callers should check for it before using Tables.
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "LocationMapping", "GetLocMapList", lerrException.Message)
        Finally
            lsSQL = Nothing
            lItem_dataSet = Nothing
        End Try
    End Function

    'Purpose : This function is used to delete record from LocationMapping
    Public Function DeleteByLocID(ByVal piLocId As Integer, ByVal piCategoryId As Integer)
        Dim lblnBeginTrans As Boolean
        Dim lsSQL As String
        Try
            'BEGIN TRANS
            lblnBeginTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' Both conditions must match, so only one category's mappings for the location are
            ' removed.
            lsSQL = " Delete From LocationMapping Where LocationId = " & piLocId & " And CategoryId=" & piCategoryId & ""

            clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource", Nothing)

            Call clsDataAccessFunctions.CommitTrans(lblnBeginTrans, "TCDataSource")
            'COMMIT TRANS
        Catch lerrException As Exception
            ' After logging, the transaction is rolled back and the error is not rethrown, so the
            ' caller cannot tell a failed delete from a successful one.
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LocationMapping", "DeleteByLocID", lerrException.Message)
            'ROLLBACK TRANS
            Call clsDataAccessFunctions.RollBackTrans(lblnBeginTrans, "TCDataSource")
            'ROLLBACK TRANS
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the Description and FlagValue of each BP_Misc entry whose id appears as a FlagValue
    ''' in LocationEnumMapping for the location, sorted by description. On error it returns Nothing.
    ''' </summary>
    Public Function GetMiscList(ByVal piLocId As Integer) As DataSet
        Dim lsSQL As String
        Dim lItem_dataSet As DataSet
        Try
            lsSQL = "Select BP.Description,LEM.FlagValue" _
                  & " from BP_Misc BP " _
                  & " Inner Join LocationEnumMapping LEM on LEM.FlagValue=BP.id" _
                  & " Where LEM.LocationID=" & piLocId
            lsSQL = lsSQL & " order by BP.Description "
            lItem_dataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lItem_dataSet
        Catch lerrException As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "GetMiscList", "GetMiscList", lerrException.Message)
        Finally
            lsSQL = Nothing
            lItem_dataSet = Nothing
        End Try
    End Function
#End Region
End Class
