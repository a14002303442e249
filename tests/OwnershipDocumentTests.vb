Imports Xunit

''' <summary>
''' The ownership documents, planning opinions, orders and letters of a proposal, each saved, loaded
''' back, changed and saved again through the library's classes against the database stand-in; the
''' demarcation and development-zone forms with their detail lines.
''' </summary>
Public Class OwnershipDocumentTests

    ''' <summary>
    ''' xUnit builds a fresh instance of the class for every test, so this call runs before each
    ''' one. It names the tables of the documents below, including the detail tables
    ''' NT_DemarcationDetails and NT_DevelopmentZoneDetails, so each test's counts and lookups are
    ''' expected to see only the rows that test writes.
    ''' </summary>
    Public Sub New()
        Empty("NT_SocietyNOC", "NT_TenementNOC", "NT_TitleSearchReport", "NT_TPOpinion", "NT_DPOpinion", "NT_NAOrder",
              "NT_MAHADALeaseDeed", "NT_CharityRegistration", "NT_BForm", "NT_AuthorityLetter", "NT_AllotmentLetterSociety",
              "NT_LandAquisition", "NT_DemarcationHead", "NT_DemarcationDetails", "NT_DevelopmentZoneHead",
              "NT_DevelopmentZoneDetails", "NT_DevelopmentLayout", "NT_DevelopmentAgreement", "NT_PlotSubdivision",
              "NT_PlotAmalgamation")
    End Sub

    <Fact>
    Public Sub SocietyNOCIsSavedLoadedAndUpdated()
        ' The asserts check the field set in the change step and also NOCGivenTo, TotalArea and
        ' ChallanDate from the first object, so the object RoundTrip answers is expected to hold
        ' both. The lambda loads by proposal id 801, the same id the new object was given.
        Dim lobjNOC As NTSocietyNOC = RoundTrip(New NTSocietyNOC With {.ProposalID = 801, .SocietyName = "Shanti CHS", .SocietyNOCDate = #5/1/2024#,
                                                .NOCGivenTo = "Developer", .NOCFeeAmount = 2500, .TotalArea = 812.25, .ChallanDate = #4/28/2024#},
            Function() New NTSocietyNOC().GetNTSocietyNOCByID(801), Sub(o) o.ConditionsInNOC = "No extra floor")
        Assert.Equal("No extra floor", lobjNOC.ConditionsInNOC)
        Assert.Equal("Developer", lobjNOC.NOCGivenTo)
        Assert.Equal(812.25, lobjNOC.TotalArea)
        Assert.Equal(#4/28/2024#, lobjNOC.ChallanDate)
    End Sub

    <Fact>
    Public Sub TenementNOCIsSavedLoadedAndUpdated()
        ' The flag is set only in the change step, so reading 1 back shows the second save reached
        ' the stored row, while TenementNOCDate comes through from the first save.
        Dim lobjNOC As NTTenementNOC = RoundTrip(New NTTenementNOC With {.ProposalID = 802, .TenementNOCDate = #5/2/2024#},
            Function() New NTTenementNOC().GetNTTenementNOCByID(802), Sub(o) o.IsNOCGivenForAllTenements = 1)
        Assert.Equal(CByte(1), lobjNOC.IsNOCGivenForAllTenements)
        Assert.Equal(#5/2/2024#, lobjNOC.TenementNOCDate)
    End Sub

    <Fact>
    Public Sub TitleSearchReportIsSavedLoadedAndUpdated()
        ' The loader here is GetNTReportByID rather than a name built from the class, and
        ' AdvLastName from the first save must survive the update of SearchReceiptNo.
        Dim lobjReport As NTTitleSearch = RoundTrip(New NTTitleSearch With {.ProposalID = 803, .AdvFirstName = "Asha", .AdvLastName = "Kulkarni", .ReportDate = #3/3/2024#},
            Function() New NTTitleSearch().GetNTReportByID(803), Sub(o) o.SearchReceiptNo = "R-77")
        Assert.Equal("R-77", lobjReport.SearchReceiptNo)
        Assert.Equal("Kulkarni", lobjReport.AdvLastName)
    End Sub

    <Fact>
    Public Sub TownPlanningOpinionIsSavedLoadedAndUpdated()
        ' FinalPlotNo and TPOpinionDate come from the first save, and IsBetterMentChg from the
        ' change step. Both sets must be present on the loaded object.
        Dim lobjOpinion As NTTPOpinion = RoundTrip(New NTTPOpinion With {.ProposalID = 804, .OutwardNo = "TP/1", .TPOpinionDate = #2/2/2024#, .FinalPlotNo = "FP 12"},
            Function() New NTTPOpinion().GetNTTPOpinionByID(804), Sub(o) o.IsBetterMentChg = 1)
        Assert.Equal(CByte(1), lobjOpinion.IsBetterMentChg)
        Assert.Equal("FP 12", lobjOpinion.FinalPlotNo)
        Assert.Equal(#2/2/2024#, lobjOpinion.TPOpinionDate)
    End Sub

    <Fact>
    Public Sub DevelopmentPlanOpinionIsSavedLoadedUpdatedAndDeleted()
        ' Beyond the round trip, this document is deleted and then looked up again by its proposal
        ' id.
        Dim lobjOpinion As NTDPOpinion = RoundTrip(New NTDPOpinion With {.ProposalID = 805, .OutWardNo = "DP/1", .DPopnoinDate = #1/5/2024#, .Zone = "R1",
                                                   .DPRoadWidth = "18", .SanctionDate = #12/1/2023#, .IsRevisedLayout = 1},
            Function() New NTDPOpinion().GetNTDPOpinionByID(805), Sub(o) o.IsDevZonigMap = 1)
        Assert.Equal(1, lobjOpinion.IsDevZonigMap)
        Assert.Equal("18", lobjOpinion.DPRoadWidth)
        Assert.Equal(1, lobjOpinion.IsRevisedLayout)
        lobjOpinion.Delete()
        ' The lookup after Delete is read straight through .DPOpinoinID. The loader is therefore
        ' expected to answer an object whose key is 0 when proposal 805 has no row, not Nothing.
        Assert.Equal(0L, New NTDPOpinion().GetNTDPOpinionByID(805).DPOpinoinID)
    End Sub

    <Fact>
    Public Sub NAOrderIsSavedLoadedAndUpdated()
        ' ResiArea is set from the integer literal 600 and compared with 600.0. LandArea 1000.5
        ' checks that the fraction is kept.
        Dim lobjOrder As NTNAOrder = RoundTrip(New NTNAOrder With {.ProposalID = 806, .NAOrderNO = "NA/9", .NAOrderDate = #6/6/2023#, .LandArea = 1000.5},
            Function() New NTNAOrder().GetNAOrderByID(806), Sub(o) o.ResiArea = 600)
        Assert.Equal(600.0, lobjOrder.ResiArea)
        Assert.Equal("NA/9", lobjOrder.NAOrderNO)
        Assert.Equal(1000.5, lobjOrder.LandArea)
    End Sub

    <Fact>
    Public Sub MhadaLeaseDeedIsSavedLoadedAndUpdated()
        ' A lease end in 2090 must come back unchanged through both saves.
        Dim lobjDeed As NTMAHADALeaseDeed = RoundTrip(New NTMAHADALeaseDeed With {.ProposalID = 807, .LeaseEndDate = #3/31/2090#},
            Function() New NTMAHADALeaseDeed().GetNTMAHADALeaseDeedByID(807), Sub(o) o.MahadaRemark = "99 years")
        Assert.Equal("99 years", lobjDeed.MahadaRemark)
        Assert.Equal(#3/31/2090#, lobjDeed.LeaseEndDate)
    End Sub

    <Fact>
    Public Sub CharityRegistrationIsSavedLoadedAndUpdated()
        Dim lobjReg As NTCharityRegistration = RoundTrip(New NTCharityRegistration With {.ProposalID = 808, .TrustRegistrationNo = "T-55", .CharityRegistrationDate = #7/7/2001#},
            Function() New NTCharityRegistration().GetNTCharityRegistrationByID(808), Sub(o) o.ExtraFSIDemand = 1)
        Assert.Equal(CByte(1), lobjReg.ExtraFSIDemand)
        Assert.Equal("T-55", lobjReg.TrustRegistrationNo)
        Assert.Equal(#7/7/2001#, lobjReg.CharityRegistrationDate)
    End Sub

    <Fact>
    Public Sub BFormIsSavedLoadedAndUpdated()
        ' The form carries an AAIUniqueID so that the lookups further down can be narrowed by it.
        Dim lobjForm As NTBform = RoundTrip(New NTBform With {.ProposalID = 809, .OutWordNo = "B/1", .BFormDate = #8/8/2024#, .FinalPlotArea = 450.75,
                                            .AAIUniqueID = "AAI-1", .AppliedOn = #8/1/2024#},
            Function() New NTBform().GetNTBFormByID(809), Sub(o) o.TownPlanScheme = "TPS 3")
        Assert.Equal("TPS 3", lobjForm.TownPlanScheme)
        Assert.Equal(450.75, lobjForm.FinalPlotArea)
        ' Neither the new object nor the change step sets IsBetterMentReq, yet it is expected to
        ' read back as 2.
        Assert.Equal(2, lobjForm.IsBetterMentReq)
        Assert.Equal(#8/1/2024#, lobjForm.AppliedOn)
        ' psAAIUniqueID narrows the lookup within proposal 809. "AAI-1" finds the same row as the
        ' plain lookup, and "AAI-2" answers an object with BFormID 0.
        Assert.Equal(lobjForm.BFormID, New NTBform().GetNTBFormByID(809, psAAIUniqueID:="AAI-1").BFormID)
        Assert.Equal(0L, New NTBform().GetNTBFormByID(809, psAAIUniqueID:="AAI-2").BFormID)
    End Sub

    <Fact>
    Public Sub AuthorityLetterIsSavedLoadedUpdatedAndListed()
        ' The letter is read back three ways: by proposal id through RoundTrip, as a listing by
        ' proposal, and by its own key.
        Dim lobjLetter As NTAuthorityLetter = RoundTrip(New NTAuthorityLetter With {.ProposalID = 810, .ArchitectID = 12, .LetterGivenBy = "Owner", .AuthorityLetterDate = #9/9/2024#},
            Function() New NTAuthorityLetter().GetNTAuthorityLetterByID(810), Sub(o) o.IsStampProper = 1)
        Assert.Equal(CByte(1), lobjLetter.IsStampProper)
        Assert.Equal(12L, lobjLetter.ArchitectID)
        ' A single listed row after RoundTrip's two saves shows the second save updated the row
        ' instead of adding another.
        Assert.Equal(1, lobjLetter.GetAuthorityLetterByProposalID(810).Tables(0).Rows.Count)
        Dim lobjById As New NTAuthorityLetter
        ' GetMyDetaiByID fills the instance it is called on from the letter's key, not from the
        ' proposal id.
        lobjById.GetMyDetaiByID(lobjLetter.AuthorityLetterID)
        Assert.Equal("Owner", lobjById.LetterGivenBy)
    End Sub

    <Fact>
    Public Sub AllotmentLetterIsSavedLoadedAndUpdated()
        Dim lobjLetter As NTAllotmentLetter = RoundTrip(New NTAllotmentLetter With {.ProposalID = 811, .NameOfSociety = "Shanti CHS", .AllotmentArea = "120 sq m", .AllotmentDate = #1/1/2020#},
            Function() New NTAllotmentLetter().GetNTAllotmentLetterByID(811), Sub(o) o.PersonToAllot = "R. Patil")
        Assert.Equal("R. Patil", lobjLetter.PersonToAllot)
        Assert.Equal("120 sq m", lobjLetter.AllotmentArea)
    End Sub

    <Fact>
    Public Sub LandAcquisitionIsSavedLoadedAndUpdated()
        ' The land acquisition is later looked up by NodeId and by proposal, so NodeId 3 and
        ' CommencementDate are set here to be checked through those other loaders.
        Dim lobjLand As NTLandAquisition = RoundTrip(New NTLandAquisition With {.ProposalID = 812, .OutwardNo = "LA/1", .AquisitionDate = #4/4/2019#,
                                                     .AquiredArea = 75.5, .NodeId = 3, .BuildingHtWithWST = 21.5, .CommencementDate = #5/5/2024#},
            Function() New NTLandAquisition().GetNTLandAquisitionByID(812), Sub(o) o.RoadWideningMap = 1)
        Assert.Equal(CByte(1), lobjLand.RoadWideningMap)
        Assert.Equal(75.5, lobjLand.AquiredArea)
        Assert.Equal(21.5, lobjLand.BuildingHtWithWST)
        Dim lobjByNode As New NTLandAquisition
        ' The node id is passed as the text "3" and must match the numeric NodeId 3 saved above.
        ' These calls are used for their effect on the instance they are called on.
        lobjByNode.GetNTLandAquisitionByPropNodeID("3")
        Assert.Equal("LA/1", lobjByNode.OutwardNo)
        Dim lobjByProposal As New NTLandAquisition
        lobjByProposal.GetNTLandAquisitionByPropID(812)
        Assert.Equal(#5/5/2024#, lobjByProposal.CommencementDate)
    End Sub

    <Fact>
    Public Sub DemarcationHeadAndDetailLinesAreSavedListedAndUpdated()
        ' The head must already be saved by RoundTrip, because its detail lines are created
        ' through it and listed by its DemarcationID.
        Dim lobjHead As NTDemarcation = RoundTrip(New NTDemarcation With {.ProposalID = 813, .NoOfDemarcations = 2, .SubmissionDate = #2/1/2024#},
            Function() New NTDemarcation().GetNTDemarcationHeadByID(813), Sub(o) o.DemarcationRemarks = "Both measured")
        Assert.Equal("Both measured", lobjHead.DemarcationRemarks)
        ' CreateNTDemarcationDetails answers the new line's key. The first key is kept so that
        ' this line can be changed and read back on its own.
        Dim llLine As Long = lobjHead.CreateNTDemarcationDetails("M-1", #1/15/2024#)
        lobjHead.CreateNTDemarcationDetails("M-2", #1/16/2024#)
        lobjHead.UpdateNTDemarcationDetails(llLine, "M-1A", #1/17/2024#)
        ' Passing the line key narrows the read to that one line, so Rows(0) is the updated M-1A
        ' line. Without the key, as in the last assert, both lines M-1A and M-2 come back.
        Dim lobjLines As DataTable = lobjHead.GetNTDemarcationDetailsByID(lobjHead.DemarcationID, llLine)
        Assert.Equal("M-1A", lobjLines.Rows(0)("MeasurementRegNo"))
        Assert.Equal(#1/17/2024#, lobjLines.Rows(0)("MeasurementDate"))
        Assert.Equal(2, lobjHead.GetNTDemarcationDetailsByID(lobjHead.DemarcationID).Rows.Count)
    End Sub

    <Fact>
    Public Sub DevelopmentZoneHeadAndDetailLinesAreSavedListedAndUpdated()
        ' The head is created with nothing but its proposal id, and the remarks are added in the
        ' change step.
        Dim lobjHead As NTDevelopmentZone = RoundTrip(New NTDevelopmentZone With {.ProposalID = 814},
            Function() New NTDevelopmentZone().GetNTDevelopmentZoneHeadByID(814), Sub(o) o.ZoneMapRemarks = "Residential zone")
        Assert.Equal("Residential zone", lobjHead.ZoneMapRemarks)
        ' The third argument lands in the RoundTripWideningEffect column, as the asserts below
        ' show: it is 0 at creation and 1 after the update.
        Dim llLine As Long = lobjHead.CreateNTDevelopmentZoneDetails("Z/1", #3/1/2024#, 0, "R1", "Map 4")
        lobjHead.UpdateNTDevelopmentZoneDetails(llLine, "Z/2", #3/2/2024#, 1, "R1", "Map 4")
        Dim lobjLines As DataTable = lobjHead.GetNTDevelopmentZoneDetailsByID(lobjHead.ZoneMapID)
        ' One row after a create and an update shows the update changed the line in place rather
        ' than adding a second one.
        Assert.Equal(1, lobjLines.Rows.Count)
        Assert.Equal("Z/2", lobjLines.Rows(0)("OutwardNo"))
        Assert.Equal(1, CInt(lobjLines.Rows(0)("RoadWideningEffect")))
    End Sub

    <Fact>
    Public Sub DevelopmentLayoutIsSavedLoadedAndUpdated()
        Dim lobjLayout As NTDevelopmentLayout = RoundTrip(New NTDevelopmentLayout With {.ProposalID = 815, .OutwardNo = "L/1", .DevLayoutDate = #6/1/2022#},
            Function() New NTDevelopmentLayout().GetNTDevLayoutByID(815), Sub(o) o.DevLayoutRemarks = "Sanctioned")
        Assert.Equal("Sanctioned", lobjLayout.DevLayoutRemarks)
        Assert.Equal(#6/1/2022#, lobjLayout.DevLayoutDate)
    End Sub

    <Fact>
    Public Sub DevelopmentAgreementIsSavedLoadedAndUpdated()
        ' ProposalID is compared with 816L, so the loaded object is expected to keep the proposal
        ' id it was looked up by.
        Dim lobjAgreement As NTDevelopmentAgreement = RoundTrip(New NTDevelopmentAgreement With {.ProposalID = 816, .NameOfDeveloper = "Sai Builders", .AreaMentioned = 990.5},
            Function() New NTDevelopmentAgreement().GetNTDevelopmentAgreementByID(816), Sub(o) o.IsAgrreementReg = 1)
        Assert.Equal(1, lobjAgreement.IsAgrreementReg)
        Assert.Equal(990.5, lobjAgreement.AreaMentioned)
        Assert.Equal(816L, lobjAgreement.ProposalID)
    End Sub

    <Fact>
    Public Sub PlotSubdivisionIsSavedLoadedAndUpdated()
        Dim lobjPlot As NTPlotSubdivision = RoundTrip(New NTPlotSubdivision With {.ProposalID = 817, .OutwardNo = "S/1", .PlotArea = 300.5, .PlotSubdivisionDate = #7/1/2021#},
            Function() New NTPlotSubdivision().GetNTPlotSubdivisionByID(817), Sub(o) o.PlotSubdivisionRemarks = "Two plots")
        Assert.Equal("Two plots", lobjPlot.PlotSubdivisionRemarks)
        Assert.Equal(300.5, lobjPlot.PlotArea)
    End Sub

    <Fact>
    Public Sub PlotAmalgamationIsSavedLoadedAndUpdated()
        ' PlotAmalgamationDate set at creation must survive the change step, which touches only
        ' the remarks.
        Dim lobjPlot As NTPlotAmalgamation = RoundTrip(New NTPlotAmalgamation With {.ProposalID = 818, .OutwardNo = "AM/1", .PlotArea = 600, .PlotAmalgamationDate = #7/2/2021#},
            Function() New NTPlotAmalgamation().GetNTPlotAmalgamationByID(818), Sub(o) o.PlotAmalgamationRemarks = "One plot")
        Assert.Equal("One plot", lobjPlot.PlotAmalgamationRemarks)
        Assert.Equal(#7/2/2021#, lobjPlot.PlotAmalgamationDate)
    End Sub

    <Fact>
    Public Sub SaveOnAnUnknownDataSourceLeavesTheKeyAtZero()
        ' No RoundTrip here. Save is called with the name of a data source that does not exist.
        Dim lobjForm As New NTBform With {.ProposalID = 819, .OutWordNo = "B/9"}
        ' A save against an unknown source is expected to answer 0 and leave BFormID at 0.
        Assert.Equal(0L, CLng(lobjForm.Save("NoSuchSource")))
        Assert.Equal(0L, lobjForm.BFormID)
        ' A lookup on the default source finds no row for 819 and answers an object with key 0.
        ' The same lookup on the unknown source answers Nothing instead.
        Assert.Equal(0L, New NTBform().GetNTBFormByID(819).BFormID)
        Assert.Null(New NTBform().GetNTBFormByID(819, psDataSource:="NoSuchSource"))
    End Sub

    <Fact>
    Public Sub LandAcquisitionLoadersAnswerTheLoadedObject()
        ' Proposal 815 is also used by the development layout test, but that test writes to a
        ' different table. This object is saved once, without RoundTrip.
        Dim lobjLand As New NTLandAquisition With {.ProposalID = 815, .OutwardNo = "LA/2", .NodeId = 4}
        lobjLand.Save()
        ' Unlike the land-acquisition test above, which used these loaders for their effect on the
        ' instance, here their return values are read directly. Both loaders are therefore
        ' expected to answer the object they filled.
        Assert.Equal("LA/2", New NTLandAquisition().GetNTLandAquisitionByPropID(815).OutwardNo)
        Assert.Equal("LA/2", New NTLandAquisition().GetNTLandAquisitionByPropNodeID("4").OutwardNo)
    End Sub

End Class
