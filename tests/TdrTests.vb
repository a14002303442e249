Imports Xunit

''' <summary>
''' The TDR ledger (credits and debits of area per DRC and holder), sale offers, TDR owner groups
''' and land survey reports, run through the library's classes against the database stand-in.
''' Dates are taken relative to the clock, so the tests hold on any run date.
''' </summary>
Public Class TdrTests

    ''' <summary>
    ''' Runs before every test. Record$Location is emptied because the utilization test inserts
    ''' fixed LocationIDs 1 and 10 each time.
    ''' </summary>
    Public Sub New()
        Empty("TDR_TransactionSummary", "TDR_Advertisement", "BP_TDROwnerDetails", "BP_TDRSurveyReport",
              "B_FirmDetails", "BP_SanctionDetails", "ELLANO_TemplateProposals", "Record$Location")
    End Sub

    ''' <summary>A proposal (made outside this library) whose sanction issued DRC psDRCNo of type Reservation.</summary>
    Private Shared Function AddSanctionedProposal(ByVal psFileNo As String, ByVal psDRCNo As String, ByVal pdtIssued As Date) As Integer
        ' ReservationID 11 and PlotNo are fixed for every proposal. Only the file number varies.
        Dim liId As Integer = CInt(Run("INSERT INTO ELLANO_TemplateProposals (BCPNO, ReservationID, PlotNo) VALUES (@p0, 11, 'P-5') RETURNING ProposalID", psFileNo))
        ' CCDate is the DRC's issue date, which GetDRCSurveyDetails filters on: 5 January falls
        ' inside 1–31 January and before 1 February.
        Run("INSERT INTO BP_SanctionDetails (ProposalID, CCNO, CCDate, CertificateType) VALUES (@p0, @p1, @p2, 1) RETURNING ProposalID", liId, psDRCNo, pdtIssued)
        Return liId
    End Function

    Private Shared Function AddFirm(ByVal psName As String) As Integer
        Dim lobjFirm As New B_FirmDetails With {.FirmName = psName, .Address = psName & " Road", .MobileNo = "9800000000"}
        lobjFirm.Save()
        ' FirmId is only known after Save.
        Return lobjFirm.FirmId
    End Function

    Private Shared Function Entry(ByVal piFirmId As Integer, ByVal piProposalId As Integer, ByVal pdArea As Double, ByVal pdtValidity As Date,
                                  Optional ByVal penStatus As TDR_TransactionSummary.enTransactionStatus = TDR_TransactionSummary.enTransactionStatus.Transaction_Approved,
                                  Optional ByVal psTrNo As String = "TR", Optional ByVal piIsBaseline As Short = 0) As TDR_TransactionSummary
        ' Every entry is on DRC/7, type Reservation, dated today. The sign of the area picks the
        ' type, so −300 is a Debit and 300 a Credit, while the area itself keeps its sign for the
        ' signed sums. The entry is saved before it is returned, so TrID is set.
        Dim lobjEntry As New TDR_TransactionSummary With {.FirmID = piFirmId, .ProposalID = piProposalId, .TrNo = psTrNo, .IsBaseline = piIsBaseline,
            .TrDate = Today, .TrType = If(pdArea < 0, TDR_TransactionSummary.enTransactionType.Debit, TDR_TransactionSummary.enTransactionType.Credit),
            .TrArea = pdArea, .TrStatus = penStatus, .DRCNo = "DRC/7", .DRCType = TDR_TransactionSummary.enDRCType.Reservation,
            .ApplicationType = TDR_TransactionSummary.enDRCAppType.Transfer, .ValidityDate = pdtValidity}
        lobjEntry.Save()
        Return lobjEntry
    End Function

    Private Shared Sub Offer(ByVal piFirmId As Integer, ByVal pdArea As Double, ByVal pdtValidUntil As Date)
        Dim lobjOffer As New TDR_Advertisement With {.FirmID = piFirmId, .DRCType = TDR_TransactionSummary.enDRCType.Reservation, .DRCNo = "DRC/7",
            .Selling_Type = TDR_Advertisement.enSellingType.Part, .Selling_Area = pdArea, .OfferDate = Today, .Offer_ValidityDate = pdtValidUntil, .Status = 1}
        lobjOffer.Save()
        Assert.True(lobjOffer.ID > 0)
    End Sub

    <Fact>
    Public Sub SurveyReportIsCreatedLoadedUpdatedAndListed()
        Dim liProposal As Integer = AddSanctionedProposal("BCP/21", "DRC/7", #1/5/2024#)
        Dim lobjSurvey As New BP_TDRSurveyReport With {.ProposalID = liProposal, .StageID = BP_TDRSurveyReport.StageType.StageII,
            .OwnerName = "K. Rao", .AreaTransfer = 1250.5, .Zone = 2, .DetailsofLand = "S.No 14", .FSICreditOfBUA = 1.5, .PublicNoticeDate = #12/1/2023#}
        Dim llId As Long = lobjSurvey.Create()
        Assert.True(llId > 0)

        Dim lobjRead As New BP_TDRSurveyReport
        lobjRead.GetSurveyDetails(liProposal, BP_TDRSurveyReport.StageType.StageII)
        Assert.Equal(llId, lobjRead.SurveyID)
        Assert.Equal(1250.5, lobjRead.AreaTransfer)
        Assert.Equal(#12/1/2023#, lobjRead.PublicNoticeDate)
        lobjRead.OwnerName = "K. Rao and others"
        lobjRead.Update()

        ' The date range applies to the DRC's issue date, 5 January, so one row; from 1 February
        ' there are none.
        Dim lobjList As DataTable = lobjRead.GetDRCSurveyDetails(BP_TDRSurveyReport.StageType.StageII, #1/1/2024#, #1/31/2024#, "DRC").Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("DRC/7", lobjList.Rows(0)("DRCNO"))
        Assert.Equal("K. Rao and others", lobjList.Rows(0)("OwnerName"))
        Assert.Equal("BCP/21", lobjList.Rows(0)("BCPNO"))
        Assert.Equal(0, lobjRead.GetDRCSurveyDetails(BP_TDRSurveyReport.StageType.StageII, #2/1/2024#).Tables(0).Rows.Count)
        lobjRead.GetSurveyDetails(liProposal, BP_TDRSurveyReport.StageType.StageI)
        Assert.Equal(0, lobjRead.SurveyID)
    End Sub

    <Fact>
    Public Sub OwnerGroupIsCreatedListedAndMovedToAFirm()
        Dim liProposal As Integer = AddSanctionedProposal("BCP/22", "DRC/7", #1/5/2024#)
        Dim liFirm As Integer = AddFirm("Orbit Estates")
        Dim lobjOwner As New BP_TDROwnerDetails With {.ProposalID = liProposal, .OwnerNames = "S. Patil", .Owneraddress = "Pune",
            .TotalArea = 1000, .TransferArea = 250, .DCRNo = "DRC/7", .ApplicationType = 1, .DRCType = 1, .DRCZone = 2}
        Dim llGroup As Long = lobjOwner.Create()
        Assert.True(llGroup > 0)
        ' The baseline credit has no firm (0) and carries the owner group's id as TrNo, which ties
        ' it to the group for UpdateFirmId.
        Dim lobjEntry As TDR_TransactionSummary = Entry(0, liProposal, 1000, Today.AddYears(1), psTrNo:=CStr(llGroup), piIsBaseline:=1)

        Dim lobjRead As New BP_TDROwnerDetails
        lobjRead.GetTDROwnerDetails(llGroup, liProposal)
        Assert.Equal("S. Patil", lobjRead.OwnerNames)
        lobjRead.TransferArea = 400
        lobjRead.Update()
        ' After moving the group to the firm, the firm is expected in three places:
        ' GetDRCNORecords, the baseline entry, and the proposal's DeveloperName, stored as text.
        ' Its balance is 1000 − 400 = 600.
        lobjRead.UpdateFirmId(liFirm, CStr(llGroup))

        Dim lobjRow As DataRow = lobjRead.GetDRCNORecords(CStr(liFirm)).Rows(0)
        Assert.Equal(600.0, CDbl(lobjRow("BalanceArea")))
        Assert.Equal(CStr(llGroup), lobjRow("TransferNo"))
        Assert.Equal("Orbit Estates", lobjRow("FirmName"))
        Assert.Equal(liFirm, lobjEntry.GetBaseProposalIdFirmId(liProposal))
        Assert.Equal(CStr(liFirm), Run("SELECT DeveloperName FROM ELLANO_TemplateProposals WHERE ProposalID = @p0", liProposal))
    End Sub

    <Fact>
    Public Sub CreditIsApprovedOfferedDebitedAndListed()
        Dim liBase As Integer = AddSanctionedProposal("BCP/23", "DRC/7", #1/5/2024#)
        Dim liSeller As Integer = AddFirm("Seller"), liBuyer As Integer = AddFirm("Buyer")
        Dim lobjCredit As TDR_TransactionSummary = Entry(liSeller, liBase, 1000, Today.AddYears(1), TDR_TransactionSummary.enTransactionStatus.Transaction_Pending)
        Assert.True(lobjCredit.TrID > 0)
        ' A pending credit is not yet available, so the list is empty until approval.
        Assert.Equal(0, lobjCredit.GetAvailableDRC(CStr(liSeller)).Rows.Count)
        lobjCredit.ApproveTransection(liBase, Today.AddYears(2), TDR_TransactionSummary.enTransactionStatus.Transaction_Approved)
        Assert.Equal(1000.0, CDbl(lobjCredit.GetAvailableDRC(CStr(liSeller)).Rows(0)("TotalArea")))
        ' The second argument is the sort order; with one row the total is unchanged.
        Assert.Equal(1000.0, CDbl(lobjCredit.GetAvailableDRC(CStr(liSeller), "DRCNo desc").Rows(0)("TotalArea")))
        Assert.Equal(1000.0, lobjCredit.GetAvailableArea(liSeller, "DRC/7", TDR_TransactionSummary.enDRCType.Reservation))

        Offer(liSeller, 300, Today.AddDays(30))
        ' 1000 held, less the live 300 offer, gives 700.
        Assert.Equal(700.0, lobjCredit.GetAvailableAreaForSell(liSeller, "DRC/7", TDR_TransactionSummary.enDRCType.Reservation))
        Dim liDeal As Integer = AddSanctionedProposal("BCP/24", "DRC/8", #2/5/2024#)
        ' The debit and the matching credit sit on the deal proposal, but Entry still puts them on
        ' DRC/7. The DRC/7 list therefore holds 3 rows: the credit, the seller's debit, and the
        ' buyer's credit from BCP/24.
        Entry(liSeller, liDeal, -300, Today.AddYears(1))
        Entry(liBuyer, liDeal, 300, Today.AddYears(1))

        Dim lobjList As DataTable = lobjCredit.GetTransactionDetails(piDCRNO:="DRC/7").Tables(0)
        Assert.Equal(3, lobjList.Rows.Count)
        Assert.Equal("Debit", lobjList.Rows(1)("TrTypeName"))
        Assert.Equal("Seller", lobjList.Rows(1)("FirmName"))
        Assert.Equal("BCP/24", lobjList.Rows(2)("BCPNo"))
        Assert.Equal("Debit", lobjCredit.GetTrDetails(piFirmId:=liSeller).Tables(0).Rows(1)("TrTypeName"))
        Dim lobjRead As New TDR_TransactionSummary
        lobjRead.GetDetailById(lobjCredit.TrID)
        Assert.Equal(Today.AddYears(2), lobjRead.ValidityDate)
        ' With the original credit gone, the seller is left with only the −300 debit.
        lobjRead.Delete(liBase, CStr(lobjCredit.TrID))
        Assert.Equal(-300.0, lobjRead.GetAvailableArea(liSeller, "DRC/7", TDR_TransactionSummary.enDRCType.Reservation))
    End Sub

    <Fact>
    Public Sub UtilizationListsOnlyRightsOfTheSectorsItMayUse()
        Dim liFirm As Integer = AddFirm("Holder U")
        For Each liArea As Integer In {1, 10}
            Run("INSERT INTO Record$Location (LocationID, LocationName) VALUES (@p0, @p1)", liArea, "Sector " & liArea)
            ' Sector codes "1" and "10" hold 100 and 1000. Sector 1 must list only 100, so "10" is
            ' not taken as a match for "1".
            Entry(liFirm, CInt(Run("INSERT INTO ELLANO_TemplateProposals (BCPNO, AreaCode) VALUES ('BCP/U', @p0) RETURNING ProposalID", CStr(liArea))),
                  100 * liArea, Today.AddYears(1))
        Next
        Dim lobjRights As DataTable = New TDR_TransactionSummary().GetAvailableDRCForUtilization(CStr(liFirm), 1)
        Assert.Equal(1, lobjRights.Rows.Count)
        Assert.Equal(100.0, CDbl(lobjRights.Rows(0)("TotalArea")))
    End Sub

    <Fact>
    Public Sub AdvertisementListsOnlyOffersStillValid()
        Dim liFirm As Integer = AddFirm("Orbit Estates")
        Offer(liFirm, 300, Today.AddDays(1))
        ' This offer expired yesterday and must not be listed. The other is still valid and is the
        ' only row returned.
        Offer(liFirm, 100, Today.AddDays(-1))
        Dim lobjList As DataTable = New TDR_Advertisement().GetAdvertisement(liFirm, TDR_TransactionSummary.enDRCType.Reservation, "DRC/7")
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal(300.0, CDbl(lobjList.Rows(0)("Selling_Area")))
        Assert.Equal("Orbit Estates", lobjList.Rows(0)("FirmName"))
        Assert.Equal("Reservation", lobjList.Rows(0)("DRCTypeName"))
    End Sub

    <Fact>
    Public Sub BalanceIsSignedSumLessLiveOffers()
        Dim liBase As Integer = AddSanctionedProposal("BCP/25", "DRC/7", #1/5/2024#)
        Dim liHolderA As Integer = AddFirm("Holder A"), liHolderB As Integer = AddFirm("Holder B"), liHolderC As Integer = AddFirm("Holder C")
        Dim lobjLedger As TDR_TransactionSummary = Entry(liHolderA, liBase, 1000, Today.AddYears(1), piIsBaseline:=1)
        Entry(liHolderA, liBase, -200, Today.AddYears(1))
        Entry(liHolderB, liBase, 200, Today.AddYears(1))
        Entry(liHolderA, liBase, -50, Today.AddYears(1), TDR_TransactionSummary.enTransactionStatus.Transaction_Pending)
        Entry(liHolderC, liBase, 400, Today.AddYears(1))
        Entry(liHolderC, liBase, -400, Today.AddYears(1))

        ' Pending rows count in the plain sums.
        Assert.Equal(750.0, lobjLedger.GetAvailableArea(liHolderA, "DRC/7", TDR_TransactionSummary.enDRCType.Reservation))
        ' For holder A, 1000 − 200 − 50 = 750. For the whole DRC, 1000 − 200 + 200 − 50 + 400 −
        ' 400 = 950.
        Assert.Equal(950.0, lobjLedger.GetAvailableDRCArea("DRC/7", TDR_TransactionSummary.enDRCType.Reservation))
        ' Live offers come off the balance, expired ones don't; with no balance, offers are not read.
        Offer(liHolderA, 300, Today.AddDays(10))
        Offer(liHolderA, 100, Today.AddDays(-10))
        Offer(liHolderC, 50, Today.AddDays(10))
        Assert.Equal(450.0, lobjLedger.GetAvailableAreaForSell(liHolderA, "DRC/7", TDR_TransactionSummary.enDRCType.Reservation))
        ' A has 750 − 300 = 450, and the expired 100 is ignored. C's balance is 0, so its live 50
        ' gives 0, not −50.
        Assert.Equal(0.0, lobjLedger.GetAvailableAreaForSell(liHolderC, "DRC/7", TDR_TransactionSummary.enDRCType.Reservation))

        ' Approved rows only: A holds 800 of 1000 issued, having transferred 200; C is at nil.
        Dim lobjHolders As DataTable = lobjLedger.GetAvailableDRCHolderList(piFirmId:=liHolderA)
        ' Without the pending −50, A stands at 1000 − 200 = 800 with 200 transferred.
        Assert.Equal(800.0, CDbl(lobjHolders.Rows(0)("BalanceArea")))
        Assert.Equal(200.0, CDbl(lobjHolders.Rows(0)("TransferArea")))
        Assert.Equal(1000.0, CDbl(lobjHolders.Rows(0)("TotalArea")))
        Assert.Equal("BCP/25", lobjHolders.Rows(0)("FileNO"))
        ' Only C nets to zero (400 − 400). B holds 200 and A 800, so neither is nil.
        Dim lobjNil As DataTable = lobjLedger.GetAvailableDRCHolderList(psDRCNO:="DRC/7", menTrArea:=TDR_TransactionSummary.enTrArea.NilArea)
        Assert.Equal(1, lobjNil.Rows.Count)
        Assert.Equal("Holder C", lobjNil.Rows(0)("FirmName"))
    End Sub

    <Fact>
    Public Sub RevalidationFollowsValidityDateAgainstClock()
        Dim liBase As Integer = AddSanctionedProposal("BCP/26", "DRC/7", #1/5/2024#)
        Dim liFirm As Integer = AddFirm("Holder A")
        ' Validity dates of −7, −5 and +1 months around today let the six-month window split them.
        Dim lobjOld As TDR_TransactionSummary = Entry(liFirm, liBase, 500, Today.AddMonths(-7))
        Entry(liFirm, liBase, 300, Today.AddMonths(-5))
        Entry(liFirm, liBase, 200, Today.AddMonths(1))

        ' With 6 months, only the credit expired more than six months ago is due. With no month
        ' count, all 3 are listed.
        Dim lobjDue As DataTable = lobjOld.GetRevalidationDRC(CStr(liFirm), 6)
        Assert.Equal(1, lobjDue.Rows.Count)
        Assert.Equal(lobjOld.TrID, lobjDue.Rows(0)("TrId"))
        Assert.Equal(3, lobjOld.GetRevalidationDRC(CStr(liFirm)).Rows.Count)

        ' Revalidated without dates: only the flag changes; with dates, both are written.
        lobjOld.UpdateValidityDate(lobjOld.TrID, 1)
        Dim lobjRead As New TDR_TransactionSummary
        lobjRead.GetDetailById(lobjOld.TrID)
        Assert.Equal(1S, lobjRead.IsRevalidate)
        Assert.Equal(Today.AddMonths(-7), lobjRead.ValidityDate)
        ' The flag now marks the credit revalidated, so asking for unrevalidated ones at 6 months
        ' finds none. GetAvailableDRC lists 2 of the firm's 3 credits.
        Assert.Equal(0, lobjOld.GetRevalidationDRC(CStr(liFirm), 6, piIsRevalidate:=0).Rows.Count)
        Assert.Equal(2, lobjOld.GetAvailableDRC(CStr(liFirm)).Rows.Count)
        ' With dates given, validity moves to a year ahead, so the credit drops out of the
        ' six-month revalidation list.
        lobjOld.UpdateValidityDate(lobjOld.TrID, 0, Today.AddYears(1), Today)
        lobjRead.GetDetailById(lobjOld.TrID)
        Assert.Equal(Today.AddYears(1), lobjRead.ValidityDate)
        Assert.Equal(0, lobjOld.GetRevalidationDRC(CStr(liFirm), 6).Rows.Count)
    End Sub

    <Fact>
    Public Sub ListWithNonNumericFilterGivesNothing()
        Dim liFirm As Integer = AddFirm("Holder A")
        Entry(liFirm, 1, 500, Today.AddYears(1))
        Dim lobjLedger As New TDR_TransactionSummary
        Assert.Equal(1, lobjLedger.GetAvailableDRC(CStr(liFirm)).Rows.Count)
        ' A firm list that is not purely numeric yields Nothing instead of a table. So does a DRC
        ' type given as text.
        Assert.Null(lobjLedger.GetAvailableDRC(liFirm & ";DELETE FROM TDR_TransactionSummary"))
        Assert.Null(lobjLedger.GetTransactionSummary(liFirm, psDCRType:="Reservation"))
    End Sub

    <Fact>
    Public Sub OwnerGroupLoadsByProposalAlone()
        Dim lobjOwner As New BP_TDROwnerDetails With {.ProposalID = 901, .OwnerNames = "S. Patil", .Owneraddress = "Pune", .DCRNo = "DRC/7"}
        lobjOwner.Create()
        Dim lobjRead As New BP_TDROwnerDetails
        ' A group id of −1 loads the owner group by proposal alone.
        lobjRead.GetTDROwnerDetails(-1, 901)
        Assert.Equal("S. Patil", lobjRead.OwnerNames)
    End Sub

End Class
