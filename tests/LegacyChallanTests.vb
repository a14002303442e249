Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' Legacy challans, the CALRERA kind (BPTMC_* tables) and the LORRETOR kind (ELLANO_* tables), with their
''' budget-head amounts, run through the library's classes against the database stand-in. Every date is fixed,
''' so no test depends on the run date.
''' </summary>
Public Class LegacyChallanTests

    ''' <summary>
    ''' Short names for the two CALRERA statuses the tests use most. They go both into AddChallan
    ''' and into list filters such as miPaymentDue. Draft is spelled out in full where it is used.
    ''' </summary>
    Private Const UnPaid As CALRERAChallan.ChallanStatusEnum = CALRERAChallan.ChallanStatusEnum.UnPaid
    Private Const Paid As CALRERAChallan.ChallanStatusEnum = CALRERAChallan.ChallanStatusEnum.Paid

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test. Emptying every table these tests
    ''' write to, CALRERA and LORRETOR alike, gives each test a clean start, so counts such as "one
    ''' row" can be asserted exactly.
    ''' </summary>
    Public Sub New()
        Empty("BPTMC_TemplateChallan", "BPTMC_ChallanBudgetDetails", "BPTMC_ReconcilChallan", "BPTMC_ChallanHistory",
              "BPTMC_BudgetMaster", "TempChallan_Log", "BP_Proposal_Status", "ELLANO_TemplateChallan",
              "ELLANO_CHALLANBUDGETDETAIL", "ELLANO_BudgetMaster", "ELLANO_TemplateProposals")
    End Sub

    ''' <summary>A legacy proposal (made outside these classes).</summary>
    Private Shared Function AddProposal(ByVal psBCPNo As String) As Integer
        ' The number is passed once as @p0 and used for both BCPNO and TempNo. The RETURNING
        ' clause hands back the generated ProposalID, which becomes the key every challan of the
        ' test hangs on.
        Return CInt(Run("INSERT INTO ELLANO_TemplateProposals (BCPNO, TempNo, AreaCode) VALUES (@p0, @p0, '7') RETURNING ProposalID", psBCPNo))
    End Function

    Private Shared Function Head(ByVal plBudgetId As Long, ByVal pdAmount As Double) As CALRERABudgetChallanDetails
        ' Area, Remarks and HelpLogic are fixed, so only the budget id and amount vary between
        ' heads.
        Return New CALRERABudgetChallanDetails With {.BudgetID = plBudgetId, .Amount = pdAmount, .Area = 10, .Remarks = "r", .HelpLogic = "h"}
    End Function

    ''' <summary>Creates a CALRERA challan of the proposal with the given budget-head rows.</summary>
    Private Shared Function AddChallan(ByVal piProposal As Integer, ByVal psNo As String, ByVal pdtDate As Date, ByVal penStatus As CALRERAChallan.ChallanStatusEnum,
                                       ParamArray ByVal pobjHeads() As CALRERABudgetChallanDetails) As CALRERAChallan
        ' The header total starts at 0 and the loop below adds each head's Amount, so the total
        ' always equals the sum of the rows. For Head(101, 1000) and Head(102, 500) it becomes
        ' 1500, the value the first test reads back; with no heads the challan is created with a
        ' total of 0. The pay order number is "PO-" plus the challan number, which the pay-order
        ' test relies on.
        Dim lobjChallan As New CALRERAChallan With {.ProposalID = piProposal, .ChallanNo = psNo, .Challandate = pdtDate, .ChallanType = "S",
            .ChallanStatus = penStatus, .PaymentMode = "2", .PayOrderNo = "PO-" & psNo, .BankName = "State Bank", .BranchName = "Camp",
            .TotalChallanAmount = 0, .FileNo = "F/1", .ArchitectName = "A. Rao", .OwnerName = "K. Shah", .OwnerAddress = "Pune", .CreatedOn = pdtDate}
        For Each lobjHead As CALRERABudgetChallanDetails In pobjHeads
            lobjChallan.TotalChallanAmount += lobjHead.Amount
            lobjChallan.BUDGETDETAILS.Add(lobjHead)
        Next
        ' Create runs only after all heads are in BUDGETDETAILS, so the heads are written with the
        ' challan. The create sets ChallanId on the object, and the assert guards every later
        ' read, update and delete that uses it.
        lobjChallan.CreateCALRERAChallan()
        Assert.True(lobjChallan.ChallanId > 0)
        Return lobjChallan
    End Function

    <Fact>
    Public Sub CalreraChallanIsCreatedReadPaidReconciledAndItsUnpaidCopyDeleted()
        Dim liProposal As Integer = AddProposal("BCP/14")
        ' The status row starts at 3. The checks below show that creating an unpaid challan writes
        ' 0 to the proposal's PaymentSubStatus and that marking it paid writes 1.
        Run("INSERT INTO BP_Proposal_Status (ProposalID, PaymentSubStatus) VALUES (@p0, 3) RETURNING ID", liProposal)
        Dim lobjChallan As CALRERAChallan = AddChallan(liProposal, "CH-1", #3/10/2024#, UnPaid, Head(101, 1000), Head(102, 500))
        Assert.Equal(0, CInt(Run("SELECT PaymentSubStatus FROM BP_Proposal_Status WHERE ProposalID = @p0", liProposal)))

        ' A fresh object is loaded so the values compared come from the database and not from the
        ' object that created them.
        Dim lobjRead As New CALRERAChallan
        lobjRead.GetByChallanId(lobjChallan.ChallanId)
        Assert.Equal("CH-1", lobjRead.ChallanNo)
        Assert.Equal(1500.0, lobjRead.TotalChallanAmount)
        Assert.Equal(#3/10/2024#, lobjRead.Challandate)
        lobjRead.ChallanStatus = Paid
        lobjRead.VerificationDate = #3/12/2024#
        lobjRead.updateCALRERAChallan()
        Assert.Equal(1, CInt(Run("SELECT PaymentSubStatus FROM BP_Proposal_Status WHERE ProposalID = @p0", liProposal)))

        ' The list row carries BCPNO from the proposal table, and its ChallanStatus reads 1 after
        ' the change to Paid.
        Dim lobjList As DataTable = New CALRERAChallan().GetChallanRecord(liProposal).Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("BCP/14", lobjList.Rows(0)("BCPNO"))
        Assert.Equal(1, CInt(lobjList.Rows(0)("ChallanStatus")))

        ' The reconciliation row is written by hand; asking for psIsReconcil "1" returns it with
        ' the full 1500.
        Run("INSERT INTO BPTMC_ReconcilChallan (ChallanId, ProposalID, ReconcilAmmount, IsReconcil, ReconcileDate) VALUES (@p0, @p1, 1500, 1, @p2) RETURNING SrNo",
            CInt(lobjChallan.ChallanId), liProposal, #3/15/2024#)
        Dim lobjReconciled As DataTable = New CALRERAChallan().GetReconcileChallanRecord(liProposal, psIsReconcil:="1").Tables(0)
        Assert.Equal(1, lobjReconciled.Rows.Count)
        Assert.Equal(1500.0, CDbl(lobjReconciled.Rows(0)("ReconcilAmmount")))

        ' CH-1 is paid by now, so its delete is refused with False. The unpaid CH-2 is removed,
        ' the list drops back to one challan, and the removed number is logged in TempChallan_Log
        ' against the proposal.
        AddChallan(liProposal, "CH-2", #3/20/2024#, UnPaid, Head(101, 200))
        Assert.False(New CALRERAChallan().DeleteUnPaidChallan("CH-1"))
        Assert.True(New CALRERAChallan().DeleteUnPaidChallan("CH-2"))
        Assert.Equal(1, New CALRERAChallan().GetChallanRecord(liProposal).Tables(0).Rows.Count)
        Assert.Equal("CH-2", Run("SELECT ChallanNo FROM TempChallan_Log WHERE ProposalID = @p0", liProposal))
    End Sub

    <Fact>
    Public Sub CalreraBudgetHeadsAreReadUpdatedAndSummedAgainstTheMaster()
        ' AddBudgetMaster sets ID on each master, and those ids key the heads below. The masters
        ' list SCR before DEP, in line with SortID 1 and 2.
        Dim lobjFees As New BudgetMaster With {.BudgetHead = "SCR", .BudgetCode = 11, .Type = "R", .Description = "Scrutiny fee", .SortID = 1}
        lobjFees.AddBudgetMaster()
        Dim lobjDeposit As New BudgetMaster With {.BudgetHead = "DEP", .BudgetCode = 12, .Type = "R", .Description = "Deposit", .SortID = 2}
        lobjDeposit.AddBudgetMaster()
        Dim liProposal As Integer = AddProposal("BCP/15")
        Dim lobjFirst As CALRERAChallan = AddChallan(liProposal, "CH-3", #4/1/2024#, Paid, Head(lobjFees.ID, 700), Head(lobjDeposit.ID, 300))
        ' CH-4 is unpaid and books only the SCR head, 50, so it counts in the all-status sum but
        ' not in the paid one.
        Dim lobjSecond As CALRERAChallan = AddChallan(liProposal, "CH-4", #4/2/2024#, UnPaid, Head(lobjFees.ID, 50))

        Dim lobjHead As New CALRERABudgetChallanDetails
        ' Loads the single row for this challan and budget id, with the id narrowed to Short for
        ' this call. After the update the row holds 750 in place of 700.
        lobjHead.GetBudgetAmount(lobjFirst.ChallanId, CShort(lobjFees.ID))
        Assert.Equal(700.0, lobjHead.Amount)
        lobjHead.Amount = 750
        lobjHead.updateCALRERABudgetChallan()

        Dim lobjBudget As DataTable = lobjHead.GetChallanBudget(lobjFirst.ChallanId).Tables(0)
        Assert.Equal(2, lobjBudget.Rows.Count)
        Assert.Equal("SCR", lobjBudget.Rows(0)("BudgetHead"))
        Assert.Equal(750.0, CDbl(lobjBudget.Rows(0)("Amount")))
        ' All heads for CH-4, DEP too although only CH-3 books it.
        Assert.Equal(2, lobjHead.GetChallanBudget(lobjSecond.ChallanId, WithAllBudgetHead:=True).Tables(0).Rows.Count)

        ' With the flag set, the master heads come back for the challan in the order SCR, DEP.
        Dim lobjMaster As DataTable = lobjHead.GetBudgetMasterChallan(plChallanID:=lobjFirst.ChallanId, BlnAmtOrPrevAmtOrAmtBySys:=True).Tables(0)
        Assert.Equal({"SCR", "DEP"}, lobjMaster.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("BudgetHead"))).ToArray())

        ' Sums each head over every challan of the proposal. SCR is 750 on CH-3 plus 50 on CH-4,
        ' giving 800 in the first row; with the Paid filter only CH-3 counts, giving 750.
        Dim lobjSums As DataTable = lobjHead.GetBudgetAmountByProposalID(liProposal).Tables(0)
        Assert.Equal(800.0, CDbl(lobjSums.Rows(0)("Amount")))
        Assert.Equal(750.0, CDbl(lobjHead.GetBudgetAmountByProposalID(liProposal, Paid).Tables(0).Rows(0)("Amount")))
    End Sub

    <Fact>
    Public Sub LorretorChallanIsCreatedReadUpdatedAndDeletedWithItsHeads()
        Dim liProposal As Integer = AddProposal("BCP/16")
        Dim lobjChallan As New LORRETORChallan With {.ProposalID = liProposal, .ChallanNo = "LC-1", .ChallanDate = #5/2/2024#, .ChallanType = "S",
            .TotalChallanAmount = 900, .DepartmentType = "BP", .BPCNo = "BCP/16", .ChallanStatus = LORRETORChallan.ChallanStatusEnum.UnPaid}
        ' Unlike the CALRERA create, this returns the new id. The heads are written on their own
        ' through CreateBudgetDetails with that id.
        Dim llId As Long = lobjChallan.CreateLORRETORChallan()
        Assert.True(llId > 0)
        Dim lobjHead As New LORRETORBudgetChallanDetails With {.ChallanID = llId, .BudgetID = 5, .Amount = 900}
        lobjHead.CreateBudgetDetails()

        Dim lobjRead As New LORRETORChallan
        lobjRead.GetLORRETORChallanByID(llId)
        Assert.Equal("LC-1", lobjRead.ChallanNo)
        Assert.Equal(#5/2/2024#, lobjRead.ChallanDate)
        lobjRead.ChallanStatus = LORRETORChallan.ChallanStatusEnum.Paid
        lobjRead.PaymentDate = #5/3/2024#
        lobjRead.UpdateLORRETORChallan()
        ' Filtering the list on Paid finds the challan only after the update, and PaymentDate
        ' comes back as it was set.
        Dim lobjList As DataTable = New LORRETORChallan().GetLORRETORChallan(liProposal, miPaymentDue:=LORRETORChallan.ChallanStatusEnum.Paid).Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal(#5/3/2024#, lobjList.Rows(0)("PaymentDate"))

        ' DeleteChallan takes the id as text and returns the number of challans removed, 1 here.
        ' The empty reads after it show that the challan and its budget rows are both gone.
        Assert.Equal(1, lobjRead.DeleteChallan(CStr(llId)))
        Assert.Equal(0, lobjRead.GetLORRETORChallanByID(llId).Rows.Count)
        Assert.Equal(0, New LORRETORBudgetChallanDetails().GetBudgetDetailRecords(llId).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub LorretorBudgetHeadsAreReadUpdatedAndListedAgainstTheMaster()
        ' Master rows are written by hand here; RETURNING gives the ids the head rows point at.
        Dim liFee As Integer = CInt(Run("INSERT INTO ELLANO_BudgetMaster (BudgetHead, BudgetCode, Type, Description) VALUES ('SCR', 21, 'R', 'Scrutiny fee') RETURNING ID"))
        Dim liOther As Integer = CInt(Run("INSERT INTO ELLANO_BudgetMaster (BudgetHead, BudgetCode, Type, Description) VALUES ('DEV', 22, 'R', 'Development') RETURNING ID"))
        Dim lobjChallan As New LORRETORChallan With {.ProposalID = AddProposal("BCP/17"), .ChallanNo = "LC-2", .ChallanDate = #5/6/2024#, .DepartmentType = "BP"}
        ' CreateLORRETORChallan is called twice on the same object, here and below. The second
        ' call makes a separate challan, whose id goes to the other head.
        Dim llChallan As Long = lobjChallan.CreateLORRETORChallan()
        Dim lobjNew As New LORRETORBudgetChallanDetails With {.ChallanID = llChallan, .BudgetID = liFee, .Amount = 400}
        lobjNew.CreateBudgetDetails()
        ' Another challan books the other head; it still lists for this one, with no amount.
        Dim lobjOther As New LORRETORBudgetChallanDetails With {.ChallanID = lobjChallan.CreateLORRETORChallan(), .BudgetID = liOther, .Amount = 70}
        lobjOther.CreateBudgetDetails()

        Dim lobjHead As New LORRETORBudgetChallanDetails
        ' Flag 1 with the fee's budget id and this challan's id loads the SCR row of the first
        ' challan, 400.
        lobjHead.GetBudgetDetails(1, 0, liFee, llChallan)
        Assert.Equal(400.0, lobjHead.Amount)
        lobjHead.Amount = 450
        lobjHead.UpdateBudgetDetails()

        ' With all heads asked for, both type-R masters are listed. DEV, booked only on the other
        ' challan, has Amount 0 here rather than an empty value, so CDbl can read it.
        Dim lobjBudget As DataTable = lobjHead.GetChallanBudget("R", llChallan, WithAllBudgetHead:=True).Tables(0)
        Assert.Equal(2, lobjBudget.Rows.Count)
        Assert.Equal(450.0, CDbl(lobjBudget.Select("ID = " & liFee)(0)("Amount")))
        Assert.Equal(0.0, CDbl(lobjBudget.Select("ID = " & liOther)(0)("Amount")))
        Dim llCount As Long
        ' The total count comes back through llCount. Sorting on BudgetCode descending puts DEV
        ' (22) ahead of SCR (21).
        Assert.Equal("DEV", lobjHead.GetBudgetMaster(llCount, psType:="R", SortOrder:="BudgetCode", Orderby:=Windows.Forms.SortOrder.Descending).Rows(0)("BudgetHead"))
        Assert.Equal(2, llCount)
    End Sub

    <Fact>
    Public Sub ChallanListsFilterOnTheChallanDateOnlyWhenADateIsGivenAndKeepTheWholeLastDay()
        Dim liProposal As Integer = AddProposal("BCP/18")
        ' Edge dates: D-2 is at 11 PM on the last day of January and D-3 at midnight on the next
        ' day, while D-4 is a draft inside January.
        AddChallan(liProposal, "D-1", #1/5/2024#, UnPaid)
        AddChallan(liProposal, "D-2", #1/31/2024 11:00:00 PM#, UnPaid)
        AddChallan(liProposal, "D-3", #2/1/2024#, Paid)
        AddChallan(liProposal, "D-4", #1/10/2024#, CALRERAChallan.ChallanStatusEnum.Draft)

        Dim lobjChallans As New CALRERAChallan
        ' The draft is left out unless pbDraftChallan is True, giving 3 of the 4.
        Assert.Equal(3, lobjChallans.GetChallanRecord(liProposal).Tables(0).Rows.Count)
        Assert.Equal(4, lobjChallans.GetChallanRecord(liProposal, pbDraftChallan:=True).Tables(0).Rows.Count)
        ' January holds D-1 and D-2, with the 11 PM one included, so the to date covers its whole
        ' day; D-3 falls in February and D-4 is a draft. A from date alone, 1/10, gives D-2 and
        ' D-3.
        Assert.Equal(2, lobjChallans.GetChallanRecord(liProposal, pdtFromDate:=#1/1/2024#, pdtToDate:=#1/31/2024#).Tables(0).Rows.Count)
        Assert.Equal(2, lobjChallans.GetChallanRecord(liProposal, pdtFromDate:=#1/10/2024#).Tables(0).Rows.Count)
        Assert.Equal(1, lobjChallans.GetChallanRecord(liProposal, pdtFromDate:=#1/1/2024#, pdtToDate:=#1/31/2024#, miPaymentDue:=UnPaid, psChallanNo:="D-2").Tables(0).Rows.Count)
        ' With proposal 0 the architect alone selects. In January, D-1, D-2 and the draft D-4 give
        ' 3, so drafts count in this list; a proposal of its own, with no challans, gives 0.
        Run("UPDATE ELLANO_TemplateProposals SET ArchitectID = 44 WHERE ProposalID = @p0 RETURNING ArchitectID", liProposal)
        Assert.Equal(3, lobjChallans.GetArchitectWiseChallan(0, plArchitectID:=44, pdtFromDate:=#1/1/2024#, pdtToDate:=#1/31/2024#).Tables(0).Rows.Count)
        Assert.Equal(0, lobjChallans.GetArchitectWiseChallan(AddProposal("BCP/18A"), plArchitectID:=44, pdtFromDate:=#1/1/2024#, pdtToDate:=#1/31/2024#).Tables(0).Rows.Count)

        ' The same dates are used for LORRETOR challans. No dates gives all three, January gives
        ' two with the 11 PM one kept, and March gives none.
        For Each ldtDate As Date In {#1/5/2024#, #1/31/2024 11:00:00 PM#, #2/1/2024#}
            Dim lobjChallan As New LORRETORChallan With {.ProposalID = liProposal, .ChallanNo = "L", .ChallanDate = ldtDate, .DepartmentType = "BP"}
            lobjChallan.CreateLORRETORChallan()
        Next
        Dim lobjLorretor As New LORRETORChallan
        Assert.Equal(3, lobjLorretor.GetLORRETORChallan(liProposal).Tables(0).Rows.Count)
        Assert.Equal(2, lobjLorretor.GetLORRETORChallan(liProposal, pdtFromDate:=#1/1/2024#, pdtToDate:=#1/31/2024#).Tables(0).Rows.Count)
        Assert.Equal(0, lobjLorretor.GetLORRETORChallan(liProposal, pdtFromDate:=#3/1/2024#, pdtToDate:=#3/31/2024#).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub PayOrderIsRefusedWhenUsedAndMaxPaymentDateWaitsForAllChallansPaid()
        Dim liProposal As Integer = AddProposal("BCP/19")
        Dim lobjFirst As CALRERAChallan = AddChallan(liProposal, "P-1", #6/1/2024#, UnPaid)
        Dim lobjSecond As CALRERAChallan = AddChallan(liProposal, "P-2", #6/2/2024#, UnPaid)

        Dim lobjChallan As New CALRERAChallan
        ' P-1 used mode 2, "PO-P-1" and "State Bank", so the same order in other letter case is
        ' refused, because the match ignores case. A different mode or a different bank makes the
        ' order valid again.
        Assert.False(lobjChallan.IsPayOrderValid(2, "po-p-1", "STATE BANK"))
        Assert.True(lobjChallan.IsPayOrderValid(3, "PO-P-1", "State Bank"))
        Assert.True(lobjChallan.IsPayOrderValid(2, "PO-P-1", "City Bank"))

        ' With no paid challan the method returns this fixed noon date in 1900. After both are
        ' paid it returns the latest VerificationDate, 6/9 from P-1, even though P-2 was created
        ' later with 6/5.
        Assert.Equal(#1/1/1900 12:00:00 PM#, lobjChallan.GetMaxPaymentDate(liProposal))
        For Each lobjPaid As CALRERAChallan In {lobjFirst, lobjSecond}
            lobjPaid.ChallanStatus = Paid
            lobjPaid.VerificationDate = If(lobjPaid Is lobjFirst, #6/9/2024#, #6/5/2024#)
            lobjPaid.updateCALRERAChallan()
        Next
        Assert.Equal(#6/9/2024#, lobjChallan.GetMaxPaymentDate(liProposal))
    End Sub

    <Fact>
    Public Sub ChallanHistoryIsKeptByTheProceduresAndDeletingMakesHistoryFirst()
        Dim lobjChallan As CALRERAChallan = AddChallan(AddProposal("BCP/20"), "H-1", #7/1/2024#, UnPaid, Head(101, 100), Head(102, 60))
        Dim liId As Integer = CInt(lobjChallan.ChallanId)

        ' The first call records the given user, 7, the second records 0, and the delete records
        ' user 9. The expected rows read ActionType 2 for the two updates and 1 for the delete,
        ' and each holds the challan number and both heads.
        Assert.True(lobjChallan.MakeHistoryOfChallan(liId, 7, CALRERAChallan.enChallanHistoryType.Update))
        Assert.True(lobjChallan.MakeChallanHistory(liId, CALRERAChallan.enChallanHistoryType.Update))
        Assert.True(lobjChallan.DeleteChallanByMakingHistory(liId, 9))

        ' The challan is stored as JSON whose keys are lower case, and the heads as a JSON array,
        ' so jsonb_array_length counts them.
        Dim lobjHistory As DataTable = clsDataAccessFunctions.GetData("SELECT ActionType, ModifiedBy, Challan->>'challanno' AS ChallanNo, jsonb_array_length(BudgetDetails) AS Heads " &
                                                                      "FROM BPTMC_ChallanHistory ORDER BY HistoryID", "", Nothing, "TCDataSource").Tables(0)
        Assert.Equal({"2/7/H-1/2", "2/0/H-1/2", "1/9/H-1/2"},
                     lobjHistory.Rows.Cast(Of DataRow).Select(Function(r) r("ActionType") & "/" & r("ModifiedBy") & "/" & r("ChallanNo") & "/" & r("Heads")).ToArray())
        ' Loading a removed challan leaves ChallanId 0, and its budget rows are gone too.
        Dim lobjGone As New CALRERAChallan
        lobjGone.GetByChallanId(liId)
        Assert.Equal(0L, lobjGone.ChallanId)
        Assert.Equal(0, New CALRERABudgetChallanDetails().getBudgetDetails(liId).Count)
    End Sub

    <Fact>
    Public Sub BadSortColumnOrIdListIsRefusedAndNothingIsTouched()
        Dim liProposal As Integer = AddProposal("BCP/21")
        AddChallan(liProposal, "E-1", #8/1/2024#, UnPaid)
        ' A sort column that is not a plain column name makes GetChallanRecord return Nothing. The
        ' last assert shows the challan is still there.
        Assert.Null(New CALRERAChallan().GetChallanRecord(liProposal, psSortOnColumn:="ChallanId; DELETE FROM BPTMC_TemplateChallan"))

        Dim lobjChallan As New LORRETORChallan With {.ProposalID = liProposal, .ChallanNo = "E-2", .ChallanDate = #8/1/2024#, .DepartmentType = "BP"}
        Dim llId As Long = lobjChallan.CreateLORRETORChallan()
        ' An id list carrying extra SQL text is refused with -1, and the challan is still found
        ' afterwards.
        Assert.Equal(-1, lobjChallan.DeleteChallan(llId & " OR 1=1"))
        Assert.Equal(1, lobjChallan.GetLORRETORChallanByID(llId).Rows.Count)
        Assert.Equal(1, New CALRERAChallan().GetChallanRecord(liProposal).Tables(0).Rows.Count)
    End Sub

End Class
