Imports Xunit

''' <summary>
''' Land records of a proposal (7/12 extract, property card, mutation, tax clearance and plot extracts),
''' head and child levels, run through the library's classes against the database stand-in.
''' </summary>
Public Class LandRecordTests

    ''' <summary>
    ''' xUnit makes a new instance per test, so these tables are emptied before each one; the tests
    ''' can then use fixed proposal IDs and read Rows(0) without stray rows.
    ''' </summary>
    Public Sub New()
        Empty("NT_ExtractHead", "NT_ExtractDetails", "NT_ExtrctOwnerDetails", "NT_ExtractOwnerGrpDetails", "NT_ExtrctAttorGrpDetails",
              "NT_ExtrctAttorDetails", "NT_PropCardHead", "NT_PropCardDetails", "NT_PrpCrdOwnerDetails", "NT_PrpCrdInfoDetails",
              "NT_PrpCrdOwnerGrpDetails", "NT_PrpCrdAttorGrpDetails", "NT_PrpCrdAttorDetails", "NT_FerfarHead", "NT_FerfarDetails",
              "NT_TaxClearanceHead", "NT_TaxClearanceDetails", "NT_PlotExtractHead", "NT_PlotExtractDetails", "NT_ULC")
    End Sub

    ''' <summary>A 7/12 extract detail under pobjExtract with owners given as "name:group"; returns the detail's ID.</summary>
    Private Shared Function AddUtara(ByVal pobjExtract As NTExtract, ByVal piUtaraNo As Integer, ByVal piAreaDivision As Integer, ByVal piGroups As Integer,
                                     ParamArray ByVal psOwners() As String) As Long
        ' The owner count is the number of owner strings, the area is fixed at 1000, the area
        ' division is passed as text, and the survey number is "S" followed by the utara number.
        Dim llDetail As Long = pobjExtract.CreateNTExtractDetails(pobjExtract.ProposalID, piUtaraNo, "S" & piUtaraNo, "1", #1/10/2020#, "Class I",
                                                                  psOwners.Length, 1000, CStr(piAreaDivision), piGroups, 0, 0, 1)
        For Each lsOwner As String In psOwners
            ' Each owner string needs a colon, or index 1 of the split is out of range; the text
            ' before the colon is the name and the text after it is the group.
            pobjExtract.CreateNTExtractOwnershipDetails(llDetail, pobjExtract.ProposalID, lsOwner.Split(":"c)(0), 0, 100, lsOwner.Split(":"c)(1), "1", "", "", 1)
        Next
        Return llDetail
    End Function

    Private Shared Function NewExtract(ByVal plProposalID As Long, ByVal piUtaraCount As Integer) As NTExtract
        ' Saving a head that has no ExtractID yet stores it and sets ExtractID, which the tests
        ' read afterwards.
        Dim lobjExtract As New NTExtract With {.ProposalID = plProposalID, .UtaraCount = piUtaraCount, .ExtractRemarks = "7/12"}
        lobjExtract.Save()
        Return lobjExtract
    End Function

    <Fact>
    Public Sub ExtractIsWrittenAtEachLevelReadBackAndUpdated()
        Dim lobjExtract As NTExtract = NewExtract(901, 1)
        Assert.True(lobjExtract.ExtractID > 0)
        Dim llDetail As Long = lobjExtract.CreateNTExtractDetails(901, 4, "14", "2A", #1/10/2020#, "Class I", 2, 5000, "2", 0, 1, 1, 1)
        Dim llA As Long = lobjExtract.CreateNTExtractOwnershipDetails(llDetail, 901, "A. Pawar", 1, 2500, "1", "1", "", "", 1)
        Dim llB As Long = lobjExtract.CreateNTExtractOwnershipDetails(llDetail, 901, "B. Pawar", 0, 2500, "1", "1", "Loan", "Bank", 1)
        ' An owner group takes a comma-joined list of owner-detail IDs, and reading it back turns
        ' those IDs into owner names; the group's areaDivsion reports the detail's division "2".
        Dim llGroup As Long = lobjExtract.CreateNTExtractOwnerGroupDetails(llDetail, 901, llA & "," & llB, 5000, 1)
        ' Attorney groups also take owner IDs as text, but their read-back returns the IDs
        ' unchanged.
        Dim llPAGroup As Long = lobjExtract.CreateNTExtractAttornyGroupDetails(llDetail, 901, CStr(llB), "1", 1, 1)
        Dim llPA As Long = lobjExtract.CreateNTExtractAttornyDetails(llDetail, 901, CStr(llPAGroup), "B. Pawar", 2500, "REG/5", 1)

        ' The head is looked up by proposal ID and returned as a new object, so the reads through
        ' lobjRead reflect the database, not lobjExtract's fields.
        Dim lobjRead As NTExtract = lobjExtract.GetNTExtractHeadByID(901)
        Assert.Equal(lobjExtract.ExtractID, lobjRead.ExtractID)
        ' Positionally the detail read takes a detail ID; the named plProposalID form returns
        ' every detail of the proposal.
        Assert.Equal("14", lobjRead.GetNTExtractDetailsByID(plProposalID:=901).Rows(0)("SurveyNo"))
        Assert.Equal(2, lobjRead.GetNTExtractOwnershipDetailsByID(plExtractDetailID:=llDetail).Rows.Count)
        Dim lobjGroup As DataRow = lobjRead.GetNTExtractOwnerGroupDetailsByID(llGroup).Rows(0)
        Assert.Equal("A. Pawar,B. Pawar", lobjGroup("OwnerIDs"))
        Assert.Equal(2, lobjGroup("areaDivsion"))
        Assert.Equal(CStr(llB), lobjRead.GetNTExtractAttornyGroupDetailsByID(llPAGroup).Rows(0)("OwnerIDs"))
        Assert.Equal("B. Pawar", lobjRead.GetNTExtractAttornyDetailsByID(llPA).Rows(0)("HolderName"))

        ' Each update takes the new values first and names its row through a trailing ID argument.
        lobjExtract.UpdateNTExtractDetails("15", "2A", #1/10/2020#, "Class II", 2, 5000, "2", 0, 1, 1, 1, ExtractDetailID:=llDetail)
        lobjExtract.UpdateNTExtractOwnershipDetails("A. S. Pawar", 1, 2500, "1", "1", "", "", 1, OwnerDetailID:=llA)
        lobjExtract.UpdateNTExtractOwnerGroupDetails(CStr(llA), 2500, 1, GroupDetailID:=llGroup)
        lobjExtract.UpdateNTExtractAttornyGroupDetails(CStr(llA), "2", 1, 1, GroupDetailID:=llPAGroup)
        lobjExtract.UpdateNTExtractAttornyDetails(CStr(llPAGroup), "A. S. Pawar", 2500, "REG/6", 1, AttornyDetailID:=llPA)
        lobjExtract.ExtractRemarks = "7/12 checked"
        ' The second Save keeps the same head, since the lookup by proposal returns the new
        ' remarks.
        lobjExtract.Save()
        Assert.Equal("7/12 checked", lobjExtract.GetNTExtractHeadByID(901).ExtractRemarks)
        Assert.Equal("Class II", lobjRead.GetNTExtractDetailsByID(llDetail).Rows(0)("PossesionCategory"))
        ' The group now holds only A's ID, and because names are resolved when read, the renamed
        ' owner appears as "A. S. Pawar".
        Assert.Equal("A. S. Pawar", lobjRead.GetNTExtractOwnerGroupDetailsByID(llGroup).Rows(0)("OwnerIDs"))
        Assert.Equal("REG/6", lobjRead.GetNTExtractAttornyDetailsByID(llPA).Rows(0)("RegNo"))
        Assert.Equal("A. S. Pawar", lobjRead.GetNTExtractAttornyDetailsByID(llPA).Rows(0)("HolderName"))
    End Sub

    <Fact>
    Public Sub PropertyCardIsWrittenAtEachLevelReadBackAndDeleted()
        Dim lobjCard As New NTPropertyCard With {.ProposalID = 902, .CardCount = 1, .CardRemarks = "PRC"}
        Assert.True(lobjCard.Save() > 0)
        Dim llDetail As Long = lobjCard.CreateNTPropertyCardDetails(902, 7, "30", "4", #5/6/2021#, 1, 800, "2", 0, 0, 0, 1)
        Dim llOwner As Long = lobjCard.CreateNTPropertyCardOwnershipDetails(llDetail, 902, "C. More", 1, 800, "1", "1", "", "", "Holder", "", #1/1/1900#, 1)
        lobjCard.CreateNTPropertyCardInformationDetails(llDetail, 902, "P-3", "800", "Class I", 1)
        Dim llGroup As Long = lobjCard.CreateNTPropertyCardOwnerGroupDetails(llDetail, 902, CStr(llOwner), 800, 1)
        Dim llPAGroup As Long = lobjCard.CreateNTPropertyCardAttornyGroupDetails(llDetail, 902, CStr(llOwner), "1", 1, 1)
        Dim llPA As Long = lobjCard.CreateNTPropertyCardAttornyDetails(llDetail, 902, CStr(llPAGroup), "C. More", 800, "REG/9", 1)

        Dim lobjRead As NTPropertyCard = lobjCard.GetNTPropertyCardHeadByID(902)
        Assert.Equal(lobjCard.CardID, lobjRead.CardID)
        Assert.Equal("30", lobjRead.GetNTPropertyCardDetailsByID(plProposalID:=902).Rows(0)("SurveyNo"))
        Assert.Equal("Holder", lobjRead.GetNTPropertyCardOwnershipDetailsByID(llOwner).Rows(0)("OwnerType"))
        ' The plot number comes from the information row written for the same detail and is joined
        ' in by the WithPlotDetails read.
        Assert.Equal("P-3", lobjRead.GetNTPropertyCardDetailsByIDWithPlotDetails(plProposalID:=902).Rows(0)("PlotNo"))
        Assert.Equal("C. More", lobjRead.GetNTPropertyCardOwnerGroupDetailsByID(llGroup).Rows(0)("OwnerIDs"))
        Assert.Equal("C. More", lobjRead.GetNTPropertyCardAttornyDetailsByID(llPA).Rows(0)("HolderName"))
        Assert.Equal(CStr(llOwner), lobjRead.GetNTPropertyCardAttornyGroupDetailsByID(llPAGroup).Rows(0)("OwnerIDs"))

        lobjCard.UpdateNTPropertyCardDetails("31", "4", #5/6/2021#, 1, 800, "2", 0, 0, 0, 1, CardDetailID:=llDetail)
        lobjCard.UpdateNTPropertyCardOwnershipDetails("C. D. More", 1, 800, "1", "1", "", "", "Holder", "", #1/1/1900#, 1, OwnerDetailID:=llOwner)
        lobjCard.UpdateNTPropertyCardInformationDetails("P-4", "800", "Class I", 1, CardDetailID:=llDetail)
        lobjCard.UpdateNTPropertyCardOwnerGroupDetails(CStr(llOwner), 700, 1, GroupDetailID:=llGroup)
        lobjCard.UpdateNTPropertyCardAttornyGroupDetails(CStr(llOwner), "2", 1, 1, GroupDetailID:=llPAGroup)
        lobjCard.UpdateNTPropertyCardAttornyDetails(CStr(llPAGroup), "C. More", 800, "REG/10", 1, AttornyDetailID:=llPA)
        ' As with extracts, the renamed owner appears by name in the owner group, while the
        ' attorney group keeps the owner ID as text.
        Assert.Equal("P-4", lobjRead.GetNTPropertyCardInformationDetailsByID(plCardDetailID:=llDetail).Rows(0)("PlotNo"))
        Assert.Equal("C. D. More", lobjRead.GetNTPropertyCardOwnerGroupDetailsByID(llGroup).Rows(0)("OwnerIDs"))
        Assert.Equal("REG/10", lobjRead.GetNTPropertyCardAttornyDetailsByID(llPA).Rows(0)("RegNo"))
        Assert.Equal("31", lobjRead.GetNTPropertyCardDetailsByID(llDetail).Rows(0)("SurveyNo"))

        ' Given only the proposal ID, DeletePRCByID removes the whole card; a later lookup returns
        ' an object with CardID 0 rather than Nothing.
        Assert.True(lobjCard.DeletePRCByID(902))
        Assert.Equal(0L, lobjCard.GetNTPropertyCardHeadByID(902).CardID)

        ' Deleting a detail card a second time leaves the card count as it is.
        Dim lobjTwice As New NTPropertyCard With {.ProposalID = 909, .CardCount = 3, .CardRemarks = "PRC"}
        lobjTwice.Save()
        lobjTwice.CreateNTPropertyCardDetails(909, 1, "40", "1", #5/6/2021#, 1, 800, "2", 0, 0, 0, 1)
        Dim llSecond As Long = lobjTwice.CreateNTPropertyCardDetails(909, 2, "41", "1", #5/6/2021#, 1, 800, "2", 0, 0, 0, 1)
        lobjTwice.CreateNTPropertyCardDetails(909, 3, "42", "1", #5/6/2021#, 1, 800, "2", 0, 0, 0, 1)
        ' Removing one of three details lowers CardCount from 3 to 2; the return value of the
        ' repeated call is not checked.
        Assert.True(lobjTwice.DeletePRCByID(909, llSecond))
        lobjTwice.DeletePRCByID(909, llSecond)
        Assert.Equal(2, lobjTwice.GetNTPropertyCardHeadByID(909).CardCount)
        Assert.Equal(2, lobjTwice.GetNTPropertyCardDetailsByID(plProposalID:=909).Rows.Count)
    End Sub

    <Fact>
    Public Sub MutationHeadAndLinesAreSavedReadAndUpdated()
        Dim lobjFerfar As New NTFerfar With {.ProposalID = 903, .NoOfFerfar = 2, .FerfarRemarks = "Mutations"}
        lobjFerfar.Save()
        Assert.True(lobjFerfar.FerfarID > 0)
        ' A mutation line takes only its text and is attached to the FerfarID set by the preceding
        ' Save, so Save has to run first.
        Dim llLine As Long = lobjFerfar.CreateNTFerfarDetails("M.E. 112: sale to A. Pawar")
        lobjFerfar.CreateNTFerfarDetails("M.E. 130: heirship")

        ' The positional argument is the proposal ID; the named plFerfarID form below reads by
        ' head ID.
        Dim lobjRead As NTFerfar = lobjFerfar.GetNTFerfarHeadByID(903)
        Assert.Equal(lobjFerfar.FerfarID, lobjRead.FerfarID)
        ' NoOfFerfar comes back as a Long, so the expected value is written 2L to match the type.
        Assert.Equal(2L, lobjRead.NoOfFerfar)
        lobjRead.FerfarRemarks = "Mutations checked"
        ' Saving the copy that was read updates the head it came from, as the read by FerfarID
        ' below confirms.
        lobjRead.Save()
        lobjRead.UpdateNTFerfarDetails(llLine, "M.E. 112: sale to A. S. Pawar")
        Assert.Equal("Mutations checked", lobjFerfar.GetNTFerfarHeadByID(plFerfarID:=lobjFerfar.FerfarID).FerfarRemarks)
        ' Positionally the details read takes the head ID and returns both lines; plFerfarDetailID
        ' narrows it to a single line.
        Assert.Equal(2, lobjFerfar.GetNTFerfarDetailsByID(lobjFerfar.FerfarID).Rows.Count)
        Assert.Equal("M.E. 112: sale to A. S. Pawar", lobjFerfar.GetNTFerfarDetailsByID(plFerfarDetailID:=llLine).Rows(0)("FerfarDetails"))
    End Sub

    <Fact>
    Public Sub TaxClearanceIsIssuedToExtractOwners()
        Dim lobjExtract As NTExtract = NewExtract(904, 1)
        Dim llDetail As Long = AddUtara(lobjExtract, 9, 2, 0, "D. Shinde:1", "E. Shinde:1")
        ' Area division 2 gives one row per owner, so Rows(0) carries only D. Shinde's ID, and
        ' only D. Shinde receives a certificate below.
        Dim lobjOwners As DataTable = New NTTaxClearance().GetOwnersFrom712PRC(904)

        Dim lobjTax As New NTTaxClearance With {.ProposalID = 904, .ExtractID = lobjExtract.ExtractID, .TaxCertificateRemarks = "Paid"}
        lobjTax.Save()
        Assert.True(lobjTax.TaxCertificateID > 0)
        ' Reading the line back by proposal and certificate joins in the UtaraNo of the detail it
        ' was issued against.
        Dim llLine As Long = lobjTax.CreateNTTaxCertificateDetails(llDetail, lobjOwners.Rows(0)("OwnerIDs"), "OUT/1", #4/1/2024#, #3/31/2025#, 1)
        Dim lobjLine As DataRow = lobjTax.GetNTTaxCertificateDetailsByID(904, lobjTax.TaxCertificateID).Rows(0)
        Assert.Equal(9, lobjLine("UtaraNo"))
        ' Doc type 2 is the property-card type seen in the owner test, so a line issued on a 7/12
        ' detail does not appear for it.
        Assert.Equal(0, lobjTax.GetNTTaxCertificateDetailsByID(904, lobjTax.TaxCertificateID, piDocType:=2).Rows.Count)

        ' The update takes the line ID, then the owners, then the detail ID, while Create takes
        ' the detail first.
        lobjTax.UpdateNTTaxCertificateDetails(llLine, lobjOwners.Rows(0)("OwnerIDs"), llDetail, "OUT/2", #4/2/2024#, #3/31/2025#)
        Dim lobjByOwner As DataTable = lobjTax.GetNTTaxCertificateOwnerDetailsByID(plProposalID:=904)
        Assert.Equal(2, lobjByOwner.Rows.Count)
        Assert.Equal("OUT/2", lobjByOwner.Select("OwnerName = 'D. Shinde'")(0)("OutwardNo"))
        ' The owner list covers every owner of the proposal; an owner without a certificate comes
        ' back with an empty outward number and the default outward date checked next.
        Assert.Equal("", lobjByOwner.Select("OwnerName = 'E. Shinde'")(0)("OutwardNo"))
        Assert.Equal(#1/1/1900#, lobjByOwner.Select("OwnerName = 'E. Shinde'")(0)("OutwardDate"))
        lobjTax.TaxCertificateRemarks = "Paid in full"
        lobjTax.Save()
        Assert.Equal("Paid in full", lobjTax.GetNTTaxCertificateHeadByID(904).TaxCertificateRemarks)
    End Sub

    <Fact>
    Public Sub OwnersAreMergedByAreaDivision()
        Dim lobjExtract As NTExtract = NewExtract(905, 3)
        ' Worked through: utara 1 (division 2) gives A and B on separate rows; utara 2 (division
        ' 1, two groups) gives "C,D" once per group; utara 3 (division 3) splits owners by group
        ' into "E,G" and "F"; utara 4 (division 3, zero groups) gives nothing.
        AddUtara(lobjExtract, 1, 2, 0, "A:1", "B:1")
        AddUtara(lobjExtract, 2, 1, 2, "C:1", "D:1")
        AddUtara(lobjExtract, 3, 3, 2, "E:1", "F:2", "G:1")
        AddUtara(lobjExtract, 4, 3, 0, "H:1")
        Dim lobjRows As DataTable = New NTTaxClearance().GetOwnersFrom712PRC(905)
        ' Utaras come back UtaraNo descending: one row per group for division 3, every owner in each group row
        ' for division 1, one row per owner for division 2, none where a grouped division has no groups.
        Assert.Equal({"E,G", "F", "C,D", "C,D", "A", "B"}, lobjRows.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("OwnerNames"))).ToArray())
        ' The ExtractID column holds the utara number as text, not the head's ExtractID.
        Assert.Equal({"3", "3", "2", "2", "1", "1"}, lobjRows.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ExtractID"))).ToArray())
        Assert.Equal(2, lobjRows.Rows(0)("OwnerIDs").ToString().Split(","c).Length)

        Dim lobjCard As New NTPropertyCard With {.ProposalID = 905, .CardCount = 1}
        lobjCard.Save()
        ' Owner count 2, area 800, area division "1" and one group, so owners J and K end up in a
        ' single row.
        Dim llCard As Long = lobjCard.CreateNTPropertyCardDetails(905, 12, "30", "4", #5/6/2021#, 2, 800, "1", 1, 0, 0, 1)
        lobjCard.CreateNTPropertyCardOwnershipDetails(llCard, 905, "J", 0, 400, "1", "1", "", "", "", "", #1/1/1900#, 1)
        lobjCard.CreateNTPropertyCardOwnershipDetails(llCard, 905, "K", 0, 400, "1", "1", "", "", "", "", #1/1/1900#, 1)
        ' A second argument of 2 switches the read to property cards, and the card number then
        ' fills the ExtractID column, as the utara number does for 7/12 rows.
        Dim lobjCardRow As DataRow = New NTTaxClearance().GetOwnersFrom712PRC(905, 2).Rows(0)
        Assert.Equal("J,K", lobjCardRow("OwnerNames"))
        Assert.Equal("12", lobjCardRow("ExtractID"))
        Assert.Equal("2", lobjCardRow("DocType"))
    End Sub

    <Fact>
    Public Sub ExtractDeleteIsBlockedByUlcAndShrinksTheHeadOtherwise()
        Dim lobjExtract As NTExtract = NewExtract(906, 2)
        Dim llFirst As Long = AddUtara(lobjExtract, 1, 2, 0, "A:1")
        Dim llSecond As Long = AddUtara(lobjExtract, 2, 2, 0, "B:1")
        ' This ULC row refers to the first detail, and that reference is what blocks the delete
        ' below.
        Call New NTULCTMC With {.ProposalID = 906, .ExtractDetailID = llFirst, .GroupNo = 1, .OwnerName = "A"}.Create()

        Dim lsMessage As String = ""
        ' The refusal message comes back through lsMessage, and both details stay in place.
        Assert.False(lobjExtract.DeleteExtractByID(906, llFirst, lsMessage))
        Assert.Equal("Can not delete 7/12 Extract ! First Delete ULC Information !", lsMessage)
        Assert.Equal(2, lobjExtract.GetNTExtractDetailsByID(plProposalID:=906).Rows.Count)

        ' Deleting the unreferenced detail lowers UtaraCount from 2 to 1.
        Assert.True(lobjExtract.DeleteExtractByID(906, llSecond, lsMessage))
        Assert.Equal(1, lobjExtract.GetNTExtractHeadByID(906).UtaraCount)
        Assert.Equal(1, lobjExtract.GetNTExtractDetailsByID(plProposalID:=906).Rows.Count)

        Call New NTULCTMC().DeleteULCByID(906)
        ' With the ULC rows of proposal 906 gone, the last detail can be deleted, and the head
        ' goes with it, so the lookup returns ExtractID 0.
        Assert.True(lobjExtract.DeleteExtractByID(906, llFirst, lsMessage))
        Assert.Equal(0L, lobjExtract.GetNTExtractHeadByID(906).ExtractID)

        ' Deleting a detail a second time leaves the head's count as it is.
        Dim lobjTwice As NTExtract = NewExtract(908, 3)
        AddUtara(lobjTwice, 1, 2, 0, "A:1")
        Dim llTwice As Long = AddUtara(lobjTwice, 2, 2, 0, "B:1")
        AddUtara(lobjTwice, 3, 2, 0, "C:1")
        Assert.True(lobjTwice.DeleteExtractByID(908, llTwice, lsMessage))
        lobjTwice.DeleteExtractByID(908, llTwice, lsMessage)
        Assert.Equal(2, lobjTwice.GetNTExtractHeadByID(908).UtaraCount)
        Assert.Equal(2, lobjTwice.GetNTExtractDetailsByID(plProposalID:=908).Rows.Count)
    End Sub

    <Fact>
    Public Sub PlotExtractIsSavedWithItsPlotsLoadedAndDeleted()
        ' Details added to objPlotExtractDetails before Save are written with the head and linked
        ' to the new PlotExtactID, which GetPlotID uses later.
        Dim lobjHead As New NT_PlotExtractHead With {.ProposalID = 907, .ExtractType = NT_PlotExtractHead.enExtractType.A712Extract, .NoOfPlot = 2, .NoOfExtract = 3}
        lobjHead.objPlotExtractDetails.Add(New NT_PlotExtractDetails With {.PlotDesc = "Plot A", .NoOfExtract = 1, .OwnerName = "A. Pawar"})
        lobjHead.objPlotExtractDetails.Add(New NT_PlotExtractDetails With {.PlotDesc = "Plot B", .NoOfExtract = 2, .OwnerName = "B. Pawar"})
        lobjHead.Save()
        Assert.True(lobjHead.PlotExtactID > 0)

        Dim lobjRead As New NT_PlotExtractHead
        ' BothExtractType loads the plots whatever their type, and the head's NoOfExtract is read
        ' back as 3.
        lobjRead.GetPlotExtract(907, NT_PlotExtractHead.enExtractType.BothExtractType)
        Assert.Equal(2, lobjRead.objPlotExtractDetails.Count)
        Assert.Equal(3, lobjRead.NoOfExtract)
        Dim lobjPlot As New NT_PlotExtractDetails
        lobjPlot.GetPlotID(lobjHead.PlotExtactID, "Plot B")
        ' The plot reports the head's extract type even though none was set on the detail itself.
        Assert.Equal(NT_PlotExtractHead.enExtractType.A712Extract, lobjPlot.ExtractType)
        ' iCount comes back as a Long, hence the expected value 2L.
        Assert.Equal(2L, lobjPlot.GetExtractCount(lobjHead.PlotExtactID).Rows(0)("iCount"))
        ' The argument is an ID list written as text; the extra 0 matches no head, so only this
        ' head's two plots are returned.
        Assert.Equal(2, lobjPlot.GetExtractDetailsByExtId(" " & lobjHead.PlotExtactID & ", 0").Rows.Count)

        Dim lobjExtract As NTExtract = NewExtract(907, 1)
        ' The trailing argument links the 7/12 detail to the plot, and the plot read then returns
        ' the plot description alongside it.
        lobjExtract.CreateNTExtractDetails(907, 1, "14", "1", #1/10/2020#, "Class I", 1, 450, "2", 0, 0, 0, 1, CInt(lobjPlot.PlotID))
        Assert.Equal("Plot B", lobjExtract.GetNTExtractWithPlotDetails(907).Rows(0)("PlotDesc"))
        Dim lobjCard As New NTPropertyCard With {.ProposalID = 907, .CardCount = 1}
        lobjCard.Save()
        lobjCard.CreateNTPropertyCardDetails(907, 3, "30", "4", #5/6/2021#, 1, 350, "2", 0, 0, 0, 1, CInt(lobjPlot.PlotID))
        ' The card detail's area of 350 comes back through the plot join and is converted to
        ' Double for the comparison.
        Assert.Equal(350.0, CDbl(lobjCard.GetPRCardWithPlotDetails(907, lobjPlot.PlotID).Rows(0)("Area")))

        lobjPlot.PlotDesc = "Plot B-1"
        ' Outside any transaction the update is stored, as the fresh object below reads "Plot
        ' B-1".
        lobjPlot.Update()
        Dim lobjCheck As New NT_PlotExtractDetails
        lobjCheck.GetPlotExtractDetails(lobjPlot.PlotID)
        Assert.Equal("Plot B-1", lobjCheck.PlotDesc)
        ' Inside a caller's transaction the update is the caller's to commit or undo.
        Dim lbOuter As Boolean = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
        lobjPlot.PlotDesc = "Plot B-2"
        lobjPlot.Update()
        ' RollBackTrans takes the flag returned by BeginTrans and the same data source name, so
        ' the update to "Plot B-2" is undone.
        RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbOuter, "TCDataSource")
        lobjCheck.GetPlotExtractDetails(lobjPlot.PlotID)
        Assert.Equal("Plot B-1", lobjCheck.PlotDesc)
        ' The plot is deleted by its ID before the head is deleted by proposal ID, after which
        ' GetPlotExtract finds no plots for proposal 907.
        Assert.True(lobjCheck.DeletePlotExtractDetail(CInt(lobjPlot.PlotID)))
        Assert.True(lobjHead.DeletePlotExtractByID(907))
        Dim lobjGone As New NT_PlotExtractHead
        lobjGone.GetPlotExtract(907, NT_PlotExtractHead.enExtractType.A712Extract)
        Assert.Equal(0, lobjGone.objPlotExtractDetails.Count)
    End Sub

End Class
