Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' Challans (B_ProposalChallans), their budget heads (B_ProposalChallanHeads) and the head-wise
''' split of a receipt (B_ChallanReceiptHeads); instalment schedules (B_ProposalChPaySch, B_ProposalChPaySchItems).
''' </summary>
Public Class ChallanTests

    Public Sub New()
        ' xUnit makes a fresh instance for each test, so each test starts with every table it
        ' writes to emptied, including Record$Location and Message.
        Empty("B_ProposalChallans", "B_ProposalChallansHistory", "B_ProposalChallanHeads", "B_ChallanReceiptHeads",
              "B_MstBudgetHeads", "B_ProposalChallanReceipt", "B_ProposalChPaySch", "B_ProposalChPaySchItems",
              "BP_Proposal_Status", "B_ProjectDetails", "ELLANO_TemplateProposals", "Message", "Record$Location")
    End Sub

    ''' <summary>The proposal row is made outside this library; a test makes it as that caller does.</summary>
    Private Shared Function AddProposal(ByVal psFileNo As String, Optional ByVal piApplicantId As Integer = 0) As Integer
        ' The SQL is built by concatenation, with GetQuote turning the file number into a quoted
        ' literal. DocId is always 0 and TempNo always "T-1". AddData answers the new
        ' B_ProjectDetails key.
        Return CInt(clsDataAccessFunctions.AddData("INSERT INTO B_ProjectDetails (DocId, FileNo, TempNo, ApplicantId) VALUES (0, " &
                                                   clsFunctions.GetQuote(psFileNo) & ", 'T-1', " & piApplicantId & ")", "B_ProjectDetails", "TCDataSource"))
    End Function

    Private Shared Function AddHead(ByVal psDescription As String) As Integer
        ' The description doubles as the budget head name. ID is filled in by AddBudgetMaster, and
        ' it is what the challan head lines refer to.
        Dim lobjHead As New B_MstBudgetHeads With {.Description = psDescription, .BudgetHead = psDescription, .Type = "F", .OrgID = 1}
        lobjHead.AddBudgetMaster()
        Return lobjHead.ID
    End Function

    Private Shared Function NewChallan(ByVal piProposalId As Integer, ByVal psNo As String, ByVal pdAmount As Double,
                                       Optional ByVal penStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.Draft) As B_ProposalChallans
        ' A challan dated today, of scrutiny type and department type "TP". It is a draft unless a
        ' status is given. Nothing is saved until CreateChallan.
        Return New B_ProposalChallans With {.ProposalID = piProposalId, .ChallanNo = psNo, .Challandate = Today, .ChallanStatus = penStatus,
                                            .ChallanType = clsEnums.enChallanType.Scrutiny, .TotalAmountByAuthority = pdAmount, .DeptType = "TP"}
    End Function

    Private Shared Sub AddChallanHead(ByVal plChallanId As Long, ByVal piBudgetId As Integer, ByVal pdAmount As Double)
        ' The authority and system amounts are given the same value. The challan id is narrowed to
        ' Integer for this class.
        Dim lobjLine As New B_ProposalChallanHeads With {.ChallanID = CInt(plChallanId), .BudgetID = piBudgetId, .AmountByAuthority = pdAmount, .AmountBySystem = pdAmount}
        lobjLine.CreateChallanBudgetHeads()
    End Sub

    Private Shared Function Pay(ByVal plChallanId As Long, ByVal pdAmount As Double) As Long
        ' The receipt number is built from the amount, so a payment of 500 gets "R-500".
        Dim lobjReceipt As New B_ProposalChallanReceipt With {.ChallanId = plChallanId, .ReceiptNo = "R-" & pdAmount, .PaymentAmount = pdAmount, .PaymentDate = Today}
        lobjReceipt.Create()
        Return lobjReceipt.ID
    End Function

    ''' <summary>One column of a list's rows, joined with commas.</summary>
    Private Shared Function Column(ByVal pobjData As DataSet, ByVal psColumn As String) As String
        Dim lobjValues As New List(Of String)
        ' Values keep the order the list returns, so asserts on the joined text also check row
        ' order. An empty list joins to an empty string.
        For Each lobjRow As DataRow In pobjData.Tables(0).Rows
            lobjValues.Add(CStr(lobjRow(psColumn)))
        Next
        Return String.Join(",", lobjValues)
    End Function

    <Fact>
    Public Sub ChallanCreateLoadListDelete()
        Dim liProposal As Integer = AddProposal("F-11")
        Dim lobjChallan As B_ProposalChallans = NewChallan(liProposal, "CH/1", 1500)
        lobjChallan.OwnerName = "O'Neil" : lobjChallan.DeptCode = "TP-1"
        ' CreateChallan answers a message rather than a key, and sets ChallanId on the object.
        Assert.Equal("Successfully Challan has been created.", lobjChallan.CreateChallan())
        Dim llId As Long = lobjChallan.ChallanId
        Assert.True(llId > 0)
        AddChallanHead(llId, AddHead("Scrutiny Fee"), 1000)
        AddChallanHead(llId, AddHead("Development Charge"), 500)
        Assert.True(lobjChallan.AddChallanHistory(llId))

        Dim lobjLoaded As New B_ProposalChallans
        lobjLoaded.GetChallanByChallanNo("CH/1")
        Assert.Equal(llId, lobjLoaded.ChallanId)
        ' The apostrophe in the owner's name is stored and read back unchanged.
        Assert.Equal("O'Neil", lobjLoaded.OwnerName)
        Assert.Equal(1500.0, lobjLoaded.TotalAmountByAuthority)
        Assert.Equal(clsEnums.enChallanStatus.Draft, lobjLoaded.ChallanStatus)
        Dim lobjByNo As New B_ProposalChallans
        lobjByNo.GetMyDetailByCHNo("CH/1")
        Assert.Equal("TP-1", lobjByNo.DeptCode)

        lobjLoaded.ChallanStatus = clsEnums.enChallanStatus.Publish
        lobjLoaded.Remarks = "published"
        lobjLoaded.updateChallan()
        lobjLoaded = New B_ProposalChallans
        lobjLoaded.GetMyDetail(CInt(llId))
        Assert.Equal(clsEnums.enChallanStatus.Publish, lobjLoaded.ChallanStatus)
        Assert.Equal("published", lobjLoaded.Remarks)

        Dim lobjList As DataTable = lobjLoaded.GetChallanRecordByProposalId(liProposal).Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        ' The list takes FileNo from the B_ProjectDetails row made by AddProposal.
        Assert.Equal("F-11", lobjList.Rows(0)("FileNo"))
        Assert.Equal(1, lobjLoaded.GetChallanCount(liProposal))

        ' A published challan is kept unless the status check is turned off; its heads go with it.
        Assert.False(lobjLoaded.DeleteChallan(liProposal, llId))
        Assert.True(lobjLoaded.DeleteChallan(liProposal, llId, False))
        ' GetMyDetail also answers the rows it found, which are none once the challan is deleted.
        Assert.Equal(0, lobjLoaded.GetMyDetail(CInt(llId)).Tables(0).Rows.Count)
        Assert.Equal(0, New B_ProposalChallanHeads().GetAllChallanBudgetHeads(llId).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub ChallanHeadsListUpdateRemoveAndTotals()
        ' No proposal row is made for proposal 12; the calls below work on the challan and its
        ' heads alone.
        Dim lobjChallan As B_ProposalChallans = NewChallan(12, "CH/2", 1500)
        lobjChallan.CreateChallan()
        Dim llId As Long = lobjChallan.ChallanId
        Dim liScrutiny As Integer = AddHead("Scrutiny Fee"), liDevelopment As Integer = AddHead("Development Charge"), liLabour As Integer = AddHead("Labour Cess")
        AddChallanHead(llId, liScrutiny, 1000)
        AddChallanHead(llId, liDevelopment, 500)
        AddChallanHead(llId, liLabour, 0)

        Dim lobjHeads As New B_ProposalChallanHeads
        ' Heads come back in alphabetical order of description, not in the order they were added.
        Assert.Equal("Development Charge,Labour Cess,Scrutiny Fee", Column(lobjHeads.GetAllChallanBudgetHeads(llId), "Description"))
        ' The flag drops heads whose authority amount is not above zero. Labour Cess, at 0, is
        ' left out.
        Assert.Equal(2, lobjHeads.GetAllChallanBudgetHeads(llId, bAmountByAuthority_Is_Greter_Zero:=True).Tables(0).Rows.Count)

        ' The head line is found by budget id and challan id together.
        lobjHeads.GetChallanBudgetHead(liDevelopment, llId)
        lobjHeads.AmountByAuthority = 700 : lobjHeads.PaidAmount = 700
        lobjHeads.updateChallanBudgetHeads()

        ' Removing the zero heads sets the challan's totals to the sum of the heads left.
        lobjHeads.RemoveBudgetHeadsFromChallan(llId)
        Assert.Equal(2, lobjHeads.GetAllChallanBudgetHeads(llId).Tables(0).Rows.Count)
        lobjChallan.GetMyDetail(CInt(llId))
        ' Labour Cess is gone, so the challan total is 1000 + 700 = 1700.
        Assert.Equal(1700.0, lobjChallan.TotalAmountByAuthority)

        ' Totals count only challans of the proposal in the given payment states.
        Assert.Equal(0.0, lobjHeads.GetTotalBudgetHeadAmt(12, liDevelopment, "1"))
        lobjChallan.UpdatePaymentStatus(CInt(llId), clsEnums.enPaymentStatus.Paid)
        ' Once the challan is marked Paid, the same call with state list "1" counts Development
        ' Charge's 700.
        Assert.Equal(700.0, lobjHeads.GetTotalBudgetHeadAmt(12, liDevelopment, "1"))
        Assert.Equal(700.0, lobjHeads.GetTotalBudgetHeadPaidAmt(12, liDevelopment, "1,2"))
        ' The budget ids go in as one comma-separated string, so both heads count: 1000 + 700 =
        ' 1700.
        Assert.Equal(1700.0, lobjChallan.GetTotalBudgetHeadAmtById(liScrutiny & "," & liDevelopment, 12))
        ' A total the database could not work out (here the heads are named, not numbered) is an error, not a zero total.
        Assert.ThrowsAny(Of Exception)(Function() lobjChallan.GetTotalBudgetHeadAmtById("Scrutiny Fee", 12))
        ' The expected 1500 differs from the 1700 authority total read above, so this total does
        ' not follow the authority amounts changed earlier.
        Assert.Equal(1500.0, lobjHeads.GetTotalPenalityAmt(12, clsEnums.enChallanType.Scrutiny))
    End Sub

    <Fact>
    Public Sub BudgetAmountWithParentKeepsItsRowsWhenAParentHeadComesLast()
        Dim lobjChallan As B_ProposalChallans = NewChallan(13, "CH/3P", 100)
        lobjChallan.CreateChallan()
        Dim lobjParent As New B_MstBudgetHeads With {.Description = "Fees", .BudgetHead = "Fees", .Type = "F", .OrgID = 1, .SortID = 2}
        lobjParent.AddBudgetMaster()
        ' The child sorts before its parent (SortID 1 against 2), and only the child is put on the
        ' challan.
        Dim lobjChild As New B_MstBudgetHeads With {.Description = "Scrutiny Fee", .BudgetHead = "Scrutiny Fee", .Type = "F", .OrgID = 1, .SortID = 1, .ParentID = lobjParent.ID}
        lobjChild.AddBudgetMaster()
        AddChallanHead(lobjChallan.ChallanId, lobjChild.ID, 100)
        Dim lobjRows As DataTable = New B_ProposalChallanHeads().GetBudgetAmountWithParent(lobjChallan.ChallanId)
        ' With the parent ordered last, the child's row is still the one and only row returned.
        Assert.Equal(1, lobjRows.Rows.Count)
        Assert.Equal("Scrutiny Fee", lobjRows.Rows(0)("Description"))
    End Sub

    <Fact>
    Public Sub ReceiptIsSplitOverHeadsInProportion()
        Dim lobjChallan As B_ProposalChallans = NewChallan(13, "CH/3", 1000)
        lobjChallan.CreateChallan()
        Dim liScrutiny As Integer = AddHead("Scrutiny Fee"), liDevelopment As Integer = AddHead("Development Charge")
        AddChallanHead(lobjChallan.ChallanId, liScrutiny, 600)
        AddChallanHead(lobjChallan.ChallanId, liDevelopment, 400)
        Dim llReceipt As Long = Pay(lobjChallan.ChallanId, 500)

        Dim lobjSplit As New B_ChallanReceiptHeads
        ' A receipt of 500 against heads of 600 and 400 (total 1000) is split in the same
        ' proportion: 300 and 200.
        lobjSplit.SaveAllHeads(lobjChallan.ChallanId, llReceipt)
        Dim lobjRows As DataTable = lobjSplit.GetReceiptHeads(CInt(llReceipt)).Tables(0)
        Assert.Equal(2, lobjRows.Rows.Count)
        Assert.Equal(300.0, lobjSplit.GetBudgetWisePaidAmt(CInt(lobjChallan.ChallanId), liScrutiny))
        Assert.Equal(200.0, lobjSplit.GetBudgetWisePaidAmt(CInt(lobjChallan.ChallanId), liDevelopment))

        Dim lobjOne As New B_ChallanReceiptHeads With {.ReceiptId = llReceipt, .ChallanId = lobjChallan.ChallanId, .BdHeadId = liDevelopment, .PaidAmount = 50, .GLCode = "GL-7"}
        lobjOne.Save()
        ' Save fills in the new Id of the head line.
        Assert.True(lobjOne.Id > 0)
        ' The extra line adds to the head's earlier share: 200 + 50 = 250.
        Assert.Equal(250.0, lobjSplit.GetBudgetWisePaidAmt(CInt(lobjChallan.ChallanId), liDevelopment))
        ' The proposal id and challan type are passed as strings, and the row for the scrutiny
        ' head still holds 300.
        Assert.Equal(300.0, CDbl(lobjChallan.GetHeadWisePaidAmount("13", CStr(CInt(clsEnums.enChallanType.Scrutiny))).Tables(0).Select("BdHeadId=" & liScrutiny)(0)("PaidAmount")))
        ' A paid amount with paise is kept as it is.
        Call New B_ChallanReceiptHeads With {.ReceiptId = llReceipt, .ChallanId = lobjChallan.ChallanId, .BdHeadId = liDevelopment, .PaidAmount = 12.75}.Save()
        ' 250 + 12.75 = 262.75.
        Assert.Equal(262.75, lobjSplit.GetBudgetWisePaidAmt(CInt(lobjChallan.ChallanId), liDevelopment))
    End Sub

    <Fact>
    Public Sub InstalmentScheduleSavePayAndDelete()
        Dim lobjChallan As B_ProposalChallans = NewChallan(19, "CH/10", 1000)
        lobjChallan.InstallmentStatus = 1
        lobjChallan.CreateChallan()
        Dim liChallan As Integer = CInt(lobjChallan.ChallanId), liHead As Integer = AddHead("Development Charge")
        AddChallanHead(liChallan, liHead, 1000)
        Dim lobjSchedules As New List(Of B_ProposalChPaySch), lobjItem As B_ProposalChPaySchItems = Nothing
        For Each liNo As Integer In {1, 2}
            ' Two instalments of 500, due one and two months from today, each with one item for
            ' the same head. After the loop, lobjItem is the second instalment's item.
            Dim lobjSchedule As New B_ProposalChPaySch With {.ProposalID = 19, .ChallanId = liChallan, .InstallmentNo = liNo, .Amount = 500, .Principle = 500, .DueDate = Today.AddMonths(liNo)}
            lobjSchedule.Save()
            lobjItem = New B_ProposalChPaySchItems With {.SchID = lobjSchedule.ID, .BudgetID = liHead, .Description = "Development Charge", .InstallmentNo = liNo, .Principal = 500, .TotalAmount = 500}
            lobjItem.Save()
            lobjSchedules.Add(lobjSchedule)
        Next
        Dim lobjItems As New B_ProposalChPaySchItems
        Assert.Equal(1, lobjItems.GetPaySchBySchID(lobjSchedules(0).ID).Tables(0).Rows.Count)
        ' Summed over both instalments, the head's principal is 500 + 500 = 1000.
        Assert.Equal(1000.0, CDbl(lobjItems.GetTotalPricipalByBudgetId(liChallan, liHead, 2).Tables(0).Rows(0)("Principal")))
        lobjItem.Penalty = 25
        lobjItem.Update()
        lobjItems.GetMyDetail(lobjItem.ItemID)
        Assert.Equal(25.0, lobjItems.Penalty)

        Dim lobjSchedule2 As New B_ProposalChPaySch
        Assert.Equal(2, lobjSchedule2.GetInstallmentList(liChallan).Tables(0).Rows.Count)
        ' A sort column that carries its own direction keeps it.
        Assert.Equal("2,1", Column(New B_ProposalChPaySch().GetInstallmentList(liChallan, SortOrder:="InstallmentNo DESC"), "InstallmentNo"))
        ' With nothing paid yet, the current unpaid instalment is the first one.
        lobjSchedule2.GetCurrentUnpaidInstallment(liChallan)
        Assert.Equal(lobjSchedules(0).ID, lobjSchedule2.ID)

        ' Paying the first instalment moves the current one on; its receipt is split by the instalment's items.
        Dim llReceipt As Long = Pay(liChallan, 500)
        ' Recording the receipt with status Paid moves the current instalment on to number 2, and
        ' only number 2 is then listed.
        lobjSchedule2.UpdateReceiptId(lobjSchedules(0).ID, CInt(llReceipt), clsEnums.enPayStatus.Paid)
        lobjSchedule2.GetCurrentUnpaidInstallment(liChallan)
        Assert.Equal(lobjSchedules(1).ID, lobjSchedule2.ID)
        Assert.Equal("2", Column(lobjSchedule2.GetNoOfInstallment(liChallan), "InstallmentNo"))
        Dim lobjSplit As New B_ChallanReceiptHeads
        lobjSplit.SaveAllHeads(liChallan, llReceipt, True)
        Assert.Equal(500.0, lobjSplit.GetBudgetWisePaidAmt(liChallan, liHead))

        ' lobjSchedule2 now holds the second instalment, loaded by GetCurrentUnpaidInstallment, so
        ' Update changes that row.
        lobjSchedule2.Amount = 450 : lobjSchedule2.PenaltyAmt = 15
        lobjSchedule2.Update()
        Dim lobjLoaded As New B_ProposalChPaySch
        lobjLoaded.GetDetailsById(lobjSchedules(1).ID)
        Assert.Equal(450.0, lobjLoaded.Amount)
        Assert.Equal(15.0, lobjLoaded.PenaltyAmt)
        ' The total reflects the updated 450, not the original 500.
        Assert.Equal(450.0, CDbl(lobjLoaded.GetTotalInstallmentAmount(liChallan, 2).Tables(0).Rows(0)("Amount")))

        ' Deleting by challan removes the schedules. Items are deleted on their own, by item id.
        lobjLoaded.DeleteByChallanID(liChallan)
        Assert.Equal(0, lobjLoaded.GetInstallmentList(liChallan).Tables(0).Rows.Count)
        lobjItems.Delete(lobjItem.ItemID)
        ' The deleted item belonged to the second schedule, which now lists none.
        Assert.Equal(0, lobjItems.GetPaySchBySchID(lobjSchedules(1).ID).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub InstalmentListGivesEachHeadItsInstalmentsSideBySide()
        Dim lobjChallan As B_ProposalChallans = NewChallan(21, "CH/12", 1500)
        lobjChallan.InstallmentStatus = 1
        lobjChallan.CreateChallan()
        Dim liChallan As Integer = CInt(lobjChallan.ChallanId)
        Dim liDevelopment As Integer = AddHead("Development Charge"), liScrutiny As Integer = AddHead("Scrutiny Fee")
        AddChallanHead(liChallan, liDevelopment, 1000)
        AddChallanHead(liChallan, liScrutiny, 500)
        For Each liNo As Integer In {1, 2}
            ' Only the first instalment is marked Paid. Due dates are 1 May and 1 June, and
            ' Development Charge has interest rates of 2 and 4.
            Dim lobjSchedule As New B_ProposalChPaySch With {.ProposalID = 21, .ChallanId = liChallan, .InstallmentNo = liNo, .Amount = 500,
                .DueDate = #4/1/2024#.AddMonths(liNo), .PayStatus = If(liNo = 1, clsEnums.enPayStatus.Paid, clsEnums.enPayStatus.Not_Paid)}
            lobjSchedule.Save()
            Call New B_ProposalChPaySchItems With {.SchID = lobjSchedule.ID, .BudgetID = liDevelopment, .Description = "Development Charge",
                .InstallmentNo = liNo, .Principal = 500, .InterestRate = 2 * liNo}.Save()
            ' Scrutiny Fee has an item only in the first instalment.
            If liNo = 1 Then Call New B_ProposalChPaySchItems With {.SchID = lobjSchedule.ID, .BudgetID = liScrutiny, .Description = "Scrutiny Fee",
                .InstallmentNo = 1, .Principal = 500}.Save()
        Next

        ' The list has one row per head, with each instalment's figures in columns numbered by
        ' instalment.
        Dim lobjList As DataSet = New B_ProposalChPaySch().GetAllInstallmentList(liChallan)
        Assert.Equal("Development Charge,Scrutiny Fee", Column(lobjList, "Description"))
        Dim lobjDevelopment As DataRow = lobjList.Tables(0).Rows(0)
        Assert.Equal(500.0, CDbl(lobjDevelopment("PrincipleAmt2")))
        ' The second instalment's rate is 2 × 2 = 4, and its due date is 1 April plus two months,
        ' which is 1 June.
        Assert.Equal(4.0, CDbl(lobjDevelopment("InsRate2")))
        Assert.Equal(#6/1/2024#, CDate(lobjDevelopment("DUEDATE2")))
        ' The pay status is 1 for the paid first instalment and 0 for the unpaid second.
        Assert.Equal({1, 0}, {CInt(lobjDevelopment("PAYSTATUS1")), CInt(lobjDevelopment("PAYSTATUS2"))})
        ' There is no third instalment, so its column is null. Scrutiny Fee's row has no second
        ' due date either.
        Assert.True(IsDBNull(lobjDevelopment("PrincipleAmt3")))
        Assert.True(IsDBNull(lobjList.Tables(0).Rows(1)("DUEDATE2")))
    End Sub

    <Fact>
    Public Sub PublishedChallanWithNoAmountNeedsAmountCanbe()
        Dim lobjChallan As B_ProposalChallans = NewChallan(14, "CH/4", 0, clsEnums.enChallanStatus.Publish)
        ' A published challan with a zero total is refused, and ChallanId stays 0.
        Assert.Equal("Challan Total Amount Should Be Greater Then Zero.", lobjChallan.CreateChallan())
        Assert.Equal(0L, lobjChallan.ChallanId)
        ' A draft of no amount is saved as it is.
        Assert.Equal("Successfully Challan has been created.", NewChallan(14, "CH/5", 0).CreateChallan())

        lobjChallan.AmountCanbe = B_ProposalChallans.enAmountCanbe.ZeroOrLessThen
        ' Setting AmountCanbe lets the same zero-amount object be saved.
        Assert.Equal("Successfully Challan has been created.", lobjChallan.CreateChallan())
        Dim lobjLoaded As New B_ProposalChallans
        lobjLoaded.GetChallanByChallanNo("CH/4")
        Assert.Equal(lobjChallan.ChallanId, lobjLoaded.ChallanId)
        ' A newly loaded challan has no payment response recorded.
        Assert.Equal(B_ProposalChallans.enPaymentResponse.None, lobjLoaded.IsPaymentResponseStatus)
        ' Loaded again, the challan has lost AmountCanbe, so a zero update is refused.
        Assert.Equal("Challan Total Amount Should Be Greater Then Zero.", lobjLoaded.updateChallan())
    End Sub

    <Fact>
    Public Sub PaidChallanMarksProposalPaymentStatus()
        Dim lobjStatus As New BP_Proposal_Status With {.ProposalID = 15, .PaymentSubStatus = 0}
        ' Proposal 15 starts with a payment sub-status of 0.
        lobjStatus.Add()
        Dim lobjChallan As B_ProposalChallans = NewChallan(15, "CH/6", 100)
        lobjChallan.CreateChallan()
        ' The one challan is not paid yet, so not all of the proposal's challans are paid.
        Assert.False(lobjChallan.CheckAllPaidChallan(15))

        lobjChallan.updateChallan()
        lobjStatus.GetByProcessID(15)
        ' An update while the challan is unpaid leaves the sub-status at 0.
        Assert.Equal(0, lobjStatus.PaymentSubStatus)

        lobjChallan.PaymentStatus = clsEnums.enPaymentStatus.Paid
        lobjChallan.updateChallan()
        Assert.True(lobjChallan.CheckAllPaidChallan(15))
        lobjStatus.GetByProcessID(15)
        ' Once the challan is saved as Paid, the proposal's sub-status becomes 1.
        Assert.Equal(1, lobjStatus.PaymentSubStatus)

        ' Status 4 is left as it is.
        lobjStatus.PaymentSubStatus = 4
        lobjStatus.Add()
        lobjChallan.updateChallan()
        lobjStatus.GetByProcessID(15)
        Assert.Equal(4, lobjStatus.PaymentSubStatus)

        ' Publishing a new challan resets the payment sub-status.
        NewChallan(15, "CH/6P", 100, clsEnums.enChallanStatus.Publish).CreateChallan()
        lobjStatus.GetByProcessID(15)
        Assert.Equal(0, lobjStatus.PaymentSubStatus)
    End Sub

    <Fact>
    Public Sub UpdateOfPublishedChallanAnswersSuccess()
        Dim lobjChallan As B_ProposalChallans = NewChallan(20, "CH/11", 2500, clsEnums.enChallanStatus.Publish)
        lobjChallan.CreateChallan()
        lobjChallan.PaymentStatus = clsEnums.enPaymentStatus.Paid
        ' The update of a published, paid challan answers this message.
        Assert.Equal("Update Successfully.", lobjChallan.updateChallan())
    End Sub

    <Fact>
    Public Sub ChallanIsPaidWhenReceiptsOrInstallmentsCoverIt()
        Dim liProposal As Integer = AddProposal("F-16")
        Dim lobjChallan As B_ProposalChallans = NewChallan(liProposal, "CH/7", 1000)
        lobjChallan.CreateChallan()
        Dim liId As Integer = CInt(lobjChallan.ChallanId)
        ' A challan of 1000 with no receipt is unpaid. 400 is still short, and 400 + 600 covers
        ' it.
        Assert.False(lobjChallan.GetTotalChallanAmtPaid(liId))
        Pay(liId, 400)
        Assert.False(lobjChallan.GetTotalChallanAmtPaid(liId))
        Pay(liId, 600)
        Assert.True(lobjChallan.GetTotalChallanAmtPaid(liId))

        ' An instalment challan is paid when no instalment is left unpaid, whatever the receipts.
        Dim lobjInstalments As B_ProposalChallans = NewChallan(liProposal, "CH/8", 1000)
        lobjInstalments.InstallmentStatus = 1
        lobjInstalments.CreateChallan()
        Dim liInstalmentId As Integer = CInt(lobjInstalments.ChallanId)
        ' No PayStatus is set, so this instalment counts as unpaid.
        Dim lobjSchedule As New B_ProposalChPaySch With {.ProposalID = liProposal, .ChallanId = liInstalmentId, .InstallmentNo = 1, .Amount = 500}
        lobjSchedule.Save()
        ' The check works from the id passed in, not from the object it is called on.
        Assert.False(lobjChallan.GetTotalChallanAmtPaid(liInstalmentId))
        ' The department list names the unpaid instalments.
        Assert.Equal("1: 500.00", lobjChallan.GetChallanListbyDepartmentID(liProposal, "", True).Tables(0).Select("ChallanId=" & liInstalmentId)(0)("InsDetail"))
        lobjSchedule.UpdateReceiptId(lobjSchedule.ID, 0, clsEnums.enPayStatus.Paid)
        Assert.True(lobjChallan.GetTotalChallanAmtPaid(liInstalmentId))
        ' With no unpaid instalment left, the detail is a single space.
        Assert.Equal(" ", lobjChallan.GetChallanListbyDepartmentID(liProposal, "", True).Tables(0).Select("ChallanId=" & liInstalmentId)(0)("InsDetail"))
        ' Id 0 matches no challan and answers False.
        Assert.False(lobjChallan.GetTotalChallanAmtPaid(0))
    End Sub

    <Fact>
    Public Sub ProposalDetailOfChallanJoinsOwnerAndAddress()
        Dim liLocation As Integer = CInt(clsDataAccessFunctions.AddData("INSERT INTO Record$Location (LocationName) VALUES ('Ward 1')", "Record$Location", "TCDataSource"))
        ' AreaCode points at the Ward 1 location. TikaNo 5 and PlotNo 7 feed the address, and the
        ' empty middle names leave gaps out.
        Dim liProposal As Integer = CInt(clsDataAccessFunctions.AddData("INSERT INTO ELLANO_TemplateProposals (BCPNO, TempNo, OwnerFName, OwnerMName, OwnerLName, " &
            "PahFName, PahMName, PahLName, AreaCode, TikaNo, HissaNo, PlotNo, FinalPlotNo, CTSNo) VALUES ('', 'T-18', 'Asha', 'R', 'Rao', '', '', '', " &
            liLocation & ", '5', '', '7', '', '')", "ELLANO_TemplateProposals", "TCDataSource"))
        Dim lobjChallan As B_ProposalChallans = NewChallan(liProposal, "CH/9", 10)
        lobjChallan.CreateChallan()
        Dim lobjRow As DataRow = lobjChallan.GetChallanProposalDetail(lobjChallan.ChallanId).Rows(0)
        ' The owner's first, middle and last names are joined with single spaces. FileNo comes
        ' from the TempNo of this proposal.
        Assert.Equal("Asha R Rao", lobjRow("Owner_Name"))
        Assert.Equal("T-18", lobjRow("FileNo"))
        ' The address is the location name, then "Survey NO:" with the tika number, then "Plot
        ' NO:" with the plot number.
        Assert.Equal("Ward 1 Survey NO: 5 Plot NO: 7", lobjRow("Address"))
    End Sub

    <Fact>
    Public Sub DateRangeFiltersOnChallanDate()
        Dim liProposal As Integer = AddProposal("F-17", 71)
        clsDataAccessFunctions.AddData("INSERT INTO Message (MsgID, State) VALUES (0, 1)", "Message", "TCDataSource")
        For Each liDays As Integer In {-10, -3, 2}
            Dim lobjChallan As B_ProposalChallans = NewChallan(liProposal, "D" & liDays, 10)
            ' The challans are dated 10 and 3 days ago and 2 days ahead, at 9 AM, so the time of
            ' day matters at each bound.
            lobjChallan.Challandate = Today.AddDays(liDays).AddHours(9)
            lobjChallan.CreateChallan()
        Next
        Dim lobjList As New B_ProposalChallans
        ' No dates: every challan. A from date with no end date runs to the start of today.
        Assert.Equal("D-10,D-3,D2", Column(lobjList.GetChallanRecordByProposalId(liProposal), "ChallanNo"))
        ' From five days ago, D-10 is too early and D2 is after today.
        Assert.Equal("D-3", Column(lobjList.GetChallanRecordByProposalId(liProposal, pdtFromDate:=Today.AddDays(-5), pdtToDate:=Nothing), "ChallanNo"))
        ' A from date with the end date left at its default runs to the end of today.
        Assert.Equal("D-3", Column(lobjList.GetChallanRecordByProposalId(liProposal, pdtFromDate:=Today.AddDays(-5)), "ChallanNo"))
        Assert.Equal("D-3", Column(lobjList.GetChallanRecordByType(liProposal, pdtFromDate:=Today.AddDays(-5)), "ChallanNo"))
        Assert.Equal("D-3", Column(lobjList.GetChallanByApplicantId(plApplicantId:=71, pdtFromDate:=Today.AddDays(-5)), "ChallanNo"))
        ' D-10, at 9 AM on the from date, is kept because the range starts at that day's midnight.
        Assert.Equal("D-10,D-3", Column(lobjList.GetChallanRecordByType(liProposal, pdtFromDate:=Today.AddDays(-10), pdtToDate:=Today.AddDays(-1)), "ChallanNo"))
        ' An end date five days ahead takes in D2 as well.
        Assert.Equal("D-3,D2", Column(lobjList.GetChallanByApplicantId(plApplicantId:=71, pdtFromDate:=Today.AddDays(-5), pdtToDate:=Today.AddDays(5)), "ChallanNo"))
        ' A creator list that is not all numbers is refused: the list comes back empty-handed.
        Assert.Null(lobjList.GetChallanRecordByProposalId(liProposal, psChallanCreatedBy:="1) OR (1=1"))
    End Sub

    <Fact>
    Public Sub DepartmentTypeWithAQuoteFiltersTheLists()
        Dim lobjChallan As B_ProposalChallans = NewChallan(22, "CH/13", 10)
        ' Only CH/13 carries the apostrophe department type; CH/14 keeps the default "TP".
        lobjChallan.DeptType = "Collector's" : lobjChallan.CreateChallan()
        NewChallan(22, "CH/14", 10).CreateChallan()
        Assert.Equal("CH/13", Column(lobjChallan.GetConsultantChallanList(piDeptType:="Collector's"), "ChallanNo"))
        Assert.Equal("CH/13", Column(lobjChallan.GetChallanRecordByType(22, piDeptType:="Collector's"), "ChallanNo"))
        ' These lists answer a data set, not Nothing, when given a department type containing a
        ' quote.
        Assert.NotNull(lobjChallan.GetReceiptRecordByProposalId(22, piDeptType:="Collector's"))
        Assert.NotNull(lobjChallan.GetChallanListByConsultantId(piDeptType:="Collector's"))
    End Sub

End Class
