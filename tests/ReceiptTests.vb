Imports Xunit

''' <summary>
''' Receipts against challans (B_ProposalChallanReceipt), how a receipt was paid (Receipts_PaySummary), online
''' payment attempts and their reports (B_OnlinePaymentDetails), and the bank reconciliation of the older CALRERA
''' (BPTMC_ReconcilChallan) and LORRETOR (ELLANO_RECONCILCHALLAN) challans.
''' </summary>
Public Class ReceiptTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each Fact, so this constructor runs before
    ''' every test and each one starts from empty tables.
    ''' </summary>
    Public Sub New()
        Empty("B_ProposalChallans", "B_ProposalChallanReceipt", "B_ProposalChallanHeads", "B_MstBudgetHeads",
              "Receipts_PaySummary", "B_OnlinePaymentDetails", "BPTMC_ReconcilChallan", "ELLANO_RECONCILCHALLAN",
              "ELLANO_TemplateProposals", "Record$Location", "Department", "B_ChallanReceiptHeads")
    End Sub

    ''' <summary>A proposal (made outside this library) in a location of its own.</summary>
    Private Shared Function AddProposal(ByVal psFileNo As String) As Integer
        ' Each call adds a new location with LocNumber '12' and stores its id as text in the
        ' proposal's AreaCode. The reports later filter on that id, and the income report builds
        ' its fund centre from the '12'.
        Dim liLocation As Integer = CInt(Run("INSERT INTO Record$Location (LocationName, LocNumber) VALUES ('East Ward', '12') RETURNING LocationID"))
        Return CInt(Run("INSERT INTO ELLANO_TemplateProposals (BCPNO, TempNo, ApplicantName, ArchitectTypeName, AreaCode) " &
                        "VALUES (@p0, 'T-1', 'A. Kumar', 'Architect', @p1) RETURNING ProposalID", psFileNo, CStr(liLocation)))
    End Function

    ''' <summary>
    ''' Every challan is a Scrutiny challan for 1500 under ULB7, dated 1 March 2024. IsCustomLogic
    ''' defaults to 0, which is the flag the reconcile-status listings test against; passing 1 sets
    ''' a challan apart from them.
    ''' </summary>
    Private Shared Function NewChallan(ByVal piProposalId As Integer, ByVal psNo As String, Optional ByVal piIsCustomLogic As Integer = 0) As Long
        Dim lobjChallan As New B_ProposalChallans With {.ProposalID = piProposalId, .ChallanNo = psNo, .Challandate = #3/1/2024#,
            .ChallanType = clsEnums.enChallanType.Scrutiny, .TotalAmountByAuthority = 1500, .ULBCode = "ULB7", .IsCustomLogic = piIsCustomLogic}
        ' CreateChallan fills ChallanId on the object, and the helper returns that id.
        lobjChallan.CreateChallan()
        Return lobjChallan.ChallanId
    End Function

    ''' <summary>
    ''' Receipts default to a paid DD for 1500 on 15 March 2024 with instrument "DD-77", with
    ''' reconciliation marked as required. The uniqueness checks and the March date filters of the
    ''' ERP lists rely on these values.
    ''' </summary>
    Private Shared Function NewReceipt(ByVal plChallanId As Long, ByVal psNo As String, Optional ByVal pdAmount As Double = 1500) As B_ProposalChallanReceipt
        Dim lobjReceipt As New B_ProposalChallanReceipt With {.ChallanId = plChallanId, .ReceiptNo = psNo, .PaymentMode = clsEnums.enPaymentMode.DD,
            .PayOrderNo = "DD-77", .BankName = "State Bank", .BranchName = "Fort", .PaymentAmount = pdAmount, .PaymentDate = #3/15/2024#,
            .ReceiptStatus = clsEnums.enReceiptStatus.Paid, .IsReconcileReq = clsEnums.enReconcilationRequire.Required, .RecvByName = "Clerk"}
        ' Create writes the row and sets ID on the same object, so callers read .ID straight off
        ' the returned receipt.
        lobjReceipt.Create()
        Return lobjReceipt
    End Function

    ''' <summary>
    ''' Every attempt uses gateway "PGX" and token "tok", and starts in PaymentInitiate at 10:30 on
    ''' 15 March 2024. The pattern goes to Add, which uses it to build the attempt's RefID.
    ''' </summary>
    Private Shared Function NewAttempt(ByVal plChallanId As Long, Optional ByVal psPattern As String = "") As B_OnlinePaymentDetails
        Dim lobjAttempt As New B_OnlinePaymentDetails With {.ChallanId = CInt(plChallanId), .FirstName = "Asha", .LastName = "Kumar", .EmailId = "a@x.in",
            .mobileNo = "9800000000", .TxGateway = "PGX", .OriginalAmount = 1500, .TransactionDate = #3/15/2024 10:30:00 AM#,
            .Status = B_OnlinePaymentDetails.enOnlineTransactionStatus.PaymentInitiate, .PGIToken = "tok"}
        lobjAttempt.Add(psPattern)
        Return lobjAttempt
    End Function

    Private Shared Function Column(ByVal pobjTable As DataTable, ByVal psColumn As String) As String
        ' The values are joined in the table's row order, so comparing against a string such as
        ' "R/31,R/22,R/21" checks the order as well as the contents.
        Return String.Join(",", pobjTable.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(psColumn))))
    End Function

    <Fact>
    Public Sub ReceiptCreateLoadUpdateReconcileAndList()
        Dim liProposal As Integer = AddProposal("B/13")
        Dim llChallan As Long = NewChallan(liProposal, "CH/13")
        ' CheckUniqueReceiptNo returns True when the number is already taken. With no receipt
        ' saved yet, it returns False.
        Assert.False(New B_ProposalChallanReceipt().CheckUniqueReceiptNo("R/1"))
        Dim llId As Long = NewReceipt(llChallan, "R/1").ID
        Assert.True(llId > 0)

        Dim lobjReceipt As New B_ProposalChallanReceipt
        lobjReceipt.GetMyDetail(llId)
        Assert.Equal(llChallan, lobjReceipt.ChallanId)
        Assert.Equal(clsEnums.enPaymentMode.DD, lobjReceipt.PaymentMode)
        Assert.Equal("DD-77", lobjReceipt.PayOrderNo)
        Assert.Equal(1500.0, lobjReceipt.PaymentAmount)
        Assert.Equal(#3/15/2024#, lobjReceipt.PaymentDate)
        Assert.Equal(clsEnums.enReconcilationRequire.Required, lobjReceipt.IsReconcileReq)

        ' Two fields are changed here so the reload below can show that Update wrote them.
        lobjReceipt.CounterNo = "C-2" : lobjReceipt.BankName = "Union Bank"
        lobjReceipt.Update()
        ' The reconcile date and the ERP flag are set by their own calls, keyed by the receipt id,
        ' apart from Update.
        lobjReceipt.UpdateReconcileDate(CInt(llId), #3/20/2024#)
        lobjReceipt.UpdateIsPostedtoERP(CStr(llId), 1)
        ' A fresh object shows that getReconcilationChallanByID fills the object's properties from
        ' the row it finds, as well as returning the DataSet.
        lobjReceipt = New B_ProposalChallanReceipt
        Assert.Equal(1, lobjReceipt.getReconcilationChallanByID(llChallan).Tables(0).Rows.Count)
        Assert.Equal("C-2", lobjReceipt.CounterNo)
        Assert.Equal("Union Bank", lobjReceipt.BankName)
        Assert.Equal(#3/20/2024#, lobjReceipt.ReconcileDate)
        Assert.Equal(1S, lobjReceipt.IsPostedtoERP)

        ' The sort text may name a qualified column (BPCR.PaymentDate) and a plain one, separated
        ' by a comma.
        Assert.Equal("R/1", Column(lobjReceipt.GetReconciliationChallan(liProposal, "BPCR.PaymentDate, ReceiptNo").Tables(0), "ReceiptNo"))
        ' A sort text that is not a list of column names is refused before any SQL runs.
        Assert.Throws(Of ArgumentException)(Function() lobjReceipt.GetReconciliationChallan(liProposal, "ReceiptNo; DELETE FROM Person"))
        ' A receipt that cannot be written leaves no transaction open behind it.
        Assert.ThrowsAny(Of Exception)(Function() NewReceipt(llChallan, New String("R"c, 51)))
        ' RollBackTrans returning False is read as there being no transaction still open after the
        ' failed Create.
        Assert.False(RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(True, "DataSource"))
    End Sub

    <Fact>
    Public Sub DraftChequeAndReceiptNumbersAreUnique()
        ' The receipt number contains a single quote, so the lookups below must carry it through
        ' the query intact.
        Dim lobjReceipt As B_ProposalChallanReceipt = NewReceipt(NewChallan(AddProposal("B/1"), "CH/1"), "R/O'1")
        ' Bank and instrument number match without regard to case, but only under the same payment mode.
        Assert.True(lobjReceipt.CheckUniqueDraftChkNo("state bank", "dd-77", clsEnums.enPaymentMode.DD))
        Assert.False(lobjReceipt.CheckUniqueDraftChkNo("State Bank", "DD-77", clsEnums.enPaymentMode.Chq))
        Assert.False(lobjReceipt.CheckUniqueDraftChkNo("Union Bank", "DD-77", clsEnums.enPaymentMode.DD))
        ' The quoted receipt number is found in lower case; a different number with the same quote
        ' is not found.
        Assert.True(lobjReceipt.CheckUniqueReceiptNo("r/o'1"))
        Assert.False(lobjReceipt.CheckUniqueReceiptNo("R/O'2"))
    End Sub

    <Fact>
    Public Sub ReconcileStatusAndCustomLogicFlags()
        Dim liProposal As Integer = AddProposal("B/2")
        Dim llChallan As Long = NewChallan(liProposal, "CH/2")
        Dim llFirst As Long = NewReceipt(llChallan, "R/21", 1000).ID
        Dim llSecond As Long = NewReceipt(llChallan, "R/22", 500).ID
        ' A third receipt on a second challan of the same proposal, whose IsCustomLogic is 1. It
        ' is left out of the count below but still appears in the proposal-wide list.
        NewReceipt(NewChallan(liProposal, "CH/3", 1), "R/31")
        Dim lobjReceipt As New B_ProposalChallanReceipt
        ' The count is per challan and covers receipts whose own flag is still 0: R/21 and R/22
        ' give 2.
        Assert.Equal(2, lobjReceipt.GetUnCutomLogicAppliedCount(CInt(llChallan)))

        ' One call sets the date, the receipt status and the flag together. Flagging R/21 drops
        ' the count from 2 to 1.
        lobjReceipt.UpdateReconcileStatus(CInt(llFirst), #4/2/2024#, clsEnums.enReceiptStatus.Reconcilation, 1)
        Assert.Equal(1, lobjReceipt.GetUnCutomLogicAppliedCount(CInt(llChallan)))
        lobjReceipt.GetMyDetail(llFirst)
        Assert.Equal(clsEnums.enReceiptStatus.Reconcilation, lobjReceipt.ReceiptStatus)
        Assert.Equal(#4/2/2024#, lobjReceipt.ReconcileDate)

        ' Receipts are listed by their own flag, and only on challans whose flag is still 0.
        Dim lobjDone As DataTable = lobjReceipt.GetReceiptByReconcileStatus(1).Tables(0)
        ' Rows from this listing also carry the ProposalID of the receipt's challan.
        Assert.Equal(CStr(llFirst), Column(lobjDone, "ReceiptID"))
        Assert.Equal(liProposal, CInt(lobjDone.Rows(0)("ProposalID")))
        Assert.Equal(CStr(llSecond), Column(lobjReceipt.GetReceiptByReconcileStatus(0).Tables(0), "ReceiptID"))
        ' A sort column that carries its own direction keeps it.
        Assert.Equal("R/31,R/22,R/21", Column(lobjReceipt.GetReconciliationChallan(liProposal, "ReceiptNo DESC").Tables(0), "ReceiptNo"))

        ' One receipt of the challan by its id; none by an id it doesn't hold.
        Assert.Equal("R/22", Column(lobjReceipt.getReconcilationChallanByID(llChallan, llSecond).Tables(0), "ReceiptNo"))
        ' A receipt id the challan does not hold clears ID to 0, even though the object held R/22
        ' from the previous lookup.
        lobjReceipt.getReconcilationChallanByID(llChallan, 999999)
        Assert.Equal(0L, lobjReceipt.ID)
    End Sub

    <Fact>
    Public Sub PaySummarySaveLoadUpdateAndListByChallan()
        Dim llChallan As Long = NewChallan(AddProposal("B/4"), "CH/4")
        ' ReceiptID 31, 32 and 33 have no receipt row behind them. Pay-summary lines are saved and
        ' filtered on these numbers directly.
        Dim lobjLine As New Receipts_PaySummary With {.ReceiptID = 31, .ChallanID = CInt(llChallan), .PaymentMode = clsEnums.enPaymentMode.DD,
            .InstrumentNo = "DD-1", .BankName = "State Bank", .BranchName = "Fort", .Amount = 1000, .ReceiptDate = #3/15/2024#}
        ' Save fills ID on the object, and later GetDetailById and Update calls use it.
        lobjLine.Save()
        Assert.True(lobjLine.ID > 0)
        Dim lobjCash As New Receipts_PaySummary With {.ReceiptID = 32, .ChallanID = CInt(llChallan), .PaymentMode = clsEnums.enPaymentMode.Cash,
            .Amount = 500, .ReceiptDate = #3/16/2024#}
        lobjCash.Save()

        Dim lobjLoaded As New Receipts_PaySummary
        lobjLoaded.GetDetailById(lobjLine.ID)
        Assert.Equal("DD-1", lobjLoaded.InstrumentNo)
        Assert.Equal(clsEnums.enPaymentMode.DD, lobjLoaded.PaymentMode)
        lobjLoaded.Amount = 1100 : lobjLoaded.InstrumentNo = "DD-2"
        lobjLoaded.Update()

        ' With no filters, both lines saved on the challan come back.
        Assert.Equal(2, lobjLoaded.GetDetailByChallanId(llChallan).Rows.Count)
        ' The mode filter is a comma-separated text with spaces around its entries. It still
        ' selects only the DD line and leaves out the cash line.
        Dim lobjDD As DataTable = lobjLoaded.GetDetailByChallanId(llChallan, " 4 ,9")
        Assert.Equal("DD-2", Column(lobjDD, "InstrumentNo"))
        Assert.Equal(1100.0, CDbl(lobjDD.Rows(0)("Amount")))
        ' Filtering by receipt finds the cash line, whose PaymentMode comes back as "1".
        Assert.Equal("1", Column(lobjLoaded.GetDetailByChallanId(llChallan, piReceiptID:=32), "PaymentMode"))

        ' Fractional amounts saved and updated under a comma-decimal culture keep their values.
        Dim lobjCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Call New Receipts_PaySummary With {.ReceiptID = 33, .ChallanID = CInt(llChallan), .PaymentMode = clsEnums.enPaymentMode.Cash,
                .Amount = 250.75, .ReceiptDate = #3/17/2024#}.Save()
            ' The same loaded object is changed and updated under de-DE, so both the insert path
            ' and the update path are exercised with a comma-decimal culture.
            lobjLoaded.Amount = 1100.5
            lobjLoaded.Update()
        Finally
            ' Restoring in Finally keeps a failing save from leaving the thread's culture changed
            ' for the asserts and for later tests.
            Threading.Thread.CurrentThread.CurrentCulture = lobjCulture
        End Try
        ' Culture is back to the original before reading, so a decimal separator written wrongly
        ' would show up as a different amount.
        Assert.Equal(250.75, CDbl(lobjLoaded.GetDetailByChallanId(llChallan, piReceiptID:=33).Rows(0)("Amount")))
        lobjLoaded.GetDetailById(lobjLoaded.ID)
        Assert.Equal(1100.5, lobjLoaded.Amount)
    End Sub

    <Fact>
    Public Sub OnlineAttemptAddRespondLoadAndList()
        Dim llChallan As Long = NewChallan(AddProposal("B/5"), "CH/5")
        ' Add puts the new attempt's id into the "@ID" part of the pattern. For id 5, "BP@ID"
        ' becomes the RefID "BP5".
        Dim lobjAttempt As B_OnlinePaymentDetails = NewAttempt(llChallan, "BP@ID")
        Assert.True(lobjAttempt.ID > 0)
        Assert.Equal("BP" & lobjAttempt.ID, lobjAttempt.RefID)

        ' The gateway answers: the attempt is loaded by its reference and updated with the response.
        Dim lobjResponse As New B_OnlinePaymentDetails
        lobjResponse.GetPaymentDetailbyRefID("BP" & lobjAttempt.ID)
        Assert.Equal(lobjAttempt.ID, lobjResponse.ID)
        Assert.Equal("tok", lobjResponse.PGIToken)
        ' These are the fields a gateway response changes. Update writes them onto the row found
        ' by reference.
        lobjResponse.TransactionID = "TX-900" : lobjResponse.pgRespCode = "0" : lobjResponse.ReceiptId = 44
        lobjResponse.Status = B_OnlinePaymentDetails.enOnlineTransactionStatus.Successful
        lobjResponse.EmailId = "asha@x.in"
        ' ResetPGIToken clears the token, and after the Update below the reload shows an empty
        ' string.
        lobjResponse.ResetPGIToken()
        lobjResponse.Update()

        ' A second attempt, with no pattern, takes its own id as reference; it then fails.
        Dim lobjSecond As B_OnlinePaymentDetails = NewAttempt(llChallan)
        ' With an empty pattern, RefID is the id itself as text.
        Assert.Equal(CStr(lobjSecond.ID), lobjSecond.RefID)
        ' The reference is passed with a leading space and still finds the second attempt, whose
        ' status becomes Failed.
        lobjSecond.UpdateSttaus(" " & lobjSecond.ID, B_OnlinePaymentDetails.enOnlineTransactionStatus.Failed)

        Dim lobjLoaded As New B_OnlinePaymentDetails
        ' Looked up by challan id, the object is filled from the second of the challan's two
        ' attempts.
        lobjLoaded.GePaymentDetailbyID(CInt(llChallan))
        Assert.Equal(lobjSecond.ID, lobjLoaded.ID)
        Assert.Equal(B_OnlinePaymentDetails.enOnlineTransactionStatus.Failed, lobjLoaded.Status)
        ' Looking up by the receipt id set in the response reaches the first attempt and shows
        ' every field that Update wrote.
        lobjLoaded.GetPaymentDetailbyReceiptID(44)
        Assert.Equal(lobjAttempt.ID, lobjLoaded.ID)
        Assert.Equal("TX-900", lobjLoaded.TransactionID)
        Assert.Equal("asha@x.in", lobjLoaded.EmailId)
        Assert.Equal("", lobjLoaded.PGIToken)
        Assert.Equal(B_OnlinePaymentDetails.enOnlineTransactionStatus.Successful, lobjLoaded.Status)

        ' Both attempts are listed by challan, first attempt first.
        Assert.Equal(lobjAttempt.ID & "," & lobjSecond.ID, Column(lobjLoaded.GePaymentDetailByChallanId(CInt(llChallan)).Tables(0), "Id"))
        ' A transaction id matches only together with its gateway: "TX-900" is found under "PGX"
        ' and not under "PGY".
        Assert.Equal(1, lobjLoaded.GetDetailsByTxnID("TX-900", "PGX").Rows.Count)
        Assert.Equal(0, lobjLoaded.GetDetailsByTxnID("TX-900", "PGY").Rows.Count)
        ' The status and gateway filter returns only the successful attempt, with the challan's
        ' ULBCode joined onto each row.
        Dim lobjPaid As DataTable = lobjLoaded.GetOnlinePaymentDetails(B_OnlinePaymentDetails.enOnlineTransactionStatus.Successful, "PGX")
        Assert.Equal(CStr(lobjAttempt.ID), Column(lobjPaid, "Id"))
        Assert.Equal("ULB7", lobjPaid.Rows(0)("ULBCode"))
        ' Both attempts are timed 10:30 on 15 March and fall within a range that starts on that
        ' date.
        Assert.Equal(2, lobjLoaded.GetTxDetails(#3/15/2024#, #3/16/2024#).Rows.Count)
    End Sub

    <Fact>
    Public Sub PaidOnlineReceiptReports()
        Dim liProposal As Integer = AddProposal("B/6")
        ' AddProposal returns only the proposal id, so the location id is read back from AreaCode.
        Dim liLocation As Integer = CInt(Run("SELECT AreaCode::int FROM ELLANO_TemplateProposals WHERE ProposalID = @p0", liProposal))
        Dim llChallan As Long = NewChallan(liProposal, "CH/6")
        ' This budget head with code 345 is the one the challan line below points to. The income
        ' report's fund centre is expected as the location's '12' followed by 345, giving "12345".
        Dim lobjHead As New B_MstBudgetHeads With {.BudgetHead = "Scrutiny Fee", .BudgetCode = 345, .Description = "Scrutiny", .Type = "F", .DeptId = 0}
        lobjHead.AddBudgetMaster()
        Dim lobjLine As New B_ProposalChallanHeads With {.ChallanID = CInt(llChallan), .BudgetID = lobjHead.ID, .AmountByAuthority = 1500, .AmountBySystem = 1500}
        lobjLine.CreateChallanBudgetHeads()
        Dim llPaid As Long = NewReceipt(llChallan, "R/6").ID
        Dim lobjAttempt As B_OnlinePaymentDetails = NewAttempt(llChallan)
        ' The paid receipt gets an Approved attempt with a transaction id. This pairing is what
        ' the reports below pick up.
        lobjAttempt.ReceiptId = CInt(llPaid) : lobjAttempt.TransactionID = "TX-6" : lobjAttempt.Status = B_OnlinePaymentDetails.enOnlineTransactionStatus.Approved
        lobjAttempt.Update()
        ' A receipt whose online attempt failed is left out of the reports.
        Dim llFailed As Long = NewReceipt(NewChallan(liProposal, "CH/7"), "R/7").ID
        ' The failed attempt sits on CH/6 but points to R/7, a receipt of another challan. The
        ' Failed status is what keeps R/7 out.
        Dim lobjFailed As B_OnlinePaymentDetails = NewAttempt(llChallan)
        lobjFailed.ReceiptId = CInt(llFailed) : lobjFailed.Status = B_OnlinePaymentDetails.enOnlineTransactionStatus.Failed
        lobjFailed.Update()

        Dim lobjReports As New B_OnlinePaymentDetails
        ' Only R/6 is listed, and its row carries the proposal's file number as FileNO.
        Dim lobjList As DataTable = lobjReports.GePaidChallanList("1,2", clsEnums.enReceiptStatus.Paid)
        Assert.Equal("R/6", Column(lobjList, "ReceiptNo"))
        Assert.Equal("B/6", lobjList.Rows(0)("FileNO"))
        Assert.Equal("CH/6", Column(lobjReports.GeReceiptVew(CInt(llPaid)), "ChallanNo"))
        Assert.Equal(0, lobjReports.GeReceiptVew(CInt(llFailed)).Rows.Count)
        ' GetIds returns ids as comma-separated text. With the first argument 0, both receipts are
        ' included, failed attempt or not.
        Assert.Equal({llPaid, llFailed}, lobjReports.GetIds(0, clsEnums.enReceiptStatus.Paid).Split(","c).Select(Function(s) CLng(s)).OrderBy(Function(l) l))
        ' "-1" is returned when no receipt matches.
        Assert.Equal("-1", lobjReports.GetIds(1, clsEnums.enReceiptStatus.Paid))

        Assert.Equal("R/6", Column(lobjReports.PRIRIVIADailyReport(CStr(liLocation), #3/1/2024#, #3/31/2024#), "ReceiptNo"))
        ' The location argument may be left out. A range in April finds nothing, because the paid
        ' receipt is dated in March.
        Assert.Equal(0, lobjReports.PRIRIVIADailyReport(, #4/1/2024#, #4/30/2024#).Rows.Count)
        Dim lobjIncome As DataTable = lobjReports.PRIRIVIAIncomeWiseReport(CStr(liLocation))
        Assert.Equal("12345", Column(lobjIncome, "FundCenter"))
        Assert.Equal(1500.0, CDbl(lobjIncome.Rows(0)("Amount")))
        ' The head collection gives the budget head name and the challan-line amount for the
        ' location and date range.
        Dim lobjHeads As DataTable = lobjReports.GetHeadCollection(CStr(liLocation), #3/1/2024#, #3/31/2024#)
        Assert.Equal("Scrutiny Fee", Column(lobjHeads, "BudgetHead"))
        Assert.Equal(1500.0, CDbl(lobjHeads.Rows(0)("AmountByAuthority")))
    End Sub

    <Fact>
    Public Sub ErpPostingListsBalanceEachReceiptAgainstItsHeads()
        Dim llChallan As Long = NewChallan(AddProposal("B/8"), "CH/8")
        Dim llReceipt As Long = NewReceipt(llChallan, "R/8", 1000).ID
        ' The heads take 600, 300 and 0, or 900 in total, out of a 1000 receipt. The budget codes
        ' work out to 306, 303 and 300, so each head is distinct.
        For Each ldAmount As Double In {600, 300, 0}
            Dim lobjHead As New B_MstBudgetHeads With {.BudgetHead = "Fee " & ldAmount, .BudgetCode = 300 + CInt(ldAmount / 100), .Description = "Fee " & ldAmount, .Type = "F"}
            lobjHead.AddBudgetMaster()
            Call New B_ProposalChallanHeads With {.ChallanID = CInt(llChallan), .BudgetID = lobjHead.ID, .AmountByAuthority = ldAmount, .AmountBySystem = ldAmount}.CreateChallanBudgetHeads()
            Call New B_ChallanReceiptHeads With {.ReceiptId = llReceipt, .ChallanId = llChallan, .BdHeadId = lobjHead.ID, .PaidAmount = ldAmount}.Save()
        Next
        ' Every head is given posting key '50', so head lines and the receipt's own key-'40' line
        ' can be told apart.
        Run("UPDATE B_MstBudgetHeads SET PostingKey = '50'")
        Dim lobjReports As New B_OnlinePaymentDetails
        ' Lines are reduced to "key:amount" and sorted, so the comparison does not depend on row
        ' order.
        Dim lfnLines As Func(Of DataTable, String) = Function(t) String.Join(",", t.Rows.Cast(Of DataRow)().Select(Function(r) r("POSTING KEY") & ":" & CDbl(r("Amount"))).OrderBy(Function(l) l))
        ' Both lists are expected to produce the same lines for the same receipts.
        For Each lobjLines As DataTable In {lobjReports.GePaymentDetails(0, clsEnums.enReceiptStatus.Paid), lobjReports.GeGenerateCSVReport(0, clsEnums.enReceiptStatus.Paid)}
            ' The 0 head does not appear as a line. A 100 line does appear, which is the 1000
            ' receipt less its 900 of heads, and the key-40 line carries the full 1000.
            Assert.Equal("40:1000,50:100,50:300,50:600", lfnLines(lobjLines))
            Dim lobjReceiptLine As DataRow = lobjLines.Select("[POSTING KEY] = '40'")(0)
            ' The receipt line's Difference is that same 1000 − 900 = 100, and its serial number
            ' is 1.
            Assert.Equal({100.0, 1.0}, {CDbl(lobjReceiptLine("Difference")), CDbl(lobjReceiptLine("SERIAL N.O."))})
            ' The posting date is the receipt's PaymentDate of 15 March 2024, written day first
            ' with dots.
            Assert.Equal("15.03.2024", lobjReceiptLine("POSTING DATE"))
        Next
        ' A receipt paid in April is left out of March's report.
        NewReceipt(NewChallan(AddProposal("B/9"), "CH/9"), "R/9", 500)
        ' The date is moved by SQL because NewReceipt always dates receipts 15 March.
        Run("UPDATE B_ProposalChallanReceipt SET PaymentDate = '2024-04-02' WHERE ReceiptNo = 'R/9'")
        ' With a 1 to 31 March range, the April receipt adds no lines, and the March lines are
        ' unchanged.
        Assert.Equal("40:1000,50:100,50:300,50:600", lfnLines(lobjReports.GeGenerateCSVReport(0, clsEnums.enReceiptStatus.Paid, #3/1/2024#, #3/31/2024#)))
        ' A second receipt of the same challan pays 400, 300 of it to one head: its remainder is 100, reckoned on its own heads.
        Dim llSecond As Long = NewReceipt(llChallan, "R/8b", 400).ID
        Dim llHead As Long = CLng(Run("SELECT ID FROM B_MstBudgetHeads WHERE BudgetHead = 'Fee 300'"))
        Call New B_ChallanReceiptHeads With {.ReceiptId = llSecond, .ChallanId = llChallan, .BdHeadId = llHead, .PaidAmount = 300}.Save()
        Dim lobjSecond As DataTable = lobjReports.GePaymentDetails(0, clsEnums.enReceiptStatus.Paid)
        ' Only R/8b's lines are compared. The expected remainder is 400 − 300 = 100 and does not
        ' count R/8's 900.
        Assert.Equal("40:400,50:100,50:300", String.Join(",", lobjSecond.Select("Assignment = 'R/8b'").Select(Function(r) r("POSTING KEY") & ":" & CDbl(r("Amount"))).OrderBy(Function(l) l)))
    End Sub

    <Fact>
    Public Sub CalreraReconcileCreateLoadUpdateAndList()
        Dim lobjFirst As New CALRERAReconcilChallan With {.ChallanId = 71, .ProposalID = 7, .ChallanNo = "C/71", .ReceiptNo = "R/71", .PaymentMode = "DD",
            .BankName = "State Bank", .ChallanAmount = 900, .ChallanDate = #3/1/2024#, .ReconcileDate = #3/20/2024#, .ReconcilAmmount = 900, .IsReconcil = 1}
        ' Create returns the new SrNo, which the later lookups and the update key on.
        Dim llSrNo As Long = CLng(lobjFirst.Create())
        Assert.True(llSrNo > 0)
        ' The second challan is saved without IsReconcil, so it does not match the reconciled-only
        ' lookup below.
        Dim lobjSecond As New CALRERAReconcilChallan With {.ChallanId = 72, .ProposalID = 7, .ChallanNo = "C/72", .ChallanDate = #3/2/2024#}
        lobjSecond.Create()

        Dim lobjLoaded As New CALRERAReconcilChallan
        lobjLoaded.getReconcilationChallanByID(71, psIsReconcil:="1")
        Assert.Equal(llSrNo, lobjLoaded.SrNo)
        Assert.Equal("R/71", lobjLoaded.ReceiptNo)
        Assert.Equal(900.0, lobjLoaded.ReconcilAmmount)
        ' A lookup that finds nothing sets SrNo to 0 on the object. The values loaded for challan
        ' 71 do not remain.
        lobjLoaded.getReconcilationChallanByID(72, psIsReconcil:="1")
        Assert.Equal(0L, lobjLoaded.SrNo)

        ' Loading by challan id and SrNo sets up the object that Update writes back.
        lobjLoaded.getReconcilationChallanByID(71, llSrNo)
        lobjLoaded.BranchName = "Fort" : lobjLoaded.ReconcilAmmount = 850
        lobjLoaded.Update()
        ' With DESCENDING, C/72 comes before C/71. The updated branch and amount then show on the
        ' second row.
        Dim lobjList As DataTable = lobjLoaded.GetReconciliationChallan(7, "ChallanNo", SortOrderEnum.DESCENDING).Tables(0)
        Assert.Equal("C/72,C/71", Column(lobjList, "ChallanNo"))
        Assert.Equal("Fort", lobjList.Rows(1)("BranchName"))
        Assert.Equal(850.0, CDbl(lobjList.Rows(1)("ReconcilAmmount")))
        ' A sort text that is not a column name falls back to the challan order.
        Assert.Equal("C/71,C/72", Column(lobjLoaded.GetReconciliationChallan(7, "1;drop").Tables(0), "ChallanNo"))
        ' A failed insert leaves no transaction open behind it.
        Assert.ThrowsAny(Of Exception)(Function() New CALRERAReconcilChallan With {.ChallanId = 73, .ChallanNo = New String("7"c, 51)}.Create())
        ' As in the receipt test, RollBackTrans returning False means the failed Create did not
        ' leave a transaction open.
        Assert.False(RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(True, "DataSource"))
    End Sub

    <Fact>
    Public Sub LorretorReconcileCreateLoadUpdateAndRecords()
        Dim lobjRecon As New LORRETORReconChallan With {.ChallanId = 81, .ProposalID = 8, .ChallanNo = "L/81", .PaymentMode = "Chq", .DraftChqNo = "CQ-1",
            .BankName = "State Bank", .BranchName = "Fort", .ChallanAmount = 700, .PaymentDate = #3/5/2024#, .ReconcileDate = #3/9/2024#, .DeptType = "TP"}
        ' CreateReconciliationChallan returns the ChallanId that was written, here 81.
        Assert.Equal(81L, CLng(lobjRecon.CreateReconciliationChallan()))

        Dim lobjLoaded As New LORRETORReconChallan
        ' GetReconciliationChallan fills the object from the reconciled challan of proposal 8.
        lobjLoaded.GetReconciliationChallan(8)
        Assert.Equal("CQ-1", lobjLoaded.DraftChqNo)
        Assert.Equal(#3/9/2024#, lobjLoaded.ReconcileDate)
        ' A proposal with no reconciled challan is an error to the caller, not an object left as it was.
        Assert.ThrowsAny(Of Exception)(Function() New LORRETORReconChallan().GetReconciliationChallan(9))
        lobjLoaded.ChallanAmount = 750
        ' Update picks its row by the criteria value: here proposal 8 together with challan 81.
        lobjLoaded.UpdateReconciliationChallan(LORRETORReconChallan.FetchReconciliationChallanListbyCriteria.ProposalIDwithChallanID, 8, 81)

        ' One row gives one object, two rows an array of them.
        Dim lobjOne As LORRETORReconChallan = lobjLoaded.GetReconciliationChallanRecord(LORRETORReconChallan.FetchReconciliationChallanListbyCriteria.ProposalID, 8)
        Assert.Equal(750.0, lobjOne.ChallanAmount)
        ' Inside the caller's transaction the update leaves the commit to the caller, so the caller's rollback undoes it.
        Dim lbOuter As Boolean = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")
        lobjOne.ChallanAmount = 900
        lobjOne.UpdateReconciliationChallan(LORRETORReconChallan.FetchReconciliationChallanListbyCriteria.ProposalIDwithChallanID, 8, 81)
        RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbOuter, "DataSource")
        ' Reading the table directly shows 750, so the 900 written inside the rolled-back
        ' transaction was not kept.
        Assert.Equal(750.0, CDbl(Run("SELECT ChallanAmount FROM ELLANO_RECONCILCHALLAN WHERE ChallanId = 81")))
        Dim lobjSecond As New LORRETORReconChallan With {.ChallanId = 82, .ProposalID = 8, .ChallanNo = "L/82", .PaymentDate = #3/6/2024#}
        lobjSecond.CreateReconciliationChallan()
        Dim lobjMany As LORRETORReconChallan() = lobjLoaded.GetReconciliationChallanRecord(LORRETORReconChallan.FetchReconciliationChallanListbyCriteria.ProposalID, 8)
        Assert.Equal(2, lobjMany.Length)
        Assert.Equal("L/81,L/82", String.Join(",", lobjMany.Where(Function(o) o IsNot Nothing).OrderBy(Function(o) o.ChallanId).Select(Function(o) o.ChallanNo)))
        ' An update the database refuses is an error to the caller, after its rollback.
        lobjOne.ChallanNo = New String("L"c, 51)
        Assert.ThrowsAny(Of Exception)(Function() lobjOne.UpdateReconciliationChallan(LORRETORReconChallan.FetchReconciliationChallanListbyCriteria.ProposalIDwithChallanID, 8, 81))
    End Sub

End Class
