Imports Xunit

''' <summary>
''' The rule-driven charge calculators (CALRERA, LORRETOR), the expression evaluator
''' they use, and the fee-input and challan-area records.
''' </summary>
Public Class ChargesTests

    ''' <summary>
    ''' Truncation runs before every test, since xUnit builds a new instance of the class for each
    ''' test, so no test sees the heads, rules or saved rows of another.
    ''' </summary>
    Public Sub New()
        ' TRUNCATE rather than DELETE: the calculators try rule rows in stored order, which a
        ' table refilled after DELETE need not keep.
        RALNETEC.DataAccess.clsDataAccessFunctions.DeleteData("TRUNCATE TABLE BPTMC_BudgetMaster, BPTMC_ChargesCalculation, ELLANO_BudgetMaster, " & _
            "ELLANO_ChargesCalculation, B_VELLETIXRateDescription, B_ChallanAreaCalculation", "TCDataSource")
    End Sub

    ''' <summary>
    ''' ID and BudgetCode are both bound to the first parameter, so every head's budget code equals
    ''' its ID.
    ''' </summary>
    Private Shared Sub AddHead(ByVal psPrefix As String, ByVal piId As Integer, ByVal psType As String, ByVal psDescription As String)
        Run("INSERT INTO " & psPrefix & "_BudgetMaster (ID, BudgetCode, Type, Description) VALUES (@p0, @p0, @p1, @p2)", piId, psType, psDescription)
    End Sub

    ''' <summary>
    ''' Every rule value, including Area, Rate and the limits, is passed as text so that it can hold
    ''' tokens such as :GPA: that the calculators replace before evaluating; a limit left at "0"
    ''' leaves the amount unclamped, as the first CalculateCharges assertion shows.
    ''' </summary>
    Private Shared Sub AddRule(ByVal psPrefix As String, ByVal piType As Integer, ByVal psCondition As String, ByVal psArea As String, _
                               ByVal psRate As String, ByVal psDefault As String, Optional ByVal psMin As String = "0", Optional ByVal psMax As String = "0")
        Run("INSERT INTO " & psPrefix & "_ChargesCalculation (ChargesType, Condition, Area, Rate, DefaultAmt, MINimum, MAXimum) " & _
            "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)", piType, psCondition, psArea, psRate, psDefault, psMin, psMax)
    End Sub

    <Fact>
    Public Sub CalreraBuildsChargesTableInSortOrderWithPenalty()
        ' Head 2001 gets no rule at all, which is what keeps it out of the table below.
        AddHead("BPTMC", 1001, "R", "Scrutiny Fee")
        AddHead("BPTMC", 1007, "R", "Development Charges")
        AddHead("BPTMC", 2001, "R", "Other")
        AddHead("BPTMC", 1003, "R", "Security Deposit")
        ' SortID works out as 1001 → 1, 1007 → 7, 2001 → 1 and 1003 → 3 + 10 = 13, so 1003 is
        ' pushed after 1007 although its ID is lower; the expected ID order checks that the table
        ' follows SortID.
        RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData("UPDATE BPTMC_BudgetMaster SET SortID = ID % 1000 + CASE WHEN ID = 1003 THEN 10 ELSE 0 END", "TCDataSource")
        ' For a residential proposal :BU: becomes 1 (the description below reads "1 = 1"), so this
        ' rule applies and the next is never reached: 500 × 2 + 100 = 1100.
        AddRule("BPTMC", 1001, ":BU: = 1", ":GPA:", "2", "100")
        AddRule("BPTMC", 1001, ":BU: = 2", ":GPA:", "3", "0")
        ' A rule with no condition always applies here: 500 × 10 = 5000.
        AddRule("BPTMC", 1007, Nothing, ":GPA:", "10", "0")
        ' Type 1111 is not listed as a head; with :GPA: at 500 its condition holds and its default
        ' of 250 is added to head 1007 instead.
        AddRule("BPTMC", 1111, ":GPA: > 100", "0", "0", "250")

        Dim lobjCalc As New CALRERAChargesCalculation With {.ProposalType = CALRERAChargesCalculation.enProposalType.Residential, .GrossPlotArea = 500}
        ' The CALRERA calculator returns its result through a method named
        ' CalculateLORRETORCharges; the first table of the DataSet holds one row per listed head.
        Dim ldtCharges As DataTable = lobjCalc.CalculateLORRETORCharges().Tables(0)

        ' 2001 has no rule (-1) and is left out; 1003 has none either but is listed as 0.
        Assert.Equal({"1001", "1007", "1003"}, ldtCharges.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ID"))).ToArray())
        ' Area and Rate come from the applied rule after token substitution: :GPA: gives 500 and
        ' the rate text gives 2.
        Assert.Equal({500D, 2D, 1100D}, {ldtCharges.Rows(0)("Area"), ldtCharges.Rows(0)("Rate"), ldtCharges.Rows(0)("Amount")})
        ' The description records the condition with its tokens already replaced, followed by its
        ' result.
        Assert.Contains("CONDITION : 1 = 1 = TRUE", CStr(ldtCharges.Rows(0)("Description")))
        ' 5000 for 1007 plus the 250 penalty of 1111.
        Assert.Equal(5250D, ldtCharges.Rows(1)("Amount"))
        Assert.Equal(0D, ldtCharges.Rows(2)("Amount"))
    End Sub

    <Fact>
    Public Sub LorretorPricesEachBuildingHeightAndPenaltyAlone()
        ' Head 9 gets no rule and head 50 is of type RC, so neither appears in a normal challan.
        AddHead("ELLANO", 8, "R", "Building Height Charges")
        AddHead("ELLANO", 9, "R", "No Rule")
        AddHead("ELLANO", 1007, "GR", "Development Charges")
        AddHead("ELLANO", 50, "RC", "Rada Roda")
        ' Only heights above 15 qualify, and each qualifying height is priced on its own with the
        ' height itself as the area.
        AddRule("ELLANO", 8, ":BH: > 15", ":BH:", "10", "0")
        ' With a gross plot area of 500 this condition fails, so 1007 itself comes to 0.
        AddRule("ELLANO", 1007, ":GPA: > 1000", ":GPA:", "1", "0")
        ' The expected 300 shows :PT: evaluates to 1 for this proposal type, so the penalty
        ' applies.
        AddRule("ELLANO", 1111, ":PT: = 1", "0", "0", "300")

        Dim lobjCalc As New LORRETORChargesCalculation With {.ChallanType = LORRETORChargesCalculation.enChallanType.NormalChallan, _
            .ProposalType = LORRETORChargesCalculation.enProposalType.Residentail, .GrossPlotArea = 500, .BHeights = New ArrayList From {10.0, 20.0, 40.0}}
        Dim ldtCharges As DataTable = lobjCalc.CalculateLORRETORCharges().Tables(0)

        ' Sorted by Type (GR before R). 1007 itself comes to 0, so the 300 penalty stands alone;
        ' head 8 sums 20*10 + 40*10 (height 10 fails the condition).
        Assert.Equal({"1007", "8"}, ldtCharges.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ID"))).ToArray())
        Assert.Equal({300D, 600D}, ldtCharges.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("Amount"))).ToArray())
        ' After the heights are summed, Area and Rate hold the last qualifying height, 40, and its
        ' rate 10, not a total area.
        Assert.Equal({40D, 10D}, {ldtCharges.Rows(1)("Area"), ldtCharges.Rows(1)("Rate")})

        ' An RC challan lists its heads even when they come to nothing.
        lobjCalc.ChallanType = LORRETORChargesCalculation.enChallanType.RadaRodaChallan
        ' Only the challan type changes; the same object and rules are reused.
        ldtCharges = lobjCalc.CalculateLORRETORCharges().Tables(0)
        Assert.Equal("50", ldtCharges.Rows(0)("ID"))
        Assert.Equal(0D, ldtCharges.Rows(0)("Amount"))
    End Sub

    <Fact>
    Public Sub EvaluatorParsesArithmeticAndBoolean()
        Dim ldValue As Double
        ' True comes back as -1 for comparisons and not. The cases fix precedence and grouping:
        ' -2^2 = -4 shows unary minus binds looser than ^, 2^3^2 = 64 shows ^ groups from the left
        ' as (2^3)^2, 10-3-2 = 5 shows subtraction runs left to right, 7\2 = 3 is integer division
        ' and ceiling(-2.3) = -2 rounds upward.
        Dim lobjCases As New Dictionary(Of String, Double) From {
            {"2+3*4", 14}, {"10-3-2", 5}, {"-2^2", -4}, {"(1+2)*3", 9}, {"7\2", 3}, {"7 mod 4", 3}, {"2^3^2", 64},
            {"1<2 and 3<4", -1}, {"2>3 or 0", 0}, {"not 0", -1}, {"250 >= 250", -1}, {"ceiling(2.3)", 3}, {"ceiling(-2.3)", -2}, {"int(2.7) + abs(-4)", 6}}
        For Each lobjCase In lobjCases
            ' e_eval returns -1 when the expression parses and evaluates, putting the result in
            ' its ByRef second argument.
            Assert.Equal(-1, e_eval(lobjCase.Key, ldValue))
            Assert.Equal(lobjCase.Value, ldValue)
        Next
    End Sub

    <Fact>
    Public Sub FirstApplicableRuleWinsAfterTokenSubstitution()
        ' Rules of one type are tried in stored order and the first whose condition holds is used:
        ' with plot area 250 this one fails (250 > 1000), the next holds and gives 250 × 2 = 500,
        ' and the third, though also true, is never reached.
        AddRule("ELLANO", 600, ":PA: > 1000", ":PA:", "1", "0")
        AddRule("ELLANO", 600, ":PT: = 1 and :PA: > 100", ":PA:", "2", "0")
        AddRule("ELLANO", 600, ":PA: > 100", ":PA:", "3", "0")
        ' A row with no condition and empty area and rate contributes only its default amount.
        AddRule("ELLANO", 600, Nothing, "", "", "50")
        Dim lobjCalc As New LORRETORChargesCalculation
        Dim lsDesc As String = "keep"

        ' The third argument is what replaces :PT:, as the "1 = 1" in the description shows, and
        ' the description collects every condition tried together with its result.
        Assert.Equal(500, lobjCalc.getCalculateCharges(600, lsDesc, 1, mdPlotArea:=250))
        Assert.Contains("CONDITION : 250 > 1000 = FALSE", lsDesc)
        Assert.Contains("CONDITION : 1 = 1 and 250 > 100 = TRUE", lsDesc)

        ' No condition holds: the row without a condition gives its default amount and its
        ' calculation description.
        lsDesc = "keep"
        ' With plot area 50 each condition fails in turn (50 > 1000, 50 > 100), so the
        ' unconditional last row decides.
        Assert.Equal(50, lobjCalc.getCalculateCharges(600, lsDesc, 1, mdPlotArea:=50))
        Assert.Contains("CONDITION : 50 > 100 = FALSE", lsDesc)
        ' Empty area and rate text leave Area and Rate at 0.
        Assert.Equal({0.0, 0.0}, {lobjCalc.Area, lobjCalc.Rate})
    End Sub

    <Fact>
    Public Sub AmountIsAreaTimesRatePlusDefaultClampedToMinAndMax()
        ' The minimum and maximum columns hold tokens too, filled from the name and value pairs
        ' passed to CalculateCharges.
        AddRule("BPTMC", 500, ":A: > 0", ":A:", "5", "100", ":MIN:", ":MAX:")
        Dim lobjCalc As New CALRERAChargesCalculation
        Dim lsDesc As String = ""

        ' The arguments after the description come as token name and value pairs: A = 200, MIN =
        ' 0, MAX = 0, so 200 × 5 + 100 = 1100.
        Assert.Equal(1100, lobjCalc.CalculateCharges(500, lsDesc, "A", 200, "MIN", 0, "MAX", 0))
        Assert.Contains("AMOUNT = (200*5) +100", lsDesc)
        Assert.Equal({200.0, 5.0}, {lobjCalc.Area, lobjCalc.Rate})
        ' A minimum of 1500 raises 1100 to 1500.
        Assert.Equal(1500, lobjCalc.CalculateCharges(500, lsDesc, "A", 200, "MIN", 1500, "MAX", 0))
        ' A maximum of 1000 lowers 1100 to 1000.
        Assert.Equal(1000, lobjCalc.CalculateCharges(500, lsDesc, "A", 200, "MIN", 0, "MAX", 1000))
        ' The maximum is applied after the minimum, so it wins.
        Assert.Equal(1200, lobjCalc.CalculateCharges(500, lsDesc, "A", 200, "MIN", 1500, "MAX", 1200))
    End Sub

    <Fact>
    Public Sub CalculateChargesGivesMinusOneOnErrors()
        ' The evaluator has no function named foo, so this condition cannot be evaluated.
        AddRule("BPTMC", 700, "foo(:A:) > 1", ":A:", "1", "0")
        Dim lobjCalc As New CALRERAChargesCalculation
        Dim lsDesc As String = ""

        ' Token A is named but given no value.
        Assert.Equal(-1, lobjCalc.CalculateCharges(700, lsDesc, "A"))
        ' No rule row exists for type 999.
        Assert.Equal(-1, lobjCalc.CalculateCharges(999, lsDesc, "A", 1))
        ' An evaluation error shows a message box. With no display (as on a server) MsgBox
        ' throws, and the calculation gives -1.
        Assert.Equal(-1, lobjCalc.CalculateCharges(700, lsDesc, "A", 1))
    End Sub

    <Fact>
    Public Sub VelletixRateDescriptionSavesUpdatesAndLoads()
        Dim lobjRate As New B_VELLETIXRateDescription With {.ProposalId = 77, .PersonId = 5, .Resi_Area = 120.5, .NonResi_Area = 30, _
            .ConstructionFloor = 3, .BettermentRate = 2.5, .Interest = 12.5, .IsOCPanelty = 1, .CreatedOn = #1/2/2024#, .ModifiedOn = #1/2/2024#}
        ' Save gives the object its new Id, which the later lookups are compared against.
        lobjRate.Save()
        Assert.True(lobjRate.Id > 0)

        Dim lobjLoaded As New B_VELLETIXRateDescription
        ' Loads the row for person 5 within proposal 77 into this object's properties.
        lobjLoaded.GetDetailByPersonId(5, 77)
        Assert.Equal({lobjRate.Id, 3, 1}, {lobjLoaded.Id, lobjLoaded.ConstructionFloor, CInt(lobjLoaded.IsOCPanelty)})
        Assert.Equal({120.5, 2.5, 12.5}, {lobjLoaded.Resi_Area, lobjLoaded.BettermentRate, lobjLoaded.Interest})
        lobjLoaded.Resi_Area = 200
        lobjLoaded.Interest = 9
        ' Update writes the changed properties back to this Id's row; the last assertion finds 200
        ' and 9 there while BettermentRate stays 2.5.
        lobjLoaded.Update()

        Dim lobjOther As New B_VELLETIXRateDescription With {.ProposalId = 77, .PersonId = 6, .Resi_Area = 1}
        lobjOther.Save()
        ' GetMaxDetails reloads lobjLoaded from the row saved last for proposal 77, here person
        ' 6's, so from now on it no longer stands for the first row.
        lobjLoaded.GetMaxDetails(77)
        Assert.Equal(lobjOther.Id, lobjLoaded.Id)

        Dim ldtRows As DataTable = lobjLoaded.GetDetailByProposalId(77).Tables(0)
        ' The row is picked by Id so the test does not depend on the order of the returned rows.
        Dim lobjFirst As DataRow = ldtRows.Select("Id = " & lobjRate.Id)(0)
        Assert.Equal(2, ldtRows.Rows.Count)
        Assert.Equal({200D, 9D, 2.5D}, {lobjFirst("Resi_Area"), lobjFirst("Interest"), lobjFirst("BettermentRate")})
    End Sub

    <Fact>
    Public Sub ChallanAreaCalculationSavesAndListsByChallan()
        ' Save returns the new ID directly, so the object itself need not be kept.
        Dim liId As Integer = New B_ChallanAreaCalculation With {.ChallanId = 9, .PlotUse = 1, .Area = 150.5, _
            .Type = B_ChallanAreaCalculation.enHeadType.Residential_FSI}.Save()
        Assert.True(liId > 0)
        Call New B_ChallanAreaCalculation With {.ChallanId = 9, .PlotUse = 1, .Area = 40, .Type = B_ChallanAreaCalculation.enHeadType.SubStructure_Area}.Save()
        Call New B_ChallanAreaCalculation With {.ChallanId = 10, .PlotUse = 2, .Area = 99, .Type = B_ChallanAreaCalculation.enHeadType.Residential_FSI}.Save()

        Dim lobjArea As New B_ChallanAreaCalculation
        ' All ignores the head type, while the challan filter leaves out challan 10's row.
        Assert.Equal(2, lobjArea.GetAllAreaByClannaId(9, B_ChallanAreaCalculation.enHeadType.All).Rows.Count)
        Dim ldtRows As DataTable = lobjArea.GetAllAreaByClannaId(9, B_ChallanAreaCalculation.enHeadType.Residential_FSI)
        ' The area comes back as a decimal and keeps its fraction.
        Assert.Equal({CObj(liId), 150.5D}, {ldtRows.Rows(0)("ID"), ldtRows.Rows(0)("Area")})
        ' Challan 0 means any challan.
        Assert.Equal(10, lobjArea.GetAllAreaByClannaId(0, B_ChallanAreaCalculation.enHeadType.Residential_FSI, 2).Rows(0)("ChallanId"))
    End Sub

End Class
