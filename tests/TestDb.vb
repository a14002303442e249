Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' Helpers shared by the test classes, on "TCDataSource" through the library's DataAccess stand-in: emptying the tables
''' a test class uses, running SQL whose values are the parameters @p0, @p1, ... (text, date, Double, else whole number),
''' and a record's save/load round trip.
''' </summary>
Friend Module TestDb

    ''' <summary>Deletes every row of the tables given.</summary>
    Friend Sub Empty(ParamArray ByVal psTables() As String)
        For Each lsTable As String In psTables
            clsDataAccessFunctions.DeleteData("DELETE FROM " & lsTable, "TCDataSource")
        Next
    End Sub

    ''' <summary>Runs a statement with the values as @p0, @p1, ...; returns its result table, or Nothing when it gives none.</summary>
    Friend Function Table(ByVal psSQL As String, ParamArray ByVal pobjValues() As Object) As DataTable
        Dim lobjParams As New SortedList
        For liIndex As Integer = 0 To pobjValues.Length - 1
            Dim lsName As String = "@p" & liIndex
            Dim lenType As DbType = DbType.Int32
            If TypeOf pobjValues(liIndex) Is String Then lenType = DbType.String
            If TypeOf pobjValues(liIndex) Is Date Then lenType = DbType.DateTime
            If TypeOf pobjValues(liIndex) Is Double Then lenType = DbType.Double
            lobjParams.Add(lsName, New DBParameter(lsName, lenType, pobjValues(liIndex)))
        Next
        Dim lobjData As DataSet = clsDataAccessFunctions.GetData(psSQL, "", Nothing, "TCDataSource", lobjParams)
        Return If(lobjData.Tables.Count > 0, lobjData.Tables(0), Nothing)
    End Function

    ''' <summary>The first row of what the statement gives, or Nothing when there is no row.</summary>
    Friend Function Row(ByVal psSQL As String, ParamArray ByVal pobjValues() As Object) As DataRow
        Dim lobjTable As DataTable = Table(psSQL, pobjValues)
        Return If(lobjTable IsNot Nothing AndAlso lobjTable.Rows.Count > 0, lobjTable.Rows(0), Nothing)
    End Function

    ''' <summary>The first value of the first row (e.g. the key of INSERT ... RETURNING), or Nothing when there is no row.</summary>
    Friend Function Run(ByVal psSQL As String, ParamArray ByVal pobjValues() As Object) As Object
        Dim lobjRow As DataRow = Row(psSQL, pobjValues)
        Return If(lobjRow Is Nothing, Nothing, lobjRow(0))
    End Function

    ''' <summary>Saves a new record (insert: a key comes back), loads it, changes the loaded copy and saves it
    ''' (update: UpdateData's True comes back), then loads it again.</summary>
    Friend Function RoundTrip(Of T)(ByVal pobjNew As T, ByVal pfnLoad As Func(Of T), ByVal pfnChange As Action(Of T)) As T
        Assert.True(CLng(CObj(pobjNew).Save()) > 0)
        Dim lobjLoaded As T = pfnLoad()
        pfnChange(lobjLoaded)
        Assert.IsType(Of Boolean)(CObj(lobjLoaded).Save())
        Return pfnLoad()
    End Function

End Module
