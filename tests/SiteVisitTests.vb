Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' Site visits, their checklists, site progress, surveys and inspection records, run through the
''' library's classes against the database stand-in.
''' </summary>
Public Class SiteVisitTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so this runs before every test and
    ''' empties each table the tests write to, so ids and row counts start from nothing. The master
    ''' checklist is trimmed rather than emptied because its own rows are read as fixed data: 18
    ''' items for main type 1, type 1, and 6 for type 3.
    ''' </summary>
    Public Sub New()
        Empty("B_ProjectSiteVisits", "BP_SiteVisitCheckList", "NT_Document_CheckList", "B_SiteProgress",
              "B_SiteProgressLibrary", "Person", "Designation", "BP_SiteSurveyReport", "BP_SubSiteSurveyReport",
              "B_FireSurveyDetails", "BPTMC_MAForm", "ELLANO_TemplateProposals", "B_TitleSurvey", "B_TitleSurveyDetails")
        ' Checklist items of the master that the tests add themselves (the master's own rows stay).
        clsDataAccessFunctions.DeleteData("DELETE FROM BPMST_SiteVisitCheckList WHERE CheckListID >= 900", "TCDataSource")
    End Sub

    ''' <summary>
    ''' Gives back a person id that can serve as a visit's VisitedBy or a progress record's
    ''' AttachBy. The designation must exist before the person is linked to it, hence insert,
    ''' insert, update in that order. Lists that join Person to Designation then show "Sub
    ''' Engineer".
    ''' </summary>
    Private Shared Function AddInspector(ByVal psName As String) As Integer
        ' The RETURNING clause is what makes Run hand back the new key, which the update below
        ' needs.
        Dim liDesignation As Integer = Run("INSERT INTO Designation (DesignationName) VALUES (@p0) RETURNING DesignationID", "Sub Engineer")
        Dim liPerson As Integer = Run("INSERT INTO Person (Name) VALUES (@p0) RETURNING PersonId", psName)
        Run("UPDATE Person SET DesignID = @p0 WHERE PersonId = @p1", liDesignation, liPerson)
        Return liPerson
    End Function

    <Fact>
    Public Sub ProjectSiteVisitIsScheduledReadListedAndDeleted()
        ' The "$" in the name is deliberate. GetDetailsById returns it unchanged in SIName, while
        ' GetSiteInspectionList shows it as "Site Inspector", so the two read paths format the
        ' name differently.
        Dim liInspector As Integer = AddInspector("Site$Inspector")
        Assert.Equal(1, B_ProjectSiteVisits.GetMaxSiteVisitNo(501))
        Dim lobjVisit As New B_ProjectSiteVisits With {.ProposalID = 501, .ActionId = 7, .DueDate = #3/15/2024#, .VisitedOn = #3/16/2024#,
            .Status = B_ProjectSiteVisits.enStatus.NewSiteVisit, .VisitedBy = liInspector, .Remarks = "Plinth visit",
            .SiteVisitNumber = 1, .Category = B_ProjectSiteVisits.enCategory.Plinth}
        ' Save returns the new row's id. A positive value is the only sign of success checked
        ' here.
        Dim liFirst As Integer = lobjVisit.Save()
        Assert.True(liFirst > 0)

        Dim lobjRead As New B_ProjectSiteVisits
        lobjRead.GetDetailsById(liFirst)
        Assert.Equal(501, lobjRead.ProposalID)
        Assert.Equal("Site$Inspector", lobjRead.SIName)
        Assert.Equal(#3/15/2024#, lobjRead.DueDate)
        Assert.Equal(B_ProjectSiteVisits.enCategory.Plinth, lobjRead.Category)
        ' No new visit for this action: ProposalID becomes 0, so a caller sees that none was found.
        Dim lobjNone As New B_ProjectSiteVisits
        ' Loading the first visit before the miss shows that the miss overwrites ProposalID,
        ' rather than leaving the earlier 501 in place.
        lobjNone.GetDetailsById(liFirst)
        lobjNone.GetDetailsById(501, 99)
        Assert.Equal(0, lobjNone.ProposalID)
        lobjRead.Remarks = "Plinth visit, done"
        ' Update writes the loaded object back as a whole. The re-read confirms that VisitedBy
        ' survived, since SIName still resolves to the inspector.
        lobjRead.Update()
        lobjRead.GetDetailsById(liFirst)
        Assert.Equal("Plinth visit, done", lobjRead.Remarks)
        Assert.Equal("Site$Inspector", lobjRead.SIName)

        ' A new visit for the same proposal and action cancels the earlier one.
        lobjVisit.SiteVisitNumber = 2
        ' Saving the same object again inserts a second row with its own id rather than updating
        ' the first. GetMaxSiteVisitId below must return this new id.
        Dim liSecond As Integer = lobjVisit.Save()
        lobjRead.GetDetailsById(liFirst)
        Assert.Equal(B_ProjectSiteVisits.enStatus.Cancelled, lobjRead.Status)
        Assert.Equal(2, B_ProjectSiteVisits.GetMaxSiteVisitNo(501))
        ' Unlike the shared GetMaxSiteVisitNo, this is an instance call and yields a row id, not a
        ' visit number.
        Assert.Equal(liSecond, lobjVisit.GetMaxSiteVisitId(501))

        ' Both visits are listed, the cancelled one included. Each row carries the inspector's
        ' name with the "$" shown as a space, and the joined designation.
        Dim lobjList As DataTable = lobjVisit.GetSiteInspectionList(501)
        Assert.Equal(2, lobjList.Rows.Count)
        Assert.Equal("Site Inspector", lobjList.Rows(0)("Name"))
        Assert.Equal("Sub Engineer", lobjList.Rows(0)("DesignationName"))
        ' The result is a DataSet, hence Tables(0). Filtering on NewSiteVisit leaves only the
        ' second visit, because the first is now Cancelled.
        Dim lobjNew As DataTable = lobjVisit.GetDetailsByProposalId(501, B_ProjectSiteVisits.enStatus.NewSiteVisit).Tables(0)
        Assert.Equal(liSecond, lobjNew.Rows(0)("ID"))
        Assert.Equal(1, lobjNew.Rows.Count)

        ' All visits of the proposal go, whatever their status, so the unfiltered read comes back
        ' empty.
        lobjVisit.DeleteByProposalID(501)
        Assert.Equal(0, lobjVisit.GetDetailsByProposalId(501).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub SiteVisitMasterListsTheChecklistOfAType()
        ' Main type 1, type 1 gives 18 items, ordered so that CheckListID 1 comes first. Passing
        ' piOrgId 5 leaves the count at 18, and type 3 gives 6.
        Dim lobjList As DataTable = New BP_SiteVisitMaster().fillSiteVisitCheckList(1, 1, piOrgId:=5)
        Assert.Equal(18, lobjList.Rows.Count)
        Assert.Equal(1, lobjList.Rows(0)("CheckListID"))
        Assert.Equal(6, New BP_SiteVisitMaster().fillSiteVisitCheckList(1, 3).Rows.Count)
    End Sub

    <Fact>
    Public Sub SiteVisitChecklistAnswersAreSavedReadUpdatedAndDeleted()
        Dim lobjDetails As New BP_SiteVisitDetails
        ' Every item of the type 1 list is answered for visit 701. Only the water-course item gets
        ' 1 and all others get 0, each with a remark "item N". The assertions below rely on
        ' exactly this split.
        For Each lobjItem As DataRow In New BP_SiteVisitMaster().fillSiteVisitCheckList(1, 1).Rows
            Dim liItem As Integer = lobjItem("CheckListID")
            lobjDetails.SaveSitevistCheckList(701, liItem, If(liItem = BP_SiteVisitDetails.SiteVisiteCheckList.IsAnyWaterCoursePresent, 1, 0), "item " & liItem)
        Next

        Dim lobjAnswers As DataTable = lobjDetails.getSiteVistCheckList(701)
        Assert.Equal(18, lobjAnswers.Rows.Count)
        Assert.Equal(18, lobjAnswers.Rows(0)("SiteVisitID"))
        Assert.Equal("Has any care been taken", lobjAnswers.Rows(0)("Description"))
        ' CInt makes the comparison independent of the numeric type the ParentID column comes back
        ' as.
        Assert.Equal(0, CInt(lobjAnswers.Rows(0)("ParentID")))
        Assert.Equal(18, lobjDetails.getSiteVistCheckListReport(701, piType:=1).Rows.Count)
        ' This overload returns a Boolean: True for the water-course item answered 1, False for
        ' the insanitation item answered 0.
        Assert.True(lobjDetails.getSiteVistCheckList(701, BP_SiteVisitDetails.SiteVisiteCheckList.IsAnyWaterCoursePresent))
        Assert.False(lobjDetails.getSiteVistCheckList(701, BP_SiteVisitDetails.SiteVisiteCheckList.IsSiteInInsanitation))
        Assert.Equal(1, lobjDetails.GetMaxSiteVisitNo(701))

        ' Updating one item changes both its answer and its remark. The single-row read and the
        ' Boolean read both reflect the change.
        lobjDetails.updateSiteVisitCheckList(701, BP_SiteVisitDetails.SiteVisiteCheckList.IsSiteInInsanitation, 1, "garbage on site")
        Dim lobjItemRow As DataTable = lobjDetails.getSiteVistCheckListEnum(701, BP_SiteVisitDetails.SiteVisiteCheckList.IsSiteInInsanitation)
        Assert.Equal("garbage on site", lobjItemRow.Rows(0)("Remarks"))
        Assert.True(lobjDetails.getSiteVistCheckList(701, BP_SiteVisitDetails.SiteVisiteCheckList.IsSiteInInsanitation))

        ' Removing one item's answer leaves 17 of the 18. DeleteByProposalID with main type 1 and
        ' type 1 then removes the rest.
        lobjDetails.DeleteBySiteVisitID(701, BP_SiteVisitDetails.SiteVisiteCheckList.IsSiteInInsanitation)
        Assert.Equal(17, lobjDetails.getSiteVistCheckList(701).Rows.Count)
        lobjDetails.DeleteByProposalID(701, 1, 1)
        Assert.Equal(0, lobjDetails.getSiteVistCheckList(701).Rows.Count)
    End Sub

    <Fact>
    Public Sub ConditionalDocumentListsFollowTheAnswers()
        ' Type 9 items name one document each; type 8 items name a document per answer ("answer$document#...").
        Run("INSERT INTO BPMST_SiteVisitCheckList (CheckListID, MainType, Type, SortID, DocumentId) VALUES (@p0, 1, 9, @p0, @p1)", 901, "11")
        ' Items numbered 900 and up are what the constructor deletes from the master, so these
        ' rows do not outlive the test. @p0 fills both CheckListID and SortID.
        Run("INSERT INTO BPMST_SiteVisitCheckList (CheckListID, MainType, Type, SortID, DocumentId) VALUES (@p0, 1, 9, @p0, @p1)", 902, "12")
        Run("INSERT INTO BPMST_SiteVisitCheckList (CheckListID, MainType, Type, SortID, DocumentId) VALUES (@p0, 1, 8, @p0, @p1)", 903, "1$21#0$22")
        Run("INSERT INTO BPMST_SiteVisitCheckList (CheckListID, MainType, Type, SortID, DocumentId) VALUES (@p0, 1, 8, @p0, @p1)", 904, "1$23#0$24")
        Dim lobjDetails As New BP_SiteVisitDetails
        ' Visit 601 answers 901 yes and 902 no. Visit 602 answers 903 yes, which points to
        ' document 21, and 904 no, which points to document 24.
        lobjDetails.SaveSitevistCheckList(601, 901, 1)
        lobjDetails.SaveSitevistCheckList(601, 902, 0)
        lobjDetails.SaveSitevistCheckList(602, 903, 1)
        lobjDetails.SaveSitevistCheckList(602, 904, 0)

        ' Only type 9 items whose answer is in the list "1" contribute, so only 901's document 11.
        ' With "0,1" both 11 and 12 come back, in no fixed order, hence the sort.
        Assert.Equal("11", lobjDetails.getConditionalDocumentList(601, "9", "1"))
        Assert.Equal({"11", "12"}, lobjDetails.getConditionalDocumentList(601, "9", "0,1").Split(","c).OrderBy(Function(s) s).ToArray())
        ' Each type 8 item contributes the document paired with its own answer: 903 answered 1
        ' gives 21, 904 answered 0 gives 24, so "21,24".
        Assert.Equal("21,24", lobjDetails.getAllConditionalDocumentList(602, "8"))
        ' Only whole ids are marked not required: "1" leaves 11 alone.
        Assert.Equal("11,0", lobjDetails.getNotReqDocListByChkTyp(9, "1\12"))

        ' The checked item's document must be attached before the checklist passes.
        Assert.False(lobjDetails.CheckConditionalsDocument(601, "1"))
        ' A checklist row for document 11 with AttachedFlag 0 does not satisfy the check, so it
        ' stays False.
        Run("INSERT INTO NT_Document_CheckList (DocumentId, ProposalId, AttachedFlag) VALUES (@p0, @p1, 0)", 11, 601)
        Assert.False(lobjDetails.CheckConditionalsDocument(601, "1"))
        ' Setting AttachedFlag to 1 for proposal 601 and document 11 is what lets the check pass
        ' for answer "1".
        lobjDetails.UpdateNTDocumentChecklistAttachFlag(601, 11, 1)
        Assert.True(lobjDetails.CheckConditionalsDocument(601, "1"))
        ' No item of 601 was answered 5, so no document is required and the check passes with
        ' nothing to attach.
        Assert.True(lobjDetails.CheckConditionalsDocument(601, "5"))
    End Sub

    <Fact>
    Public Sub ViolationChargesAreTotalledPerProposal()
        Dim lobjDetails As New BP_SiteVisitDetails
        ' Area, rate and charges are stored as given; 10 × 150.05 and 4 × 500 happen to equal the
        ' charges. Proposal 801 totals 1500.5 + 2000 = 3500.5, and 802's 99 is kept apart.
        lobjDetails.SaveSitevistCheckList(801, 30, 0, piViolationArea:=10, piViolationRate:=150.05, piViolationCharges:=1500.5)
        lobjDetails.SaveSitevistCheckList(801, 31, 0, piViolationArea:=4, piViolationRate:=500, piViolationCharges:=2000)
        lobjDetails.SaveSitevistCheckList(802, 30, 0, piViolationCharges:=99)
        Assert.Equal(3500.5, lobjDetails.GetTotalViolationCharges(801))
        ' A proposal with no rows totals 0, not Nothing.
        Assert.Equal(0, lobjDetails.GetTotalViolationCharges(803))
        ' An item answered first through the update is inserted with the charges given.
        lobjDetails.updateSiteVisitCheckList(804, 30, 0, piViolationCharges:=250)
        ' 250 confirms that the update path inserted a row, since 804 had none for item 30.
        Assert.Equal(250, lobjDetails.GetTotalViolationCharges(804))
    End Sub

    <Fact>
    Public Sub SiteProgressIsRecordedWithAttachmentsAndOneRemoved()
        Dim liInspector As Integer = AddInspector("Site$Inspector")
        Dim lobjProgress As New B_SiteProgress With {.ProposalID = 101, .Type = 1, .SerialNo = 1, .AttachDate = #3/15/2024#,
            .AttachBy = liInspector, .Remarks = "Plinth level checked", .PlannedDate = #3/14/2024#, .ActualDate = #3/15/2024#}
        ' Save sets ID, which each attachment below takes as its ParentId, so it must run before
        ' the loop.
        lobjProgress.Save()
        For Each lsFile As String In {"north.jpg", "south.jpg"}
            Dim lobjFile As New B_SiteProgressLibrary With {.ParentId = lobjProgress.ID, .AttachmentType = 1, .FileName = lsFile,
                .AttachmentPath = "/uploads/101/" & lsFile, .Direction = If(lsFile.StartsWith("north"), B_SiteProgressLibrary.enDirection.North, B_SiteProgressLibrary.enDirection.South)}
            lobjFile.Save()
        Next

        Dim lobjRead As New B_SiteProgress
        lobjRead.GetMyDetails(lobjProgress.ID)
        Assert.Equal(101, lobjRead.ProposalID)
        Assert.Equal("Plinth level checked", lobjRead.Remarks)
        Assert.Equal(#3/15/2024#, lobjRead.AttachDate)
        lobjRead.Remarks = "Plinth level passed"
        lobjRead.Update()
        ' The type is passed as the string "1". The first row shows the updated remark, so Update
        ' wrote to the same record.
        Assert.Equal("Plinth level passed", lobjRead.GetSiteProgressByPropId(101, "1").Tables(0).Rows(0)("Remarks"))

        Dim lobjLibrary As New B_SiteProgressLibrary
        Dim lobjRows As DataRowCollection = lobjLibrary.GetDetailByParentId(lobjProgress.ID).Tables(0).Rows
        Assert.Equal(2, lobjRows.Count)
        ' The attachments set no AttachBy, yet AttachByName is expected to be the inspector given
        ' to the progress record, shown with a space for the "$".
        Assert.Equal("Site Inspector", lobjRows(0)("AttachByName"))
        ' The direction filter takes the enum's number as a string, so South is sent as its
        ' numeric text.
        Dim lobjSouth As DataRow = lobjLibrary.GetDetailByParentId(lobjProgress.ID, psDirection:=CInt(B_SiteProgressLibrary.enDirection.South).ToString()).Tables(0).Rows(0)
        Assert.Equal("south.jpg", lobjSouth("FileName"))

        lobjLibrary.DeleteByID(lobjSouth("Id"))
        ' Loading an id that no longer exists resets ID to 0, the same miss signal as
        ' B_SiteProgress in the next test.
        lobjLibrary.GetMyDetails(lobjSouth("Id"))
        Assert.Equal(0, lobjLibrary.ID)
        Assert.Equal(1, lobjLibrary.GetDetailByParentId(lobjProgress.ID).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub SiteProgressOfAMissingIdComesBackWithIdZero()
        ' ID is preset to 12345 so that the reset to 0 on a miss can be seen.
        Dim lobjRead As New B_SiteProgress With {.ID = 12345}
        lobjRead.GetMyDetails(12345)
        Assert.Equal(0, lobjRead.ID)
    End Sub

    <Fact>
    Public Sub SiteSurveyReportIsSavedReadAndUpdated()
        Dim lobjReport As New SiteSurveyReport With {.ProposalId = 901, .PostId = 3, .CTSNo = "CTS-12", .VillageName = "Ward A", .IsGaothan = 1,
            .Zone = 2, .PlotWithinMtrs = 12.5, .ZoneType = "R", .MunEstateSchemeNo = "MES-4", .IsHeritage = 1, .plotfallsbetween = 3.25, .MunicipalProperty = 1}
        lobjReport.SaveSiteSurveyReport()

        Dim lobjRead As New SiteSurveyReport
        lobjRead.GetSiteSurveyReport(901)
        Assert.True(lobjRead.SiteSurveyID > 0)
        Assert.Equal("CTS-12", lobjRead.CTSNo)
        ' IsGaothan comes back as a Byte, so the expected value is CByte(1) for the comparison to
        ' hold.
        Assert.Equal(CByte(1), lobjRead.IsGaothan)
        Assert.Equal(12.5, lobjRead.PlotWithinMtrs)
        Assert.Equal("MES-4", lobjRead.MunEstateSchemeNo)
        Assert.Equal(3.25, lobjRead.plotfallsbetween)

        lobjRead.VillageName = "Ward B"
        lobjRead.MunEstateSchemeNo = "MES-5"
        ' Only main-row fields change here. The reload through a fresh object proves both were
        ' written.
        lobjRead.UpdateSiteVisitSurveyReport()
        Dim lobjAgain As New SiteSurveyReport
        lobjAgain.GetSiteSurveyReport(901, 3)
        Assert.Equal("Ward B", lobjAgain.VillageName)
        Assert.Equal("MES-5", lobjAgain.MunEstateSchemeNo)

        ' A sub-report that cannot be written takes its main row with it, on save and on update.
        lobjAgain.VillageName = "Ward C"
        ' RoadInformation goes with the sub-report, and 501 characters make that write fail. The
        ' update returns False and the Ward C change is undone, which the Ward B check at the end
        ' confirms.
        lobjAgain.RoadInformation = New String("r"c, 501)
        Assert.False(lobjAgain.UpdateSiteVisitSurveyReport())
        ' The same failure on Save leaves nothing for proposal 902, so loading 902 gives
        ' SiteSurveyID 0.
        Dim lobjFailed As New SiteSurveyReport With {.ProposalId = 902, .PostId = 3, .RoadInformation = New String("r"c, 501)}
        Assert.False(lobjFailed.SaveSiteSurveyReport())
        Dim lobjNone As New SiteSurveyReport
        lobjNone.GetSiteSurveyReport(902)
        Assert.Equal(0, lobjNone.SiteSurveyID)
        ' Reusing the object after a miss shows that a later load fills it normally.
        lobjNone.GetSiteSurveyReport(901)
        Assert.Equal("Ward B", lobjNone.VillageName)
    End Sub

    <Fact>
    Public Sub FireSurveyIsSavedReadAndUpdatedPerAppliedFor()
        Dim lobjSurvey As New B_FireSurveyDetails With {.ProposalId = 911, .InspectionDate = #4/2/2024#, .Appliedfor = 1, .VisitedBy = "Fire Officer",
            .PlotArea = 1200.5, .TotalBuilding = "2", .NoOfLift = 3, .Zone = "East", .NOCFees = 5000, .Remarks = "Provisional"}
        lobjSurvey.Save()
        lobjSurvey.Appliedfor = 2
        lobjSurvey.Remarks = "Final"
        ' Saving again with Appliedfor 2 adds a second row rather than replacing the first: one
        ' row per Appliedfor for proposal 911.
        lobjSurvey.Save()
        Assert.True(lobjSurvey.Id > 0)

        Dim lobjRead As New B_FireSurveyDetails
        ' Appliedfor is passed as text, and picks the "Final" row out of the two.
        lobjRead.GetFireSurveyByAppliedfor(911, "2")
        Assert.Equal("Final", lobjRead.Remarks)
        Assert.Equal(1200.5, lobjRead.PlotArea)
        Assert.Equal("2", lobjRead.TotalBuilding)
        lobjRead.Remarks = "Final, revised"
        lobjRead.UpdateWithAppliedfor()

        Dim lobjList As DataTable = lobjRead.GetFireSurveyList(911).Tables(0)
        Assert.Equal(2, lobjList.Rows.Count)
        Assert.Equal(1, lobjList.Select("Remarks = 'Final, revised' AND Appliedfor = 2").Length)
        Assert.Equal(1, lobjList.Select("Remarks = 'Provisional' AND Appliedfor = 1").Length)
    End Sub

    <Fact>
    Public Sub MAFormIsCreatedReadListedUpdatedAndDeleted()
        Dim liProposal As Integer = Run("INSERT INTO ELLANO_TemplateProposals (BCPNO) VALUES (@p0) RETURNING ProposalID", "BCP/1")
        Dim lobjForm As New BPTMC_MAForm With {.ProposalID = liProposal, .Sector = 4, .ReservationNo = "12", .InspectionDate = #5/6/2024#,
            .AreaOfLand = 450.75, .NoOfFloor = 3, .Village = "Ward C", .Verified = 1}
        Dim llId As Long = lobjForm.Create()
        Assert.True(llId > 0)

        Dim lobjRead As New BPTMC_MAForm
        ' Looked up by proposal id; the loaded ID must equal the id Create returned.
        lobjRead.GetMyDetail(liProposal)
        Assert.Equal(llId, lobjRead.ID)
        Assert.Equal(450.75, lobjRead.AreaOfLand)
        Assert.Equal(#5/6/2024#, lobjRead.InspectionDate)
        ' RegdDate was never set and reads back as 1/1/1900, not Nothing.
        Assert.Equal(#1/1/1900#, lobjRead.RegdDate)
        lobjRead.Village = "Ward D"
        lobjRead.Update()
        Assert.Equal("Ward D", lobjRead.GetListOfMAForm(liProposal, llId).Rows(0)("Village"))
        ' An update that fails (a village name too long for its column) is an error to the caller, as a failed delete is.
        lobjRead.Village = New String("x"c, 201)
        ' Update is expected to raise rather than return a status, so ThrowsAny wraps it in a
        ' lambda.
        Assert.ThrowsAny(Of Exception)(Function() lobjRead.Update())

        ' Sector 4 and reservation 12 find the form even though ReservationNo was set as the
        ' string "12". AreaOfLand goes through CDbl because the column's type may differ from
        ' Double.
        Dim lobjJoined As DataTable = lobjRead.GetMAFormDetails(4, 12).Tables(0)
        Assert.Equal("BCP/1", lobjJoined.Rows(0)("BCPNO"))
        Assert.Equal(450.75, CDbl(lobjJoined.Rows(0)("AreaOfLand")))

        ' Delete acts on the loaded ID, after which the proposal lists no forms.
        lobjRead.Delete()
        Assert.Equal(0, lobjRead.GetListOfMAForm(liProposal).Rows.Count)
    End Sub

    <Fact>
    Public Sub TitleSurveyWithDocumentLinesIsSavedListedUpdatedAndDeleted()
        Dim lobjSurvey As New B_TitleSurvey With {.ProposalId = 921, .MessageId = 5, .SurveyNo = "S-44", .VendorName = "A. Seller",
            .VendeeName = "B. Buyer", .NoOfDocument = 2, .Flag = 1}
        ' Save sets Id, which both detail lines take as ParentId, so it must come first.
        lobjSurvey.Save()
        For Each lsNumber As String In {"D-1", "D-2"}
            Dim lobjLine As New B_TitleSurveyDetails With {.ParentId = lobjSurvey.Id, .DocumentType = 3, .Area = 120.5,
                .DocumentNumber = lsNumber, .DocumentDate = #1/20/2020#}
            lobjLine.Save()
        Next

        Dim lobjRead As New B_TitleSurvey
        lobjRead.GetDetailById(lobjSurvey.Id)
        Assert.Equal("S-44", lobjRead.SurveyNo)
        lobjRead.Remarks = "Chain of title verified"
        lobjRead.Update()
        ' With bCheckNoOfDocument set, the header is still listed here, where NoOfDocument is 2
        ' and two lines exist.
        Assert.Equal("Chain of title verified", lobjRead.GetTitleSurvey(921, bCheckNoOfDocument:=True).Rows(0)("Remarks"))
        lobjRead.SurveyNo = New String("S"c, 101)
        Assert.ThrowsAny(Of Exception)(Function() lobjRead.Update())

        Dim lobjLines As New B_TitleSurveyDetails
        ' The flag list is passed as text mixing plain and quoted values. Header Flag 1 matches,
        ' and the rows join line columns such as DocumentNumber with header columns such as
        ' VendorName.
        Dim lobjJoined As DataTable = lobjLines.GetTitleSurveyDetails(921, psFlag:="1, '2'")
        Assert.Equal(2, lobjJoined.Rows.Count)
        Assert.Equal("D-1", lobjJoined.Rows(0)("DocumentNumber"))
        Assert.Equal("A. Seller", lobjJoined.Rows(0)("VendorName"))
        lobjLines.GetDetailById(lobjJoined.Rows(1)("Id"))
        lobjLines.DocumentNumber = "D-2'A"
        lobjLines.Update()
        Assert.Equal("D-2'A", lobjLines.GetTitleSurveyByParentId(lobjSurvey.Id).Rows(1)("DocumentNumber"))

        ' Lines are deleted one by id, then the rest by parent, before the header itself.
        lobjLines.DeleteByID(lobjLines.Id)
        Assert.Equal(1, lobjLines.GetTitleSurveyByParentId(lobjSurvey.Id).Rows.Count)
        lobjLines.DeleteByParentID(lobjSurvey.Id)
        lobjRead.DeleteByID(lobjSurvey.Id)
        Assert.Equal(0, lobjRead.GetTitleSurvey(921).Rows.Count)

        ' A header or line that cannot be inserted reaches the caller.
        Assert.ThrowsAny(Of Exception)(Function() New B_TitleSurvey With {.ProposalId = 921, .SurveyNo = New String("S"c, 101)}.Save())
        ' Both constructions are wrapped in lambdas so that the exception from Save is what
        ' ThrowsAny sees.
        Assert.ThrowsAny(Of Exception)(Function() New B_TitleSurveyDetails With {.ParentId = 1, .DocumentNumber = New String("D"c, 201)}.Save())
    End Sub

End Class
