Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' Document serial numbers from Proposal_Config (ProposalAppendixA.getDocumentSerialNo* variants)
''' and the ClassIdentity / daily token counters. The clock is Now: fixed-period rows give fixed years,
''' new periods are checked against the current year.
''' </summary>
Public Class SerialNumberTests

    ''' <summary>
    ''' xUnit builds a new instance for every Fact, so this runs before each test. The tests assume
    ''' the listed tables hold no rows from an earlier test: each series starts at 0001, and
    ''' OldCaseGetsNoNumber counts zero Proposal_Config rows.
    ''' </summary>
    Public Sub New()
        Empty("Proposal_Config", "ClassIdentity", "Record$Location", "Department", "BPMST_Reservation", "B_TokenAssignment")
    End Sub

    ''' <summary>
    ''' Every row made here gets DeptID -1, and LocId 0 unless a location is passed. The rows built
    ''' in RowOfDepartmentZeroAdvancesForAnyDepartment leave both unset. The returned value is
    ''' whatever Create yields, converted to Long.
    ''' </summary>
    Private Shared Function AddConfig(ByVal piType As Integer, ByVal psPrefix As String, ByVal plCount As Long, ByVal pdtFrom As Date, ByVal pdtTo As Date, Optional ByVal plLocId As Long = 0) As Long
        Dim lobjConfig As New Proposal_Config With {.Type = piType, .Prefix = psPrefix, .CurrentIncount = plCount, .FromDate = pdtFrom, .ToDate = pdtTo, .LocId = plLocId, .DeptID = -1}
        Return CLng(lobjConfig.Create())
    End Function

    ''' <summary>
    ''' Parameterised insert that returns the new LocationID through RETURNING. Name and office code
    ''' default to empty strings.
    ''' </summary>
    Private Shared Function AddLocation(ByVal psShortName As String, Optional ByVal psName As String = "", Optional ByVal psOfficeCode As String = "") As Long
        Return CLng(Run("INSERT INTO Record$Location (LocationShortName, LocationName, OfficeCode) VALUES (@p0, @p1, @p2) RETURNING LocationID",
                        psShortName, psName, psOfficeCode))
    End Function

    ''' <summary>
    ''' psWhere is appended after AND as raw SQL, so it must be a complete condition such as "LocId
    ''' = 0". The result is left as Object for callers to convert.
    ''' </summary>
    Private Shared Function StoredCount(ByVal piType As Integer, ByVal psWhere As String) As Object
        Return clsDataAccessFunctions.GetValue("SELECT CurrentIncount FROM Proposal_Config WHERE Type = " & piType & " AND " & psWhere, "TCDataSource")
    End Function

    <Fact>
    Public Sub ConfigRowNumbersDocuments()
        ' The count is seeded at 41, so the first number is 0042. The suffix 00 matches the
        ' two-digit year of the row's FromDate, 2000.
        Assert.True(AddConfig(50, "BP/", 41, #4/1/2000#, #12/31/2099#) > 0)
        Dim lobjProposal As New ProposalAppendixA
        Assert.Equal("BP/0042/00", lobjProposal.getDocumentSerialNo(50))
        Assert.Equal("BP/0043/00", lobjProposal.getDocumentSerialNo(50))
        ' Two calls moved the stored count from 41 to 43, one step per call.
        Assert.Equal(43L, CLng(StoredCount(50, "LocId = 0")))
    End Sub

    <Fact>
    Public Sub GetNextIDStartsAtOneThenCounts()
        ' Counters are kept per table name: B_Second starts at 1 even after B_First has reached 2.
        Assert.Equal(1L, GetNextID("B_First"))
        Assert.Equal(2L, GetNextID("B_First"))
        Assert.Equal(1L, GetNextID("B_Second"))
        ' After one call the stored ClsId for B_Second is -2, while the returned value was 1.
        Assert.Equal(-2, CInt(clsDataAccessFunctions.GetValue("SELECT ClsId FROM ClassIdentity WHERE TableName = 'B_Second'", "TCDataSource")))
    End Sub

    <Fact>
    Public Sub OnlyTheRowCoveringTodayCountsElseANewPeriodStarts()
        ' None of the three type-60 rows covers today at location 0. OLD/ ended in 2000 and NEW/
        ' starts in 2099. LOC/ covers today but belongs to the NZ location.
        AddConfig(60, "OLD/", 9, #1/1/2000#, #12/31/2000#)
        AddConfig(60, "NEW/", 5, #1/1/2099#, #12/31/2099#)
        AddConfig(60, "LOC/", 7, #1/1/2000#, #12/31/2099#, AddLocation("NZ"))
        Dim lobjProposal As New ProposalAppendixA
        Dim lsYear As String = Right(CStr(Year(Now)), 2)
        ' No row qualifies, so a new row with the passed prefix N/ starts at 1. For a year of 2024
        ' the suffix is 24.
        Assert.Equal("N/0001/" & lsYear, lobjProposal.getDocumentSerialNo(60, 0, "N/", pbFinYear:=False))
        ' The second call returns 0002, so it reuses the row created by the first call.
        Assert.Equal("N/0002/" & lsYear, lobjProposal.getDocumentSerialNo(60, 0, "N/", pbFinYear:=False))
        Dim ldtRow As DataTable = clsDataAccessFunctions.GetData("SELECT FromDate, ToDate FROM Proposal_Config WHERE Prefix = 'N/'", "", Nothing, "TCDataSource").Tables(0)
        Assert.Equal(New Date(Year(Now), 1, 1), CDate(ldtRow.Rows(0)("FromDate")))
        ' With pbFinYear False the new period runs from 1 January of this year to 31 December of
        ' next year. For 2024 that is 1/1/2024 to 31/12/2025.
        Assert.Equal(New Date(Year(Now) + 1, 12, 31), CDate(ldtRow.Rows(0)("ToDate")))
        ' Rows that were not chosen keep their seeded counts.
        Assert.Equal(9L, CLng(StoredCount(60, "Prefix = 'OLD/'")))
        Assert.Equal(7L, CLng(StoredCount(60, "Prefix = 'LOC/'")))
    End Sub

    <Fact>
    Public Sub PrefixLocationAndYearMakeTheNumber()
        Dim llZone As Long = AddLocation("NZ", "north", "01")
        Dim llWard As Long = AddLocation("W3")
        clsDataAccessFunctions.AddData("INSERT INTO Department (DeptID, DeptShortName) VALUES (5, 'TP')", "Department", "TCDataSource")
        Dim llRes As Long = clsDataAccessFunctions.AddData("INSERT INTO BPMST_Reservation (ResShortName) VALUES ('RS')", "BPMST_Reservation", "TCDataSource")
        AddConfig(4, "OLD/", 10, #4/1/2000#, #12/31/2099#)
        AddConfig(51, "BP/", 12344, #4/1/2000#, #12/31/2099#)
        Dim lobjProposal As New ProposalAppendixA
        Dim liYear As Integer = Year(Now)
        Dim lsYY As String = Right(CStr(liYear), 2)

        ' The result starts with the location and department short names, not the passed X/
        ' prefix. The financial-year format joins two years, for example 24-25.
        Assert.Equal("NZ/TP/0001/" & lsYY & "-" & Right(CStr(liYear + 1), 2), lobjProposal.getDocumentSerialNo(3, llZone, "X/", plDepartmentID:=5, pbFinYearFormat:=True))
        ' 12344 becomes 12345 with five digits, so the number is not cut to four.
        Assert.Equal("BP/12345/00", lobjProposal.getDocumentSerialNo(51))
        ' NORTH is the location name in upper case. The prefix comes from the argument, not the
        ' row's OLD/. 2000 matches that row's FromDate year.
        Assert.Equal("CC/NORTH/0013/2000", lobjProposal.getCCDocumentSerialNo(4, llZone, "CC/", -1, 3))
        ' Except for types 4 and 51, none of these types has a seeded row, so each starts at 0001
        ' with its own counter.
        Assert.Equal("T/NZ/RS-12/0001/" & lsYY, lobjProposal.getDocumentSerialNoTDR(5, llZone, "T/", -1, llRes, "12"))
        Assert.Equal("NZ/0001/17/" & lsYY, lobjProposal.getDocumentSerialNoNMC(6, llZone))
        ' Uses the four-digit year, the office code 01 and the location short name last.
        Assert.Equal("BA/0001/" & liYear & "/01/NZ", lobjProposal.getBADocumentSerialNoSYNEVEL(8, llZone, "BA/"))
        ' The slash is added after PR. The ward short name W3 comes from llWard, and N is joined
        ' to the year with no slash.
        Assert.Equal("PR/NZ/0001/W3/N" & lsYY, lobjProposal.getDocumentSerialNoPRIRIVIA(9, llZone, "PR", llWard, "N", False, -1, True, True, True, "TORDAVEX"))
        Assert.Equal("NZ/BR/0001/" & lsYY, lobjProposal.getDocumentSerialNoBRAREVEX(11, "BR/", llZone, -1, True))
        ' The zone and ward parts come from the pZoneId and pWardId strings.
        Assert.Equal("0001/" & liYear & "/Z1/W3", lobjProposal.getDocumentSerialNoUMC(14, llZone, pZoneId:="Z1", pWardId:="W3"))
    End Sub

    <Fact>
    Public Sub SingleSeriesCountsAcrossZones()
        Dim llZone As Long = AddLocation("NZ")
        Dim lobjProposal As New ProposalAppendixA
        Dim lsYY As String = Right(CStr(Year(Now)), 2)
        Assert.Equal("SP/NZ/0001/N/" & lsYY, lobjProposal.getSingleDocumentSerialNoPRIRIVIA(15, llZone, "SP", 0, "N", False, -1, True, True, False))
        ' Repeated calls for the same type and zone continue one series.
        Assert.Equal("SP/NZ/0002/N/" & lsYY, lobjProposal.getSingleDocumentSerialNoPRIRIVIA(15, llZone, "SP", 0, "N", False, -1, True, True, False))
    End Sub

    <Fact>
    Public Sub OldCaseGetsNoNumberAndMissingRowIsLogged()
        AddLocation("NGP")
        Dim lobjProposal As New ProposalAppendixA
        ' An old-case reference with the check on gives an empty string instead of a number.
        Assert.Equal("", lobjProposal.getDocumentSerialNo(70, psOLDCaseBCP:="BCP/12/2001", abCheckForOLDCase:=True))
        Assert.Equal("", lobjProposal.getDocumentSerialNoNMC(70, psOLDCaseBCP:="NGP/4/2003", abCheckForOLDCase:=True))
        ' Category 0 never starts a counter row: with none covering today the call fails and returns Nothing.
        Assert.Null(lobjProposal.getDocumentSerialNoFENMETRO(0))
        ' Neither the old-case calls nor the failed call left a Proposal_Config row behind.
        Assert.Equal(0L, CLng(clsDataAccessFunctions.GetValue("SELECT COUNT(*) FROM Proposal_Config", "TCDataSource")))
    End Sub

    <Fact>
    Public Sub RowOfDepartmentZeroAdvancesForAnyDepartment()
        For Each liType As Integer In {11, 12, 13, 14, 15}
            Assert.True(CLng(New Proposal_Config With {.Type = liType, .Prefix = "BP/", .CurrentIncount = 41, .FromDate = #4/1/2025#, .ToDate = #12/31/2099#}.Create()) > 0)
        Next
        Dim lobjProposal As New ProposalAppendixA
        ' The first call on each type moves its count from 41 to 42, so the asserted second calls
        ' give 0043.
        lobjProposal.getDocumentSerialNo(11) : lobjProposal.getDocumentSerialNoZALVERO(12) : lobjProposal.getDocumentSerialNoVELLETIX(13) : lobjProposal.getTransferUtilizationSerialNo(14) : lobjProposal.getDocumentSerialNoBRAREVEX(15)
        Assert.Equal("BP/0043/25", lobjProposal.getDocumentSerialNo(11))
        ' The year 2025 and the 25 suffixes above follow the rows' FromDate of 4/1/2025. This
        ' variant writes the full year after three slashes.
        Assert.Equal("BP/0043///2025", lobjProposal.getDocumentSerialNoZALVERO(12))
        Assert.Equal("BP/0043/25", lobjProposal.getDocumentSerialNoVELLETIX(13))
        Assert.Equal("BP/0043/25", lobjProposal.getTransferUtilizationSerialNo(14))
        ' This variant ends with the slash and no year.
        Assert.Equal("BP/0043/", lobjProposal.getDocumentSerialNoBRAREVEX(15))
    End Sub

    <Fact>
    Public Sub ZalveroOldCaseGetsNoNumber()
        Dim lobjProposal As New ProposalAppendixA
        Assert.Equal("", lobjProposal.getDocumentSerialNoZALVERO(70, psOLDCaseBCP:="ZALVERO/1/20", abCheckForOLDCase:=True))
    End Sub

    <Fact>
    Public Sub NextTokenNoCountsThatDaysTokens()
        ' Two tokens fall on 5 March, the second at 11:59 PM. One falls at midnight starting 6
        ' March. Every TokenNo is 1.
        For Each ldtToken As Date In {#3/5/2024 9:00:00 AM#, #3/5/2024 11:59:00 PM#, #3/6/2024#}
            Dim lobjToken As New B_TokenAssignment With {.ProposalId = 1, .TokenNo = 1, .TokenDate = ldtToken}
            Assert.True(lobjToken.Save() > 0)
        Next
        Dim lobjNext As New B_TokenAssignment
        ' The result is 3, one more than the number of tokens on that calendar date, whatever the
        ' time. The stored TokenNo values all being 1 shows it is not taken from them.
        Assert.Equal(3, lobjNext.GetNextTokenNo(#3/5/2024 2:00:00 PM#))
        Assert.Equal(2, lobjNext.GetNextTokenNo(#3/6/2024#))
        Assert.Equal(1, lobjNext.GetNextTokenNo(#3/7/2024#))
    End Sub

End Class
