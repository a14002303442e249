Imports System.Collections
Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' Urban land ceiling records of a proposal (NT_ULC), their orders by section (19/22, 84, 20(a)(1)),
''' NOCs, indemnities and ULD case documents, run through the library's classes against the database stand-in.
''' </summary>
Public Class UlcTests

    ''' <summary>
    ''' xUnit runs this before each test, so ids and the table counts checked by Count start from
    ''' empty tables.
    ''' </summary>
    Public Sub New()
        Empty("NT_ULC", "NT_ULCOrder", "NT_US19Detail", "NT_US84Details", "NT_ULCUnderSection84", "NT_ULCUS84Details",
              "NT_ULCUnderSection20a1", "NT_ULCUS20a1TableScheme", "NT_US20TableScheme_Master", "NT_ULCNOC",
              "NT_IndenmitAff", "NT_ULDDATA", "NT_ExtractDetails")
    End Sub

    ''' <summary>A ULC record with one order, saved through NTULCTMC.Create.</summary>
    Private Shared Function NewUlc(ByVal plProposalID As Long, ByVal plExtractDetailID As Long, ByVal pobjOrder As Object) As NTULCTMC
        ' GroupNo 1 is the group the GetULCByID calls below ask for; DocumentType Extract712 is
        ' stored as the number 1.
        Dim lobjUlc As New NTULCTMC With {.ProposalID = plProposalID, .ExtractDetailID = plExtractDetailID, .GroupNo = 1, .OwnerName = "S. Patil",
            .DocumentStatus = NTULCTMC.ULCDocStatus.ULCORDER, .DocumentType = NTULCTMC.enDocumentType.Extract712}
        lobjUlc.ULCORDER.Add(pobjOrder)
        ' Create saves the record with the order added to ULCORDER and fills that order's
        ' ULCOrderID, which later steps use to attach section detail to the same order object.
        lobjUlc.Create()
        Return lobjUlc
    End Function

    Private Shared Function Count(ByVal psTable As String) As Integer
        ' Table counts check deletions in tables no class here reads directly.
        Return CInt(clsDataAccessFunctions.GetValue("SELECT COUNT(*) FROM " & psTable, "TCDataSource"))
    End Function

    <Fact>
    Public Sub UlcRecordWithSection84OrderIsCreatedLoadedUpdatedAndDeleted()
        Dim lobjOrder As New NTULCORDERTMC With {.UnderSection = NTULCORDERTMC.ULCUnderSection.US84Order, .OrderNo = "ULC/84/12", .Remarks = "Order"}
        Dim lobjUlc As NTULCTMC = NewUlc(501, 71, lobjOrder)
        Assert.True(lobjUlc.ULCID > 0)
        Dim lobjHead As New ULCUS84HeadCALRERA With {.CaseNo = "C-9", .ApplicantName = "S. Patil", .ApplicantAddress = "Kothrud", .SurveyNo = "14/2",
            .ResultDate = #3/4/2019#, .AreaUnderOwner = 2400, .SurplusArea = 150.5}
        lobjHead.ULCUS84Details.Add(New ULCUS84DetailsCALRERA)
        lobjOrder.ULCUS84.Add(lobjHead)
        ' The head and its one detail are written after Create, since they need the ULCOrderID
        ' that Create set on the order.
        lobjOrder.CreateUS84Details()

        Dim lobjRead As New NTULCTMC
        ' The arguments are proposal, extract detail and group; the load brings the order, its
        ' section 84 head and the head's detail rows with it.
        lobjRead.GetULCByID(501, 71, 1)
        Assert.Equal(lobjUlc.ULCID, lobjRead.ULCID)
        Assert.Equal("S. Patil", lobjRead.OwnerName)
        Assert.Equal(NTULCTMC.enDocumentType.Extract712, lobjRead.DocumentType)
        Dim lobjReadOrder As NTULCORDERTMC = lobjRead.ULCORDER(0)
        Assert.Equal("ULC/84/12", lobjReadOrder.OrderNo)
        Dim lobjReadHead As ULCUS84HeadCALRERA = lobjReadOrder.ULCUS84(0)
        Assert.Equal("C-9", lobjReadHead.CaseNo)
        Assert.Equal(#3/4/2019#, lobjReadHead.ResultDate)
        Assert.Equal(1, lobjReadHead.ULCUS84Details.Count)
        ' The surplus area for proposal 501 and extract 71 comes from the section 84 head: 150.5
        ' here and 140 after the head's own Update.
        Assert.Equal(150.5, lobjRead.getSurplusArea(501, 71))
        Assert.Equal(1, lobjRead.GetULCList(501).Tables(0).Rows.Count)
        lobjReadHead.SurplusArea = 140
        lobjReadHead.Update()
        Assert.Equal(140.0, lobjRead.getSurplusArea(501, 71))
        Assert.Equal(1, lobjReadHead.getULCUS84DetailsDataSet().Tables(0).Rows.Count)

        lobjRead.OwnerName = "S. and R. Patil"
        lobjReadOrder.Remarks = "Order checked"
        ' Updating the record also writes its loaded order, so the changed Remarks shows in the
        ' order list read back below.
        lobjRead.UpDate()
        Dim lobjList As DataRow = lobjRead.GetULCList(501, 71).Tables(0).Rows(0)
        Assert.Equal("S. and R. Patil", lobjList("OwnerName"))
        ' Extract712 reads back as the number 1.
        Assert.Equal(1, CInt(lobjList("DocumentType")))
        Assert.Equal("Order checked", lobjReadOrder.getULCORDERList(lobjRead.ULCID).Tables(0).Rows(0)("Remarks"))

        ' Deleting the record takes its order and section 84 head with it, as the table counts
        ' show.
        lobjRead.Delete()
        Assert.Equal(0, lobjRead.GetULCList(501).Tables(0).Rows.Count)
        Assert.Equal(0, Count("NT_ULCOrder"))
        Assert.Equal(0, Count("NT_ULCUnderSection84"))
        ' A head row that can't be read is an error to the caller, as a failed save or update is.
        Run("INSERT INTO NT_ULCUnderSection84 (ULCOrderID) VALUES (99)")
        ' The head row was written with only ULCOrderID set; ThrowsAny passes for an exception of
        ' any type, derived ones included.
        Assert.ThrowsAny(Of Exception)(Function() New ULCUS84HeadCALRERA().getUS84Head(99))
    End Sub

    <Fact>
    Public Sub OrderSavesOnlyTheDetailOfItsSection()
        ' Section 19: the US19 detail and the ULD documents are written, the US84 entry is ignored.
        Dim lobjUlc As New NTULCTMC With {.ProposalID = 511, .GroupNo = 3, .OwnerName = "R. Joshi"}
        ' A record with no order in ULCORDER is saved on its own.
        lobjUlc.Create()
        ' A save that fails (an owner name too long for its column) is an error to the caller.
        Assert.ThrowsAny(Of Exception)(Function() New NTULCTMC With {.ProposalID = 512, .OwnerName = New String("x"c, 501)}.Create())
        ' This order is created directly for the record's ULCID and carries detail for sections 19
        ' and 84 plus a ULD document.
        Dim lobjUS19 As New NTULCORDER With {.ULCID = lobjUlc.ULCID, .UnderSection = NTULCORDER.ULCUnderSection.US19, .OrderNo = "ULC/19/4", .Remarks = ""}
        lobjUS19.ULCUS19.Add(New ULCUS19Detail With {.Exemptions = 3, .Area = 420.25})
        lobjUS19.ULCUS84.Add(New ULCUS84Details With {.SurplusArea = 99})
        lobjUS19.ULDData.Add(New NTULDDATA With {.CaseNo = "ULD/7", .ULDYear = 1998, .Name = "R. Joshi", .Village = "Baner", .SGatNo = "22", .Area = "1.2 H", .ULCDocID = 31})
        ' create returns the order's ULCID as an Object, hence CLng; only the section 19 detail
        ' and the ULD document are written, so NT_US84Details stays empty.
        Assert.Equal(lobjUlc.ULCID, CLng(lobjUS19.create()))
        Assert.True(lobjUS19.ULCOrderID > 0)
        Assert.Equal(0, Count("NT_US84Details"))
        ' The ULD document is looked up by its ULCDocID 31 and carries DocType 1, where a NOC's
        ' document carries 2.
        Dim lobjDoc As NTULDDATA = New NTULDDATA().GetULDDataByID(31)
        Assert.Equal("ULD/7", lobjDoc.CaseNo)
        Assert.Equal(1, lobjDoc.DocType)
        ' The order list carries the owner name of its ULC record.
        Assert.Equal("R. Joshi", lobjUS19.getULCORDERList(lobjUlc.ULCID).Tables(0).Rows(0)("OwnerName"))

        ' Section 84: the US84 detail is written and loaded back; Update writes only the groups flagged as changed.
        Dim lobjUS84 As New NTULCORDER With {.ULCID = 32, .UnderSection = NTULCORDER.ULCUnderSection.US84Order, .OrderNo = "ULC/84/5", .Remarks = ""}
        ' ULCID 32 has no NT_ULC row, yet the order and its section 84 detail are written; the
        ' section 19 entry is skipped, so NT_US19Detail still holds only the first order's row.
        lobjUS84.ULCUS84.Add(New ULCUS84Details With {.AreaUnderBLDG = 300, .SurplusArea = 75.5, .NonAccessFSIArea = 12.5, .OthersDesc = "Well", .US20SchemeDate = #6/1/2001#})
        lobjUS84.ULCUS19.Add(New ULCUS19Detail With {.Exemptions = 1})
        lobjUS84.create()
        Assert.Equal(1, Count("NT_US19Detail"))

        Dim lobjRead As New NTULCORDER
        ' GetULCOrderByID takes the ULCID, not the order id, and loads only the detail of the
        ' order's section, so ULCUS19 is empty.
        lobjRead.GetULCOrderByID(32)
        Dim lobjDetail As ULCUS84Details = lobjRead.ULCUS84(0)
        Assert.Equal(75.5, lobjDetail.SurplusArea)
        Assert.Equal(12.5, lobjDetail.NonAccessFSIArea)
        Assert.Equal(#6/1/2001#, lobjDetail.US20SchemeDate)
        Assert.Equal(0, lobjRead.ULCUS19.Count)
        lobjDetail.SurplusArea = 60
        lobjDetail.AreaUnderBLDG = 1
        ' Both SurplusArea and AreaUnderBLDG change, but only the vacant group is flagged, so
        ' Update writes 60 while AreaUnderBLDG keeps its stored 300.
        lobjDetail.abVacantChanged = True
        lobjRead.Update()
        Dim lobjAgain As New ULCUS84Details
        ' The detail is read back by the order id.
        lobjAgain.GetULCUS84ByID(lobjRead.ULCOrderID)
        Assert.Equal(60.0, lobjAgain.SurplusArea)
        Assert.Equal(300.0, lobjAgain.AreaUnderBLDG)

        ' Section 19 update and delete go through the loaded detail.
        Dim lobjRead19 As New NTULCORDER
        lobjRead19.GetULCOrderByID(lobjUlc.ULCID)
        Dim lobj19 As ULCUS19Detail = lobjRead19.ULCUS19(0)
        Assert.Equal(420.25, lobj19.Area)
        lobj19.Exemptions = 4
        lobj19.Area = 430.5
        ' The section 19 detail is written without any changed flag.
        lobjRead19.Update()
        Dim lobjCheck As New ULCUS19Detail
        lobjCheck.GetULCUS19ByID(lobjRead19.ULCOrderID)
        Assert.Equal(4, lobjCheck.Exemptions)
        Assert.Equal(430.5, lobjCheck.Area)
        ' Deleting each order removes its detail too, so all three tables end empty.
        lobjRead19.Delete()
        lobjRead.Delete()
        Assert.Equal(0, Count("NT_ULCOrder"))
        Assert.Equal(0, Count("NT_US19Detail"))
        Assert.Equal(0, Count("NT_US84Details"))
    End Sub

    <Fact>
    Public Sub Section22OrderLoadsItsSection19Detail()
        Dim lobjOrder As New NTULCORDERTMC With {.ULCID = 41, .UnderSection = NTULCORDERTMC.ULCUnderSection.US22, .OrderNo = "ULC/22/1", .Remarks = ""}
        ' The order is created without a ULC record; create hands back the ULCID 41 it was given.
        Assert.Equal(41L, CLng(lobjOrder.create()))
        Dim lobjDetail As New ULCUS19DetailCALRERA With {.ULCOrderID = lobjOrder.ULCOrderID, .Exemptions = 2, .Area = 88}
        ' The section 19 detail is saved separately, keyed by the order id that create filled in.
        lobjDetail.Create()

        Dim lobjRead As New NTULCORDERTMC
        ' A section 22 order loads section 19 detail.
        lobjRead.GetULCOrderByID(41)
        Dim lobjReadDetail As ULCUS19DetailCALRERA = lobjRead.ULCUS19(0)
        Assert.Equal(88.0, lobjReadDetail.Area)
        lobjReadDetail.Area = 90
        lobjReadDetail.Update()
        Dim lobjCheck As New ULCUS19DetailCALRERA
        lobjCheck.GetULCUS19ByID(lobjOrder.ULCOrderID)
        Assert.Equal(90.0, lobjCheck.Area)
        ' Deleting the order also removes its section 19 detail.
        lobjRead.Delete()
        Assert.Equal(0, Count("NT_US19Detail"))
    End Sub

    <Fact>
    Public Sub Section20a1SchemeLinesFeedTheAutoDcrTenementList()
        For Each lobjRow As Object() In {New Object() {7, "Tenements", "B"}, New Object() {10, "Tenements to sell", "B"}, New Object() {3, "Land", "S"}}
            ' Passing the Object() itself as the ParamArray makes its three items @p0..@p2; two
            ' master rows have type "B" and one "S".
            Run("INSERT INTO NT_US20TableScheme_Master (ID, Description, Type) VALUES (@p0, @p1, @p2)", lobjRow)
        Next
        Dim lobjOrder As New NTULCORDERTMC With {.UnderSection = NTULCORDERTMC.ULCUnderSection.US20a1, .OrderNo = "ULC/20/3", .Remarks = ""}
        NewUlc(601, 81, lobjOrder)
        ' Extract detail 81 is tied to proposal 601, matching the record NewUlc made, for the
        ' AutoDCR lookup below.
        clsDataAccessFunctions.UpdateData("INSERT INTO NT_ExtractDetails (ExtractDetailID, ProposalID, UtaraNo) VALUES (81, 601, 5)", "TCDataSource")

        Dim lobjHead As New ULCUS20a1 With {.ULCOrderID = lobjOrder.ULCOrderID, .Village = "Aundh", .InwardNo = "IN/4", .TotalSurplusArea = 900, .BuildUpAreaSold = 12.5}
        lobjHead.ULCUS20aTableScheme.Add(New ULCUS20a1TableScheme With {.ValueID = 10, .NoofTenemets = 4})
        lobjHead.ULCUS20aTableScheme.Add(New ULCUS20a1TableScheme With {.ValueID = 7, .NoofTenemets = 24})
        ' The head is saved with its two scheme lines, ValueID 10 with 4 tenements and ValueID 7
        ' with 24.
        lobjHead.Create()

        Dim lobjRead As New ULCUS20a1
        lobjRead.getUS20a1Head(lobjOrder.ULCOrderID)
        Assert.Equal("Aundh", lobjRead.Village)
        ' IsHandedFree was never set and reads back as 2.
        Assert.Equal(2, lobjRead.IsHandedFree)
        Assert.Equal(2, lobjRead.ULCUS20aTableScheme.Count)
        ' The scheme line's description is taken from the master row with the same ValueID.
        Assert.Equal("Tenements to sell", lobjRead.getULCUS20aTableSchemeDataSet().Tables(0).Select("ValueID = 10")(0)("TSDesc"))
        ' The tenement counts come back as Doubles, ValueID 7's 24 before ValueID 10's 4, the
        ' reverse of the order they were added; the expected items are Doubles because boxed
        ' values of another numeric type would not compare equal.
        Assert.Equal(New ArrayList From {24.0, 4.0}, New NTULCTMC().GetDataForAutoDCR(601))

        lobjRead.ULCUS20aTableScheme.RemoveAt(0)
        lobjRead.BuildUpAreaSold = 20
        ' Update rewrites the scheme lines from the list, so the line removed from it is gone
        ' after the reload, and BuildUpAreaSold changes from 12.5 to 20.
        lobjRead.Update()
        lobjRead.getUS20a1Head(lobjOrder.ULCOrderID)
        Assert.Equal(1, lobjRead.ULCUS20aTableScheme.Count)
        Assert.Equal(20.0, lobjRead.BuildUpAreaSold)
        ' Type "B" selects the two master rows of that type and leaves the "S" row out.
        Assert.Equal(2, New ULCUS20a1TableScheme().GetTableSchemMaster(0, "B").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub NocsAndTheirUldDocumentsAreListedUpdatedAndDeleted()
        Dim lobjNoc As New NTULCNOC With {.ULCID = 51, .OwnerID = 3, .OwnerName = "A. Kale", .NOCArea = 310.5, .Remarks = "", .NOCNo = "NOC/1"}
        lobjNoc.ULDData.Add(New NTULDDATA With {.CaseNo = "ULD/9", .ULDYear = 2001, .Name = "A. Kale", .ULCDocID = 51})
        ' create returns the new NOC's id and writes its ULD document under ULCDocID 51.
        Assert.True(lobjNoc.create() > 0)
        ' A second NOC for the same ULCID, with no ULD document; its result is not needed.
        Call New NTULCNOC With {.ULCID = 51, .OwnerName = "B. Kale", .NOCNo = "NOC/2"}.create()

        ' The NOCs of ULCID 51 come back as NTULCNOC objects in an ArrayList, the first saved
        ' first.
        Dim lobjList As ArrayList = New NTULCNOC().GetULCNOCByID(51)
        Assert.Equal(2, lobjList.Count)
        Dim lobjFirst As NTULCNOC = lobjList(0)
        Assert.Equal(310.5, lobjFirst.NOCArea)
        lobjFirst.Remarks = "Verified"
        lobjFirst.Update()
        ' The list is filtered in memory with DataTable.Select, so only the row updated above
        ' counts.
        Assert.Equal(1, New NTULCNOC().getULCNOCList(-1).Tables(0).Select("Remarks = 'Verified'").Length)
        Dim lobjDoc As NTULDDATA = New NTULDDATA().GetULDDataByID(51)
        Assert.Equal(2, lobjDoc.DocType)

        lobjFirst.Delete()
        lobjDoc.Delete()
        Assert.Equal(0, New NTULCNOC().GetULCNOCByID(51).Count)
        ' A missing ULD document gives an object with ULDID 0, not Nothing.
        Assert.Equal(0L, New NTULDDATA().GetULDDataByID(51).ULDID)
    End Sub

    <Fact>
    Public Sub IndemnitiesAreListedUpdatedAndDeleted()
        Dim lobjAff As New NTIndenmitAff With {.ULCID = 61, .OwnerID = 5, .OwnerName = "M. Deshpande", .AffNotarized = 1, .AffNotarizedDate = #2/2/2020#, .AffArea = 120}
        ' Create returns the new indemnity id as a Long.
        Dim llId As Long = lobjAff.Create()
        Assert.True(llId > 0)

        Dim lobjRead As NTIndenmitAff = New NTIndenmitAff().GetULCIndemnityByID(61)(0)
        Assert.Equal(llId, lobjRead.IndenmityID)
        Assert.Equal(#2/2/2020#, lobjRead.AffNotarizedDate)
        ' IndNotarizedDate was never set and reads back as the fixed default date asserted here.
        Assert.Equal(#1/1/1900#, lobjRead.IndNotarizedDate)
        lobjRead.IndNotarized = 1
        lobjRead.IndArea = 80
        lobjRead.Update()
        ' The list row's IndArea, converted with CDbl, is 80 after the update.
        Assert.Equal(80.0, CDbl(New NTIndenmitAff().getULCIndemnityAffList(61).Tables(0).Rows(0)("IndArea")))
        lobjRead.Delete()
        Assert.Equal(0, New NTIndenmitAff().GetULCIndemnityByID(61).Count)
    End Sub

    <Fact>
    Public Sub DeleteUlcRemovesTheRecordOfAGroupWithItsOrderAndSection19Detail()
        Dim lobjOrder As New NTULCORDERTMC With {.UnderSection = NTULCORDERTMC.ULCUnderSection.US22, .OrderNo = "ULC/22/8", .Remarks = ""}
        Dim lobjUlc As NTULCTMC = NewUlc(701, 91, lobjOrder)
        Call New ULCUS19DetailCALRERA With {.ULCOrderID = lobjOrder.ULCOrderID, .Exemptions = 1, .Area = 5}.Create()
        ' A second record for the same proposal on extract 92, with its own order, must survive
        ' the delete below.
        NewUlc(701, 92, New NTULCORDERTMC With {.UnderSection = NTULCORDERTMC.ULCUnderSection.US22, .OrderNo = "ULC/22/9", .Remarks = ""})

        ' DeleteULC removes this record's row, its order and its section 19 detail, leaving
        ' extract 92's record and order.
        lobjUlc.DeleteULC()
        Assert.Equal(0, lobjUlc.GetULCList(701, 91).Tables(0).Rows.Count)
        Assert.Equal(1, lobjUlc.GetULCList(701).Tables(0).Rows.Count)
        Assert.Equal(1, Count("NT_ULCOrder"))
        Assert.Equal(0, Count("NT_US19Detail"))

        ' DeleteULCByID removes only the rows of the extract detail and document type it is given.
        lobjUlc.DeleteULCByID(701, 93)
        ' Neither call matches: extract 93 has no record and PRC differs from the record's
        ' Extract712, so one row stays until the matching call below.
        lobjUlc.DeleteULCByID(701, piDocumentType:=NTULCTMC.enDocumentType.PRC)
        Assert.Equal(1, lobjUlc.GetULCList(701).Tables(0).Rows.Count)
        lobjUlc.DeleteULCByID(701, 92, NTULCTMC.enDocumentType.Extract712)
        Assert.Equal(0, lobjUlc.GetULCList(701).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub DeletingAnOrderRecordWithoutItsLoadedOrderRollsBack()
        Dim lobjUlc As NTULCTMC = NewUlc(801, 95, New NTULCORDERTMC With {.UnderSection = NTULCORDERTMC.ULCUnderSection.US20a1, .OrderNo = "", .Remarks = ""})
        ' This instance has the record's ULCID but no loaded order; its Delete removes nothing, so
        ' the record is still listed afterwards.
        Dim lobjBare As New NTULCTMC With {.ULCID = lobjUlc.ULCID, .DocumentStatus = NTULCTMC.ULCDocStatus.ULCORDER}
        lobjBare.Delete()
        Assert.Equal(1, lobjUlc.GetULCList(801).Tables(0).Rows.Count)

        Dim lobjMissing As New NTULCTMC With {.ProposalID = 801}
        ' Group 7 matches no record, and the load resets the preset ProposalID to 0 rather than
        ' keeping it.
        lobjMissing.GetULCByID(801, 95, 7)
        Assert.Equal(0L, lobjMissing.ProposalID)
    End Sub

End Class
