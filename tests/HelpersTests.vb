Imports Xunit
Imports RALNETEC.DataAccess

Public Class HelpersTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this constructor empties Record$Location and
    ''' BP_CallingHistory before each one and the row counts and first-row reads below see only what
    ''' that test wrote.
    ''' </summary>
    Public Sub New()
        Empty("Record$Location", "BP_CallingHistory")
    End Sub

    ''' <summary>
    ''' The location starts with LocationFlag and category both 0, so later reads begin from known
    ''' values; the ID returned is used as the LocationID key.
    ''' </summary>
    Private Function AddLocation() As Long
        Return clsDataAccessFunctions.AddData("INSERT INTO Record$Location (LocationFlag, category) VALUES (0, 0)", "", "TCDataSource")
    End Function

    <Fact>
    Public Sub SqlTextFilterKeepsOnlyListCharacters()
        ' The ID filter keeps digits, commas, spaces and minus signs: "3, x5;,-1" loses only the x
        ' and the semicolon, and "7);DROP" keeps just the 7.
        Assert.Equal("3, 5,-1", SqlTextFilter.FilterIdList("3, x5;,-1"))
        Assert.Equal("7", SqlTextFilter.FilterIdList("7);DROP"))
        ' The column filter keeps letters, dots, brackets, commas and spaces, so only the trailing
        ' ";--" is dropped; Nothing passes through either filter as Nothing.
        Assert.Equal("PL.[FileName], Id", SqlTextFilter.FilterColumnList("PL.[FileName], Id;--"))
        Assert.Null(SqlTextFilter.FilterIdList(Nothing))
        Assert.Null(SqlTextFilter.FilterColumnList(Nothing))
    End Sub

    <Fact>
    Public Sub CommonSqlFunctionsUpdatesReadsAndRunsProcedure()
        Dim llId As Long = AddLocation()
        Dim lobjCommon As New CommonSqlFunctions
        Assert.True(lobjCommon.UpdateLocationFlag(4, llId))
        Assert.True(lobjCommon.UpdatemandalLoc(9, llId))
        ' The extra filter "category = 9" matches only if UpdatemandalLoc wrote 9 to category, so
        ' one returned row checks both updates together.
        Dim ldtRow As DataTable = lobjCommon.GetCommonSql(llId, "LocationID", "Record$Location", "category = 9")
        Assert.Equal(1, ldtRow.Rows.Count)
        Assert.Equal(4, CInt(ldtRow.Rows(0)("LocationFlag")))
        ' The argument goes into the SQL text as written, so the list carries its own quotes; each
        ' result row holds one item in its first column.
        Dim ldtItems As DataTable = lobjCommon.ExecuteStoreProcedure("FN_Split", "'3,5'")
        Assert.Equal({"3", "5"}, ldtItems.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
    End Sub

    <Fact>
    Public Sub CommonSqlFunctionsMakesCallingHistory()
        Assert.True(New CommonSqlFunctions().Make_BP_CallingHistory(12, 3, 4, 5, 6, 7, 1, #1/10/2024#))
        Dim lobjRow As DataRow = Row("SELECT * FROM BP_CallingHistory WHERE ProposalID = @p0", 12)
        Assert.Equal(6, CInt(lobjRow("DesignationID")))
        Assert.Equal(#1/10/2024#, CDate(lobjRow("CallingDate")))
    End Sub

    <Fact>
    Public Sub CommonSqlFunctionsReturnsNothingForUnknownObjects()
        Dim lobjCommon As New CommonSqlFunctions
        ' An unknown view or procedure yields Nothing rather than an exception, so callers must
        ' check the result.
        Assert.Null(lobjCommon.GetCommonSql(1, "LocationID", "NoSuchView"))
        Assert.Null(lobjCommon.ExecuteStoreProcedure("NoSuchProcedure", "1"))
    End Sub

    <Fact>
    Public Sub ModVariablesWrapsTransactionsAndEncryption()
        Dim llId As Long = AddLocation()
        Dim lobjCommon As New CommonSqlFunctions
        ' The Boolean from BeginTransaction is handed back to RollBackTransaction or
        ' CommitTransaction; after the rollback LocationFlag is still the 0 written by
        ' AddLocation.
        Dim lbBegin As Boolean = BeginTransaction()
        Assert.True(lbBegin)
        lobjCommon.UpdateLocationFlag(7, llId)
        RollBackTransaction(lbBegin)
        Assert.Equal(0, CInt(lobjCommon.GetCommonSql(llId, "LocationID", "Record$Location").Rows(0)("LocationFlag")))
        lbBegin = BeginTransaction()
        lobjCommon.UpdateLocationFlag(7, llId)
        CommitTransaction(lbBegin)
        Assert.Equal(7, CInt(lobjCommon.GetCommonSql(llId, "LocationID", "Record$Location").Rows(0)("LocationFlag")))

        Dim lsCipher As String = Encrypt("secret 1")
        Assert.NotEqual("secret 1", lsCipher)
        Assert.Equal("secret 1", Decrypt(lsCipher))
    End Sub

    <Fact>
    Public Sub GetErrorMessageMapsCodesToTexts()
        Assert.Equal("No Such Location exist", GetErrorMessage(ERROR_NO_SUCH_LOCATION_EXIST))
        Assert.Equal("Cannot delete this post. There is a reference with Department Head.", GetErrorMessage(ERROR_REFFERED_WITH_DEPARTMENTHEAD))
        ' The expected texts for 6002 and 6151 end in a tab, so the comparison includes it; codes
        ' with no text, such as 6020 and 0, give "UnKnown Error".
        Assert.Equal("KeyWord cannot be left blank" & vbTab, GetErrorMessage(6002))
        Assert.Equal("Please specify the symptom data to remove." & vbTab, GetErrorMessage(6151))
        Assert.Equal("UnKnown Error", GetErrorMessage(6020))
        Assert.Equal("UnKnown Error", GetErrorMessage(0))
    End Sub

End Class
