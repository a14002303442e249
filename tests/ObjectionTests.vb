Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' The objection engine, objection masters, heads and lines, the document and site-visit verification
''' messages, the PELNETIX objection checklist and public objections on a permit, run through the library's
''' classes against the database stand-in.
''' </summary>
Public Class ObjectionTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs first every time. It names the
    ''' tables the helpers and tests below write, including Organisation and Record$Location, which
    ''' only the permit test fills.
    ''' </summary>
    Public Sub New()
        Empty("NT_ObjectionMaster", "NT_ObjectionHead", "NT_ObjectionDetails", "NT_Document_Master",
              "NT_Document_Process", "NT_Document_CheckList", "ELLANO_TemplateProposals", "ELLANO_PlotCheckList",
              "NT_FireNOC", "NT_WaterPortabilityReport", "NT_ExtractHead", "NT_ExtractDetails", "NT_ExtrctOwnerDetails", "NT_AllotmentLetterSociety",
              "BP_SiteVisitCheckList", "BPTMC_PlotDetails", "PELNETIX_OBJECTIONCHECKLIST", "CN_PermitIssue",
              "Organisation", "Record$Location")
    End Sub

#Region "Helpers"
    ''' <summary>A proposal with every column ProposalAppendixA reads: the given ones, the rest empty or 0.</summary>
    Private Shared Sub AddProposal(ByVal piId As Integer, ByVal pdtInward As Date, Optional ByVal psCaseDept As String = "BP",
                                   Optional ByVal pdPlotArea As Double = 0, Optional ByVal psOtherType As String = "")
        ' lsText names the text columns and lsNumbers the numeric ones. Both lists are split again
        ' below to make one '' per text column (44) and one 0 per numeric column (15), so adding a
        ' name to a list keeps the counts of columns and values equal.
        Const lsText As String = "Title,TempNo,BCPNo,ProposalType,ProposedProject,AreaCode,Sector,DEName,EEName,PlotNo,FinalPlotNo," &
            "HissaNo,CTSNo,TikaNo,GutNo,ApplicantName,ApplicantAddress,ArchitectType,ArchitectTypeName,ProposalStatus,CaseTrack," &
            "CaseSubType,PahFName,PahMName,PahLName,PahAddress,PahPeth,OwnerPeth,OwnerFName,OwnerMName,OwnerLName,OwnerAddrress," &
            "AutoDCRRunKey,PropUniqueID,FolderName,PinCode1,PinCode2,DeveloperName,LicenseNo,ProposalRemarks,FastTrackNo,OfficeNm1," &
            "OfficeNm2,ProposalSubType"
        Const lsNumbers As String = "DocID,RevNo,DEID,EEID,ArchitectID,ActionID,WardID,TotalFSI,PrintingFlag,ReservationID," &
            "ParentProposalID,CurrentStageID,ApprovedById,IsThisForSelfUse,ProjectID"
        ' ApprovalDate reuses @p1, the inward date, and CaseType is fixed at '1', which one test
        ' changes afterwards with its own UPDATE. BCPNo is among the empty text columns, and the
        ' send-status test relies on that.
        Run("INSERT INTO ELLANO_TemplateProposals (ProposalID, InwardDate, ApprovalDate, CaseType, CaseDept, PlotArea, ProposalOtherType, " &
            lsText & ", " & lsNumbers & ") VALUES (@p0, @p1, @p1, '1', @p2, @p3, @p4, " &
            String.Join(", ", lsText.Split(","c).Select(Function(s) "''")) & ", " & String.Join(", ", lsNumbers.Split(","c).Select(Function(s) "0")) & ")",
            piId, pdtInward, psCaseDept, pdPlotArea, psOtherType)
    End Sub

    ''' <summary>A document of the master and of checklist process 1 (all departments, -1).</summary>
    Private Shared Sub AddDocuments(ParamArray ByVal piIds() As Integer)
        For Each liId As Integer In piIds
            ' Each document gets its ID as SortID and the name "Document n", which is the name the
            ' engine reports back, such as "Document 24".
            Run("INSERT INTO NT_Document_Master (DocumentID, DocumentName, DocumentGroupID, SortID, Status) VALUES (@p0, @p1, 1, @p0, 1)", liId, "Document " & liId)
            ' The document is placed in process 1 with DeptID -1.
            Run("INSERT INTO NT_Document_Process (DocumentID, DocumentProcessID, DeptID) VALUES (@p0, 1, -1)", liId)
        Next
    End Sub

    Private Shared Sub Attach(ByVal piProposal As Integer, ByVal piDocument As Integer, Optional ByVal piVerified As Integer = 1)
        ' The verified flag is the fourth argument. It defaults to 1; a 0 still puts the document
        ' in the checklist, but unverified.
        Call New NT_DocumentMaster().SaveDocmentCheckList(piProposal, piDocument, 1, piVerified, 0, 1)
    End Sub

    ''' <summary>The objections the tests raise: stale extract (1), allottee not an owner (39), stale Fire NOC (43),
    ''' each on its document (7/12 extract 1, allotment letter 16, Fire NOC 24).</summary>
    Private Shared Sub AddObjectionMasters()
        AddDocuments(1, 16, 24)
        For Each lobjRow As Object() In {New Object() {1, "Extract is older than six months", 1},
                                         New Object() {39, "Allottee is not an owner on the extract", 16},
                                         New Object() {43, "Fire NOC date is not valid", 24}}
            ' Each Object() is passed to Run as its whole value list, so its three items fill @p0
            ' to @p2. DocumentName is left blank here, yet the engine reports the document
            ' master's name.
            Run("INSERT INTO NT_ObjectionMaster (ObjectionID, ObjectionDesciption, DocumentID, DocumentName) VALUES (@p0, @p1, @p2, '')", lobjRow)
        Next
    End Sub

    ''' <summary>A proposal with its three documents in the checklist, a 7/12 extract naming one owner and an
    ''' allotment letter naming the allottee.</summary>
    Private Shared Sub AddLandRecords(ByVal piProposal As Integer, ByVal pdtInward As Date, ByVal pdtExtract As Date,
                                      ByVal psOwner As String, ByVal psAllottee As String, Optional ByVal piVerified As Integer = 1)
        AddProposal(piProposal, pdtInward)
        ' All three objection documents are attached with the same verified flag, so one call
        ' makes them all verified or all unverified.
        For Each liDocument As Integer In {1, 16, 24}
            Attach(piProposal, liDocument, piVerified)
        Next
        ' The extract gets one detail dated pdtExtract, the date the staleness check reads, and
        ' one owner. The allotment letter's PersonToAllot is compared with that owner.
        Dim lobjExtract As New NTExtract With {.ProposalID = piProposal, .UtaraCount = 1}
        lobjExtract.Save()
        Dim llDetail As Long = lobjExtract.CreateNTExtractDetails(piProposal, 12, "S-45", "2A", pdtExtract, "Occupant", 1, 1000, "1", 0, 0, 0, 1)
        lobjExtract.CreateNTExtractOwnershipDetails(llDetail, piProposal, psOwner, 0, 1000, "1", "1", "", "", 1)
        Call New NTAllotmentLetter With {.ProposalID = piProposal, .NameOfSociety = "Shanti CHS", .PersonToAllot = psAllottee}.Save()
    End Sub

    ''' <summary>Runs the objection engine on a proposal and gives back the objection numbers it recorded.</summary>
    Private Shared Function Raise(ByVal piProposal As Integer) As Integer()
        Dim lobjEngine As New NT_Objections
        ' Fails the test at once if the run returns Nothing; 9 is recorded as the creating user.
        Assert.NotNull(lobjEngine.CheckProposalforObjections(piProposal, 9))
        ' Rows whose ObjectionID is DBNull are dropped and the rest are sorted, so the caller
        ' compares only the set of objection numbers.
        Return lobjEngine.GetObjectionList(piProposal).Tables(0).Rows.Cast(Of DataRow)().Where(Function(r) Not IsDBNull(r("ObjectionID"))) _
            .Select(Function(r) CInt(r("ObjectionID"))).OrderBy(Function(i) i).ToArray()
    End Function

    Private Shared Function Messages(ByVal pobjResult As DataSet) As String()
        ' Takes the DESC column in row order, so callers also assert the order of the messages.
        Return pobjResult.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("DESC"))).ToArray()
    End Function
#End Region

#Region "Objection engine, masters, heads and lines"
    <Fact>
    Public Sub ObjectionMasterIsCreatedListedAndUpdated()
        Dim lobjMaster As New NT_ObjectionMaster With {.ObjectionDescription = "Fire NOC is older than six months"}
        ' CreateObjection's result is turned into a Long to match the listed row. The listing with
        ' no argument returns every master row, here only the one. The column is spelled
        ' ObjectionDesciption, while the property is ObjectionDescription.
        Dim llObjectionID As Long = CLng(lobjMaster.CreateObjection())
        Dim lobjList As DataTable = lobjMaster.GetObjection()
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal(llObjectionID, CLng(lobjList.Rows(0)("ObjectionID")))
        Assert.Equal("Fire NOC is older than six months", lobjList.Rows(0)("ObjectionDesciption"))

        ' ObjectionID is taken from the listed row before Update, which changes the row with that
        ' ID.
        lobjMaster.ObjectionID = lobjList.Rows(0)("ObjectionID")
        lobjMaster.ObjectionDescription = "Fire NOC has expired"
        lobjMaster.Update()
        Assert.Equal("Fire NOC has expired", lobjMaster.GetObjection(lobjMaster.ObjectionID).Rows(0)("ObjectionDesciption"))
        ' Filtering by an ID one past the only row gives no rows.
        Assert.Equal(0, lobjMaster.GetObjection(lobjMaster.ObjectionID + 1).Rows.Count)
    End Sub

    <Fact>
    Public Sub ObjectionHeadIsCreatedWithItsLinesReloadedUpdatedAndCleared()
        AddObjectionMasters()
        Dim lobjHead As New NTObjectionHead With {.ProposalID = 301, .ObjectionDate = #2/1/2024#, .CreatedByID = 7, .Remarks1 = "first scrutiny"}
        lobjHead.NTObjectionDetails.Add(New NTObjectionDetails With {.ObjectionID = 43, .Remarks = "NOC of 2019"})
        lobjHead.NTObjectionDetails.Add(New NTObjectionDetails With {.ObjectionID = 1, .Remarks = "extract of 2020", .Architectcompiled = 1})
        ' Create writes the head together with the two lines held on it, and sets ObjHeadID.
        lobjHead.Create()
        Assert.True(lobjHead.ObjHeadID > 0)

        Dim lobjRead As New NTObjectionHead
        ' Loading by the named proposal ID fills the head and its lines. The line IDs are sorted
        ' because their order is not asserted.
        lobjRead.getNTObjectionHead(plProposalID:=301)
        Assert.Equal(lobjHead.ObjHeadID, lobjRead.ObjHeadID)
        Assert.Equal("first scrutiny", lobjRead.Remarks1)
        Assert.Equal(#2/1/2024#, lobjRead.ObjectionDate)
        Dim lobjLines = lobjRead.NTObjectionDetails.Cast(Of NTObjectionDetails)()
        Assert.Equal({1, 43}, lobjLines.Select(Function(d) CInt(d.ObjectionID)).OrderBy(Function(i) i).ToArray())
        Assert.Equal(1, CInt(lobjLines.Single(Function(d) d.ObjectionID = 1).Architectcompiled))
        ' Lines can be narrowed to one document's objections.
        Dim lobjFireLines As DataTable = lobjRead.getNTObjectionDetailsDataSet(24).Tables(0)
        Assert.Equal("Fire NOC date is not valid", lobjFireLines.Rows.Cast(Of DataRow)().Single()("ObjDesc"))
        Assert.Equal(43, New NTObjectionDetails().GetObjectionMaster(plDocumentID:=24).Tables(0).Rows.Cast(Of DataRow)().Single()("ObjectionID"))

        ' Update replaces the lines with the ones now held.
        lobjRead.Remarks2 = "second scrutiny"
        ' The held lines are replaced by one. After Update the stored lines match it, so the two
        ' earlier ones are gone.
        lobjRead.NTObjectionDetails = New ArrayList From {New NTObjectionDetails With {.ObjectionID = 1, .Remarks = "extract still old"}}
        lobjRead.Update()
        Dim lobjNow As DataTable = lobjRead.getHeadDetails(lobjRead.ObjHeadID).Tables(0)
        Assert.Equal("extract still old", lobjNow.Rows.Cast(Of DataRow)().Single()("Remarks"))
        ' Reloading by head ID into the other object shows that the head's own Remarks2 was
        ' written too.
        lobjHead.getNTObjectionHead(lobjRead.ObjHeadID)
        Assert.Equal("second scrutiny", lobjHead.Remarks2)

        ' An update whose lines cannot be written leaves the head and its lines as they were.
        lobjRead.Remarks2 = "third scrutiny"
        lobjRead.NTObjectionDetails = Nothing
        ' With the lines set to Nothing, Update throws. Both checks after it are needed: the line
        ' text covers the lines, and Remarks2 covers the head.
        Assert.ThrowsAny(Of Exception)(Sub() lobjRead.Update())
        Assert.Equal("extract still old", lobjRead.getHeadDetails(lobjRead.ObjHeadID).Tables(0).Rows.Cast(Of DataRow)().Single()("Remarks"))
        lobjHead.getNTObjectionHead(lobjRead.ObjHeadID)
        Assert.Equal("second scrutiny", lobjHead.Remarks2)

        ' A details object carrying only ObjHeadID removes every line of that head.
        Call New NTObjectionDetails With {.ObjHeadID = lobjRead.ObjHeadID}.Delete()
        Assert.Equal(0, lobjRead.getHeadDetails(lobjRead.ObjHeadID).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub ProposalIsCheckedAndItsObjectionsRecordedAndListed()
        AddObjectionMasters()
        ' The inward and extract dates match and the owner is the allottee, so only the Fire NOC
        ' can raise an objection. June 2023 to January 2024 is seven calendar months.
        AddLandRecords(401, #1/20/2024#, #1/20/2024#, "Ravi Patil", "Ravi Patil")
        Dim lobjNOC As New NTFireNOC With {.ProposalID = 401, .FireNOCDate = #6/1/2023#}
        lobjNOC.Save()

        Dim lobjEngine As New NT_Objections
        Dim lobjFound As DataTable = lobjEngine.CheckProposalforObjections(401, 9).Tables(0)
        ' The single finding carries the master's description and the document master's name, not
        ' the blank DocumentName of the objection row.
        Assert.Equal("Fire NOC date is not valid", lobjFound.Rows.Cast(Of DataRow)().Single()("ObjectionDesciption"))
        Assert.Equal("Document 24", lobjFound.Rows(0)("DocumentName"))
        Dim lobjList As DataTable = lobjEngine.GetObjectionList(401).Tables(0)
        Assert.Equal(43, lobjList.Rows.Cast(Of DataRow)().Single()("ObjectionID"))
        ' The user passed to the run, 9, is stored as CreatedByID.
        Assert.Equal(9, lobjList.Rows(0)("CreatedByID"))
        Dim lobjHead As New NTObjectionHead
        lobjHead.getNTObjectionHead(plProposalID:=401)
        Assert.Equal(43, CInt(lobjHead.NTObjectionDetails.Cast(Of NTObjectionDetails)().Single().ObjectionID))

        ' Once the NOC is renewed a new run records nothing and returns nothing of the earlier
        ' run: the latest header comes back alone, while the list still holds every header this user raised.
        lobjNOC.FireNOCDate = #7/1/2023#
        ' July 2023 to January 2024 is six calendar months, so the renewed NOC passes.
        lobjNOC.Save()
        Assert.Equal(0, lobjEngine.CheckProposalforObjections(401, 9).Tables(0).Rows.Count)
        lobjList = lobjEngine.GetObjectionList(401).Tables(0)
        Assert.Equal(-1, lobjList.Rows.Cast(Of DataRow)().Single()("ObjHeadIDChk"))
        ' The list narrowed to document 24 is empty.
        Assert.Equal(0, lobjEngine.GetObjectionList(401, 24).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub DocumentDatesAreCheckedAgainstTheInwardDate()
        AddObjectionMasters()
        ' Six month boundaries from a March NOC to September pass; seven, from February, do not.
        ' An extract dated before InwardDate less six months is stale; one dated on that day is not.
        AddLandRecords(402, #9/15/2024#, #3/14/2024#, "Ravi Patil", "Ravi Patil")
        Call New NTFireNOC With {.ProposalID = 402, .FireNOCDate = #3/1/2024#}.Save()
        AddLandRecords(403, #9/15/2024#, #3/15/2024#, "Ravi Patil", "Ravi Patil")
        Call New NTFireNOC With {.ProposalID = 403, .FireNOCDate = #2/29/2024#}.Save()

        Assert.Equal({1}, Raise(402))
        Assert.Equal({43}, Raise(403))
    End Sub

    <Fact>
    Public Sub AllotteeMustBeAnOwnerAndOnlyVerifiedDocumentsRaiseObjections()
        AddObjectionMasters()
        ' Proposal 404's allottee differs from the owner only in case and outer spaces, and raises
        ' nothing. Proposal 405 names another person and raises 39. Proposal 406 has the same
        ' mismatch with its documents attached unverified, and raises nothing.
        AddLandRecords(404, #6/1/2024#, #6/1/2024#, "RAVI PATIL", " ravi patil ")
        AddLandRecords(405, #6/1/2024#, #6/1/2024#, "RAVI PATIL", "Sunita Rao")
        AddLandRecords(406, #6/1/2024#, #6/1/2024#, "RAVI PATIL", "Sunita Rao", piVerified:=0)

        Assert.Empty(Raise(404))
        Assert.Equal({39}, Raise(405))
        Assert.Empty(Raise(406))
    End Sub

    <Fact>
    Public Sub ObjectionOnADocumentOutsideTheChecklistDoesNotStopTheRun()
        AddObjectionMasters()
        ' Document 55 carries objection 54, on the water report date.
        AddDocuments(55)
        Run("INSERT INTO NT_ObjectionMaster (ObjectionID, ObjectionDesciption, DocumentID, DocumentName) VALUES (54, 'Water report date is not valid', 55, '')")
        ' No allotment letter (document 16) in the checklist, so objection 39 finds no checklist row.
        AddProposal(407, #1/20/2024#)
        Attach(407, 24)
        Attach(407, 55)
        Call New NTFireNOC With {.ProposalID = 407, .FireNOCDate = #6/1/2023#}.Save()
        Call New NTWaterPortabilityReport With {.ProposalID = 407, .ReportDate = #6/1/2023#}.Save()

        ' Both stale reports are recorded, so the objections that find no checklist row do not end
        ' the run before them.
        Assert.Equal({43, 54}, Raise(407))
    End Sub

    <Fact>
    Public Sub ObjectionOnAnUnverifiedDocumentDoesNotCarryIntoTheNextCheck()
        AddObjectionMasters()
        AddDocuments(30)
        ' Objection 2 sits on document 30, which is in the master but never attached. Objection 3
        ' sits on document 1, the extract, which is attached and verified.
        Run("INSERT INTO NT_ObjectionMaster (ObjectionID, ObjectionDesciption, DocumentID, DocumentName) VALUES (2, 'Extract not checked', 30, ''), (3, 'Extract owner not checked', 1, '')")
        ' The extract is unchecked, but its objection's document 30 is not in the checklist; its owner is checked.
        AddLandRecords(408, #6/1/2024#, #6/1/2024#, "Ravi Patil", "Ravi Patil")
        ' Clearing BIChecked leaves the extract unchecked. The empty result shows that objection
        ' 2, which has no checklist row, is not recorded, and that objection 3 is not raised in
        ' its place.
        Run("UPDATE NT_ExtractDetails SET BIChecked = 0 WHERE ProposalID = 408")

        Assert.Empty(Raise(408))
    End Sub

    <Fact>
    Public Sub SendStatusNamesWhatStopsAProposalMovingOn()
        AddProposal(451, #6/1/2024#)
        Dim lobjEngine As New NT_Objections
        Dim lbMayGo As Boolean
        ' lbMayGo is passed ByRef and set by each call. The proposal from AddProposal has an empty
        ' BCPNo, so the single-window check gives one reason, starting "BCP NO Not Generated".
        Dim lobjReasons As DataTable = lobjEngine.chkSendStatusOfDocument(NT_Objections.chkSendStatusType.SingleWinSendToBI, 451, lbMayGo).Tables(0)
        Assert.False(lbMayGo)
        Assert.StartsWith("BCP NO Not Generated", CStr(lobjReasons.Rows.Cast(Of DataRow)().Single()("Description")))
        ' For the AELogin check the same proposal gives no reasons and may move on, while an
        ' unknown proposal gives "Proposal Not found !" and may not.
        Assert.Equal(0, lobjEngine.chkSendStatusOfDocument(NT_Objections.chkSendStatusType.AELogin, 451, lbMayGo).Tables(0).Rows.Count)
        Assert.True(lbMayGo)
        lobjReasons = lobjEngine.chkSendStatusOfDocument(NT_Objections.chkSendStatusType.AELogin, 452, lbMayGo).Tables(0)
        Assert.False(lbMayGo)
        Assert.Equal("Proposal Not found !", lobjReasons.Rows(0)("Description"))
    End Sub

    <Fact>
    Public Sub CheckingAnInvalidOrUnknownProposalGivesNothing()
        Dim lobjEngine As New NT_Objections
        ' Proposal 0 and an unknown proposal both give Nothing. The GetValue result of Nothing
        ' shows that neither run wrote an objection head.
        Assert.Null(lobjEngine.CheckProposalforObjections(0, 9))
        Assert.Null(lobjEngine.CheckProposalforObjections(4242, 9))
        Assert.Null(clsDataAccessFunctions.GetValue("SELECT ObjHeadID FROM NT_ObjectionHead", "TCDataSource"))
    End Sub
#End Region

#Region "Document and site-visit verification"
    <Fact>
    Public Sub MissingDocumentsAreListedByDepartmentPlotAreaAndPlotChecks()
        ' All seven documents are attached, verified, to both proposals, and each proposal gets
        ' two plot checks set to 1.
        AddDocuments(1, 6, 7, 8, 9, 12, 15)
        Dim lobjPlot As New ProposalAppendixA
        For Each liProposal As Integer In {501, 502}
            For Each liDocument As Integer In {1, 6, 7, 8, 9, 12, 15}
                Attach(liProposal, liDocument)
            Next
            lobjPlot.SavePlotCheckList(liProposal, ProposalAppendixA.PlotDetailsCheckList.IsPlotLiesUnderSocietyLayout, 1)
            lobjPlot.SavePlotCheckList(liProposal, ProposalAppendixA.PlotDetailsCheckList.AdditionalFSI, 1)
        Next
        AddProposal(501, #6/1/2024#, "BP", 300)
        AddProposal(502, #6/1/2024#, "DP", 200, "4")

        Dim lobjCheck As New NTVarifyDocument
        ' The missing-document messages come back in a fixed order, so the arrays are compared
        ' whole.
        Assert.Equal({"D. P. Opinion.", "Demarcation Certificate.", "Development Zoning Map.", "Allotment Letter of Society."},
                     Messages(lobjCheck.CheckVerifyDocument(501)))
        ' DP asks for the title search at any area and no D. P. Opinion; the other-type check adds its letter.
        Assert.Equal({"Development Zoning Map.", "Title Search Report.", "Allotment Letter of Society.", "Letter of intent."},
                     Messages(lobjCheck.CheckVerifyDocument(502)))
        ' A BP renewal on a TP-scheme plot without the D. P. Opinion lists it once.
        AddProposal(503, #6/1/2024#, "BP", 300)
        ' CaseType '5' replaces the '1' that AddProposal writes.
        Run("UPDATE ELLANO_TemplateProposals SET CaseType = '5' WHERE ProposalID = 503")
        lobjPlot.SavePlotCheckList(503, ProposalAppendixA.PlotDetailsCheckList.IsPlotUnderTPScheme, 1)
        ' Counting occurrences pins only that the D. P. Opinion appears exactly once, and leaves
        ' the rest of the list unasserted.
        Assert.Equal(1, Messages(lobjCheck.CheckVerifyDocument(503)).Count(Function(s) s = "D. P. Opinion."))
    End Sub

    <Fact>
    Public Sub SiteVisitChecklistAnswersGiveTheirObjections()
        Dim lobjDetails As New BP_SiteVisitDetails
        ' Items 2, 5, 9 and 12 are answered 1 and the other fourteen 0, and these give exactly two
        ' messages, in this order.
        For liItem As Integer = 1 To 18
            lobjDetails.SaveSitevistCheckList(601, liItem, If({2, 5, 9, 12}.Contains(liItem), 1, 0))
        Next
        Dim lobjCheck As New NTVarifyDocument
        Assert.Equal({"Water Course is flowing across Site.", "There are not enough drains on the site, construction is getting damped constantly."},
                     Messages(lobjCheck.CheckSiteVisitObjection(601)))
        ' With no answers at all nothing is raised.
        Assert.Empty(Messages(lobjCheck.CheckSiteVisitObjection(602)))
    End Sub

    <Fact>
    Public Sub PlotDetailsFlagsGiveSiteVisitObjections()
        ' Eight flags are set to 1, yet only two give a message. The surveyor's note follows after
        ' "Surveyor Note :- ".
        Dim lobjPlot As New CALRERAPlotDetails With {.ProposalID = 701, .IsPlotNotInPossesion = 1, .IsPhysicallyTally = 1,
            .IsPlotBoundriesTally = 1, .IsTreesShownCorrectly = 1, .IsStructAreaTalliesDrwg = 1, .IsHighTentionLocMatchDrwg = 1,
            .IsDrwgTallyDPRemark = 1, .IsOccupantTenentsTallies = 1, .SurveyorNote = "Nalla on east side"}
        ' CreatePlotDetails returns the proposal ID, 701.
        Assert.Equal(701, CInt(lobjPlot.CreatePlotDetails()))

        ' NTVerifyDocument is a separate class from NTVarifyDocument above. The first expected
        ' message keeps its trailing space.
        Dim lobjCheck As New NTVerifyDocument
        Assert.Equal({"Portion of plot not in possession/encroached. ", "Provisions of D P are shown correctly on proposed drawing",
                      "Surveyor Note :- Nalla on east side"}, Messages(lobjCheck.CheckSiteVisitObjection(701)))
        ' A proposal with no plot details gives no table.
        Assert.Equal(0, lobjCheck.CheckSiteVisitObjection(702).Tables.Count)
    End Sub
#End Region

#Region "PELNETIX checklist and public objections on a permit"
    <Fact>
    Public Sub ObjectionChecklistIsCreatedReadAndUpdated()
        Dim lobjList As New PELNETIX_ObjectionCheckList With {.ProposalID = 801, .ObjectionType = 2, .IsOwnerShipDocument = 1,
            .LandWidth = 12.5, .IsPlotAffectedBy = 1, .PlotAffectedValue = "road widening"}
        ' Create returns a positive value and sets ObjectionID, which the read by proposal and
        ' type then matches.
        Assert.True(lobjList.Create() > 0)

        Dim lobjRead As New PELNETIX_ObjectionCheckList
        lobjRead.getObjectionDetails(801, 2)
        Assert.Equal(lobjList.ObjectionID, lobjRead.ObjectionID)
        Assert.Equal(2, CInt(lobjRead.ObjectionType))
        Assert.Equal(12.5, lobjRead.LandWidth)
        Assert.Equal("road widening", lobjRead.PlotAffectedValue)
        lobjRead.IsNOCOfFire = 1
        ' Update here changes only IsNOCOfFire. The reread shows that IsOwnerShipDocument, set at
        ' creation, is kept.
        lobjRead.Update()
        Dim lobjAgain As New PELNETIX_ObjectionCheckList
        lobjAgain.getObjectionDetails(801, 2)
        Assert.Equal(1, CInt(lobjAgain.IsNOCOfFire))
        Assert.Equal(1, CInt(lobjAgain.IsOwnerShipDocument))
    End Sub

    <Fact>
    Public Sub PublicObjectionIsSavedUpdatedAndListed()
        ' Names for the mandal, village and district IDs and for org 3 are inserted for the joins
        ' in the listings below.
        For Each lobjPlace As Object() In {New Object() {11, "Mandal A"}, New Object() {12, "Village B"}, New Object() {13, "District C"}}
            Run("INSERT INTO Record$Location (LocationID, LocationName) VALUES (@p0, @p1)", lobjPlace)
        Next
        Run("INSERT INTO Organisation (OrgID, OrgNm) VALUES (3, @p0)", "City Council")
        Dim lobjIssue As New CN_PermitIssue With {.ProposalID = 901, .Name = "A. Citizen", .Address = "12 Main Road", .Mandal = 11,
            .Village = 12, .District = 13, .Objection = "Blocks the lane", .CreatedOn = #5/2/2024#, .SubType = 4, .OrgId = 3,
            .Type = CN_PermitIssue.enObjectionStatus.CitizenObjection, .Field1 = "F1", .Field2 = "7"}
        lobjIssue.Save()
        Assert.True(lobjIssue.ID > 0)

        Dim lobjRead As New CN_PermitIssue
        lobjRead.GetDetailsById(lobjIssue.ID)
        Assert.Equal("Blocks the lane", lobjRead.Objection)
        ' ModifiedOn was not set before Save, yet it reads back equal to CreatedOn.
        Assert.Equal(#5/2/2024#, lobjRead.ModifiedOn)
        lobjRead.Suggestion = "Keep 3 m open"
        lobjRead.ModifiedOn = #5/9/2024#
        lobjRead.Update()
        Dim lobjByProposal As New CN_PermitIssue
        ' GetDetailsByProposalId returns the rows and also fills the object it is called on, so
        ' Suggestion is read from lobjByProposal afterwards.
        Assert.Equal(1, lobjByProposal.GetDetailsByProposalId(901).Tables(0).Rows.Count)
        Assert.Equal("Keep 3 m open", lobjByProposal.Suggestion)

        ' SubType 4 selects the single issue, with its village and district names joined from
        ' Record$Location.
        Dim lobjBySource As DataRow = lobjRead.GetDetailsBySource(4).Tables(0).Rows.Cast(Of DataRow)().Single()
        Assert.Equal("Village B", lobjBySource("VillageName"))
        Assert.Equal("District C", lobjBySource("DistrictName"))
        ' miField2 is given as 7 against the stored Field2 "7", and the organisation name comes
        ' joined from Organisation. The other objection type gives no rows.
        Dim lobjByType As DataTable = lobjRead.GetDetailsByType(CN_PermitIssue.enObjectionStatus.CitizenObjection, miField2:=7, miOrgID:=3, miField1:="F1")
        Assert.Equal("City Council", lobjByType.Rows.Cast(Of DataRow)().Single()("OrgNm"))
        Assert.Equal(0, lobjRead.GetDetailsByType(CN_PermitIssue.enObjectionStatus.CLUObjection).Rows.Count)
        ' The proposal listing carries the suggestion written by Update.
        Assert.Equal("Keep 3 m open", lobjRead.GetObjectionList(901).Tables(0).Rows.Cast(Of DataRow)().Single()("Suggestion"))
    End Sub
#End Region

End Class
