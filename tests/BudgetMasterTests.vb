Imports Xunit

''' <summary>
''' The budget-head masters (B_MstBudgetHeads and the older BPTMC_BudgetMaster), the GL/fund codes of a head
''' per office (B_MstBudHeadOfficeCodes) and the bank master (BPMST_BankMaster).
''' </summary>
Public Class BudgetMasterTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so this runs before each one. The
    ''' row counts asserted below, such as zero rows after a delete, rely on these four tables
    ''' starting with no rows.
    ''' </summary>
    Public Sub New()
        Empty("B_MstBudgetHeads", "BPTMC_BudgetMaster", "B_MstBudHeadOfficeCodes", "BPMST_BankMaster")
    End Sub

    ''' <summary>
    ''' Every head made here gets Flag 0, DeptId 4 and ProcessId "2". The filters at 87 and 88
    ''' depend on these values. Returns the ID that AddBudgetMaster sets on the object.
    ''' </summary>
    Private Shared Function AddHead(ByVal psHead As String, ByVal psType As String, Optional ByVal plParentID As Integer = 0,
                                    Optional ByVal pbCalculated As Boolean = False) As Integer
        Dim lobjHead As New B_MstBudgetHeads With {.BudgetHead = psHead, .Description = psHead, .Type = psType, .ParentID = plParentID,
                                                   .Iscalculated = pbCalculated, .Flag = 0, .DeptId = 4, .ProcessId = "2", .OrgID = 1}
        lobjHead.AddBudgetMaster()
        Return lobjHead.ID
    End Function

    ''' <summary>
    ''' Joins the BudgetHead column of the first table with commas, so one string comparison checks
    ''' both which rows came back and their order.
    ''' </summary>
    Private Shared Function Heads(ByVal pobjData As DataSet) As String
        Return String.Join(",", pobjData.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("BudgetHead"))))
    End Function

    <Fact>
    Public Sub BudgetHeadAddLoadUpdateDelete()
        ' Nearly every field is set, so the round trip covers the whole insert. Only a sample of
        ' fields is read back below.
        Dim lobjHead As New B_MstBudgetHeads With {.BudgetHead = "Scrutiny Fee", .BudgetCode = 1101, .Type = "F", .Description = "Scrutiny",
            .SortID = 2, .Rate = 12.5, .Iscalculated = True, .BudgetHeadFormula = "[Area]*[Rate]", .AltText = "SF", .Flag = 1, .DeptId = 3,
            .ProcessId = "7", .IsDeposit = 1, .OrgID = 9, .AdjSeq = 4, .IsPartPayAllowed = 1, .InstPercentage = 25}
        lobjHead.AddBudgetMaster()
        Assert.True(lobjHead.ID > 0)

        Dim lobjLoaded As New B_MstBudgetHeads
        ' GetBudgetMasterByID both returns the row as a DataSet and fills the object's own
        ' properties. That is why the asserts after it read lobjLoaded directly.
        Assert.Equal(1, lobjLoaded.GetBudgetMasterByID(lobjHead.ID).Tables(0).Rows.Count)
        Assert.Equal("Scrutiny Fee", lobjLoaded.BudgetHead)
        Assert.Equal(1101, lobjLoaded.BudgetCode)
        Assert.Equal(12.5, lobjLoaded.Rate)
        Assert.True(lobjLoaded.Iscalculated)
        Assert.Equal("[Area]*[Rate]", lobjLoaded.BudgetHeadFormula)
        Assert.Equal("7", lobjLoaded.ProcessId)
        Assert.Equal(25.0, lobjLoaded.InstPercentage)

        ' Three assignments on one line, joined by colons. Iscalculated goes from True to False so
        ' the update is seen to write a boolean change too.
        lobjLoaded.Rate = 15 : lobjLoaded.Description = "Scrutiny charge" : lobjLoaded.Iscalculated = False
        lobjLoaded.UpdateBudgetMaster()
        ' GetBudgetMaster takes the ID as a string and adds a computed ChildCount column. This
        ' head has no children, so it reads 0.
        Dim lobjRow As DataRow = lobjLoaded.GetBudgetMaster(CStr(lobjHead.ID)).Tables(0).Rows(0)
        Assert.Equal(15.0, CDbl(lobjRow("Rate")))
        Assert.Equal("Scrutiny charge", lobjRow("Description"))
        Assert.Equal(0, CInt(lobjRow("ChildCount")))

        lobjLoaded.DeleteBudgetMaster()
        ' With no filter the list holds every head, and this was the only one, so deleting it
        ' leaves none.
        Assert.Equal(0, lobjLoaded.GetBudgetMaster().Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub BudgetHeadRateKeepsItsDecimalsUnderACommaCulture()
        ' The thread culture is saved first and put back in Finally, so later tests on the same
        ' thread are not left under de-DE.
        Dim lobjCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Under de-DE, 12.5 formats as "12,5". The round trip checks that Rate and InstPercentage
        ' come back unchanged whatever the current culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim lobjHead As New B_MstBudgetHeads With {.BudgetHead = "Scrutiny Fee", .Type = "F", .Description = "Scrutiny", .Rate = 12.5, .InstPercentage = 2.5}
            lobjHead.AddBudgetMaster()
            Dim lobjLoaded As New B_MstBudgetHeads
            lobjLoaded.GetBudgetMasterByID(lobjHead.ID)
            Assert.Equal(12.5, lobjLoaded.Rate)
            lobjLoaded.Rate = 15.75 : lobjLoaded.InstPercentage = 7.5
            lobjLoaded.UpdateBudgetMaster()
            lobjLoaded.GetBudgetMasterByID(lobjHead.ID)
            ' Comparing two arrays checks both values in one assert.
            Assert.Equal({15.75, 7.5}, {lobjLoaded.Rate, lobjLoaded.InstPercentage})
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = lobjCulture
        End Try
    End Sub

    <Fact>
    Public Sub BudgetHeadListFilters()
        ' Builds a two-level tree. "Fees" is the parent of two heads, and "Deposit" stands alone
        ' with ParentID 0.
        Dim liParent As Integer = AddHead("Fees", "G")
        AddHead("Scrutiny Fee", "F", liParent, True)
        AddHead("Labour Cess", "C", liParent)
        AddHead("Deposit", "D")
        Dim lobjHeads As New B_MstBudgetHeads

        ' Filtering by the parent's ID gives its own row, whose ChildCount of 2 counts Scrutiny
        ' Fee and Labour Cess.
        Assert.Equal(2, CInt(lobjHeads.GetBudgetMaster(CStr(liParent)).Tables(0).Rows(0)("ChildCount")))
        ' plParentID returns only the children, sorted ascending by name: "Labour Cess" before
        ' "Scrutiny Fee".
        Assert.Equal("Labour Cess,Scrutiny Fee", Heads(lobjHeads.GetBudgetMaster(plParentID:=liParent, SortOrder:="BudgetHead")))
        ' psType accepts a comma list of types. The direction comes from the Windows Forms
        ' SortOrder enum, so Descending puts "Scrutiny Fee" first.
        Assert.Equal("Scrutiny Fee,Labour Cess", Heads(lobjHeads.GetBudgetMaster(psType:="F,C", SortOrder:="BudgetHead",
                                                                              Orderby:=Windows.Forms.SortOrder.Descending)))
        ' Only Scrutiny Fee was added with pbCalculated True.
        Assert.Equal("Scrutiny Fee", Heads(lobjHeads.GetBudgetMaster(bIsCalculated:=True)))
        Assert.Equal("Deposit", Heads(lobjHeads.GetBudgetMaster(psBudgetHead:="Deposit", psDeptId:="4", psProcessId:="2")))
        ' Every head added through AddHead has Flag 0, so filtering on "1" matches nothing.
        Assert.Equal(0, lobjHeads.GetBudgetMaster(msFlag:="1").Tables(0).Rows.Count)
        ' A list the database can't read is logged and gives Nothing.
        Assert.Null(lobjHeads.GetBudgetMaster("x"))
    End Sub

    <Fact>
    Public Sub OlderBudgetMasterAddLoadUpdateListDelete()
        ' BudgetMaster is the older class over BPTMC_BudgetMaster. It uses the same
        ' Add/Get/Update/Delete pattern, but lists through GetAllBudgetMaster.
        Dim lobjHead As New BudgetMaster With {.BudgetHead = "Development Charge", .BudgetCode = 2201, .Type = "F", .Description = "Dev",
                                               .SortID = 1, .Rate = 40, .Iscalculated = True}
        lobjHead.AddBudgetMaster()
        Assert.True(lobjHead.ID > 0)
        ' The child points at the first head through ParentID, which gives the parent a ChildCount
        ' of 1 at 114.
        Dim lobjChild As New BudgetMaster With {.BudgetHead = "Cess", .Type = "C", .Description = "Cess", .ParentID = lobjHead.ID, .SortID = 2}
        lobjChild.AddBudgetMaster()

        Dim lobjLoaded As New BudgetMaster
        ' As with the newer class, loading by ID returns the row and also fills the object's
        ' properties.
        Assert.Equal(2201, CInt(lobjLoaded.GetBudgetMasterByID(lobjHead.ID).Tables(0).Rows(0)("BudgetCode")))
        Assert.Equal("Development Charge", lobjLoaded.BudgetHead)
        Assert.Equal(40.0, lobjLoaded.Rate)
        Assert.True(lobjLoaded.Iscalculated)

        lobjLoaded.Rate = 45 : lobjLoaded.Iscalculated = False
        lobjLoaded.UpdateBudgetMaster()
        Dim lobjList As DataTable = lobjLoaded.GetAllBudgetMaster().Tables(0)
        Assert.Equal("Development Charge,Cess", String.Join(",", lobjList.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("BudgetHead")))))
        Assert.Equal(45.0, CDbl(lobjList.Rows(0)("Rate")))
        ' The flag is read back as an integer column, so False arrives as 0.
        Assert.Equal(0, CInt(lobjList.Rows(0)("IsCalculated")))
        Assert.Equal(1, CInt(lobjList.Rows(0)("ChildCount")))
        ' plParentID narrows the list to the single child.
        Assert.Equal(1, lobjLoaded.GetAllBudgetMaster(plParentID:=lobjHead.ID).Tables(0).Rows.Count)

        ' Only the child is removed, and the parent stays listed.
        lobjChild.DeleteBudgetMaster()
        Assert.Equal(1, lobjLoaded.GetAllBudgetMaster().Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub OlderBudgetMasterKeepsAFractionalRateUnderACommaLocale()
        Dim lobjCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ' The same de-DE check as above, here for the older class. Rate is changed on the
            ' object that was added, then read back into a fresh object.
            Dim lobjHead As New BudgetMaster With {.BudgetHead = "Cess", .BudgetCode = 2202, .Type = "C", .Description = "Cess", .Rate = 12.5}
            lobjHead.AddBudgetMaster()
            lobjHead.Rate = 7.25
            lobjHead.UpdateBudgetMaster()
            Dim lobjLoaded As New BudgetMaster
            lobjLoaded.GetBudgetMasterByID(lobjHead.ID)
            Assert.Equal(7.25, lobjLoaded.Rate)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = lobjCulture
        End Try
    End Sub

    <Fact>
    Public Sub OfficeCodesSavedAndLoadedByHeadAndOffice()
        ' BudgetId and OfficeId together pick the row. The GL and fund codes are stored as
        ' strings.
        Dim lobjCodes As New B_MstBudHeadOfficeCodes With {.BudgetId = 5, .OfficeId = 8, .GLCode = "450210030", .FundCode = "1000130000", .IsActive = 1}
        lobjCodes.Save()
        Assert.True(lobjCodes.Id > 0)

        Dim lobjLoaded As New B_MstBudHeadOfficeCodes
        ' Looks up by head ID and office ID and fills the object's properties, including Id.
        lobjLoaded.getOfficeHeadsByOfficeID(5, 8)
        Assert.Equal(lobjCodes.Id, lobjLoaded.Id)
        Assert.Equal("450210030", lobjLoaded.GLCode)
        Assert.Equal("1000130000", lobjLoaded.FundCode)
        ' Another office of the same head has no codes.
        lobjLoaded.getOfficeHeadsByOfficeID(5, 9)
        ' With no matching row, Id is reset to 0, not left at the previous office's value. The 0L
        ' literal matches Id's Long type.
        Assert.Equal(0L, lobjLoaded.Id)
    End Sub

    <Fact>
    Public Sub BankCreateLoadListUpdateDelete()
        ' CreateBank's result is converted with CLng to get the new bank's ID.
        Dim lobjBank As New BPMST_BankMaster With {.BankName = "State Bank", .BankStatus = BPMST_BankMaster.enBankStatus.Used, .OrgId = 1,
                                                   .Code = "SBI", .BankAlias = "SB"}
        Dim llId As Long = CLng(lobjBank.CreateBank())
        Assert.True(llId > 0)
        ' The apostrophe in the name checks that a quote character is stored and listed intact.
        Dim lobjOther As New BPMST_BankMaster With {.BankName = "Bank of O'Hara", .OrgId = 1, .Code = "BOH", .BankAlias = "BO"}
        lobjOther.CreateBank()

        Dim lobjLoaded As New BPMST_BankMaster
        lobjLoaded.GetMyDetails(llId)
        Assert.Equal("State Bank", lobjLoaded.BankName)
        Assert.Equal(BPMST_BankMaster.enBankStatus.Used, lobjLoaded.BankStatus)
        Assert.Equal("SBI", lobjLoaded.Code)

        ' The full list is ordered by the Bank_Name column, so "Bank of O'Hara" comes before
        ' "State Bank".
        Assert.Equal("Bank of O'Hara,State Bank", String.Join(",", lobjLoaded.GetListOfBank().Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Bank_Name")))))
        ' The name filter matches "state bank" against "State Bank", ignoring case.
        Assert.Equal(1, lobjLoaded.GetListOfBank(psBankName:="state bank").Rows.Count)
        ' Passing a bank ID narrows the list to that one bank.
        Assert.Equal("BOH", lobjLoaded.GetListOfBank(lobjOther.BankId).Rows(0)("Code"))

        lobjLoaded.BankName = "State Bank of India" : lobjLoaded.BankStatus = BPMST_BankMaster.enBankStatus.UnUsed
        lobjLoaded.UpdateBank()
        ' A fresh object makes sure the asserts read stored values, not properties left over from
        ' before the update.
        lobjLoaded = New BPMST_BankMaster
        lobjLoaded.GetMyDetails(llId)
        Assert.Equal("State Bank of India", lobjLoaded.BankName)
        Assert.Equal(BPMST_BankMaster.enBankStatus.UnUsed, lobjLoaded.BankStatus)

        ' Delete answers 1 for the one bank removed, and the other bank is still listed.
        Assert.Equal(1, lobjLoaded.Delete())
        Assert.Equal(1, lobjLoaded.GetListOfBank().Rows.Count)
    End Sub

End Class
