Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' The required-document checklist, its attachments, verification list, misc documents, general
''' forms and affidavits, run through the library's classes against the database stand-in.
''' </summary>
Public Class DocumentTests

    ''' <summary>
    ''' The enum value is kept as an Integer so it can be passed as a process id. It is turned to
    ''' text with ToString where a call takes the case type as a string.
    ''' </summary>
    Private Const NewCase As Integer = NT_DocumentMaster.CaseType.NewCase

    ''' <summary>
    ''' As in the other test class, xUnit runs this constructor before every fact, so each test
    ''' starts from the same emptied tables.
    ''' </summary>
    Public Sub New()
        Empty("NT_Document_Master", "NT_Document_Process", "NT_Document_CheckList", "NT_DocumentAttachment",
              "NT_Document_VerifyList", "Misc_DocumentHead", "Misc_DocumentProcess", "Mst_MiscDocument_Master",
              "B_Document_GeneralForm", "B_ProjectAffidavits", "ELLANO_TemplateProposals", "Message",
              "Mst_PostArea", "Record_Attachments")
    End Sub

    ''' <summary>Adds a required document of process NewCase through the master, and returns its id.</summary>
    Private Shared Function AddDocument(ByVal psName As String, ByVal penType As DocumentMaster.enDocumentType, ByVal piDeptID As Integer) As Integer
        ' Every document added here shares group 1, sort 1, status 1 and the NewCase process. Only
        ' the name, type and department differ between tests.
        Dim lobjDocument As New DocumentMaster With {.DocumentName = psName, .DocDescription = psName & " copy", .DocumentGroupID = 1,
            .SortID = 1, .Status = 1, .DocumentProcessID = NewCase, .DeptID = piDeptID, .DocumentType = penType}
        ' AddDocumentMaster fills DocumentID on the object, and the function returns that id.
        lobjDocument.AddDocumentMaster()
        Return lobjDocument.DocumentID
    End Function

    <Fact>
    Public Sub DocumentMasterIsAddedListedUpdatedAndDeleted()
        Dim liDeed As Integer = AddDocument("Title deed", DocumentMaster.enDocumentType.MandatoryDocuments, 3)
        Dim liPhoto As Integer = AddDocument("Site photo", DocumentMaster.enDocumentType.OptionalDocuments, 3)
        ' Ids are given out one after another, so the second add gets the first id plus one.
        Assert.Equal(liDeed + 1, liPhoto)
        Dim lobjMaster As New DocumentMaster
        ' Department 3 with the NewCase process matches both documents. Filtering by the optional
        ' type instead leaves only the photo.
        Assert.Equal(2, lobjMaster.GetAllDocument(DeptID:=3, DocumentProcessID:=NewCase).Tables(0).Rows.Count)
        Assert.Equal(liPhoto, lobjMaster.GetAllDocument(DocumentMaster.enDocumentType.OptionalDocuments).Tables(0).Rows(0)("DocumentID"))

        ' GetDocumentByID loads the row into the same object, and UpdateDocument then writes back
        ' the loaded id's row with the changed name and department.
        lobjMaster.GetDocumentByID(liDeed)
        Assert.Equal("Title deed", lobjMaster.DocumentName)
        Assert.Equal(DocumentMaster.enDocumentType.MandatoryDocuments, lobjMaster.DocumentType)
        lobjMaster.DocumentName = "Owner's title deed"
        lobjMaster.DeptID = 4
        lobjMaster.UpdateDocument()
        lobjMaster.GetDocumentByID(liDeed)
        Assert.Equal("Owner's title deed", lobjMaster.DocumentName)
        Assert.Equal(4, lobjMaster.DeptID)

        ' DeleteDocument acts on the document last loaded, the deed. One master document is left,
        ' and NT_DocumentMaster's list sees the same single row.
        lobjMaster.DeleteDocument()
        Assert.Equal(1, lobjMaster.GetAllDocument().Tables(0).Rows.Count)
        Assert.Equal(1, New NT_DocumentMaster().GetDocumentList().Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub ProposalChecklistIsBuiltFromTheMasterAttachedVerifiedAndTrimmed()
        Dim liDeed As Integer = AddDocument("Title deed", DocumentMaster.enDocumentType.MandatoryDocuments, 3)
        Dim liPhoto As Integer = AddDocument("Site photo", DocumentMaster.enDocumentType.OptionalDocuments, 3)
        Dim lobjChecklist As New NT_DocumentMaster

        ' A proposal with no checklist yet gets the master's list, nothing attached.
        Dim lobjList As DataTable = lobjChecklist.GetDocumentCheckList(NewCase, plProposalID:=77, IsPropIdCheckReq:=True).Tables(0)
        Assert.Equal(2, lobjList.Rows.Count)
        For Each lobjRow As DataRow In lobjList.Rows
            ' The three zeros are the attached flag, the verified flag and the page number, in
            ' that order, as the later reads of these columns show.
            lobjChecklist.SaveDocmentCheckList(77, lobjRow("DocumentID"), 0, 0, 0, NewCase, plDepartmentID:=lobjRow("DeptID"))
        Next
        ' Once rows exist for 77, the same call returns them, with ProposalID 77 and nothing
        ' attached.
        lobjList = lobjChecklist.GetDocumentCheckList(NewCase, plProposalID:=77, IsPropIdCheckReq:=True).Tables(0)
        Assert.Equal(77, lobjList.Rows(0)("ProposalID"))
        Assert.Equal(0, CInt(lobjList.Rows(0)("AttachedFlag")))

        Dim lobjFile As New NT_DocumentAttachment With {.ProposaID = 77, .DocumentId = liPhoto, .AttachmentPath = "/docs/77/photo.jpg",
            .AttachedFileName = "photo.jpg", .Extension = ".jpg", .AttachedOn = #5/2/2024#}
        ' Save returns the new attachment's id, which is positive once the row is written.
        Assert.True(lobjFile.Save() > 0)
        lobjFile.UpdateNTDocumentChecklist(77, liPhoto, "/docs/77/photo.jpg")
        ' A -1 leaves a column as it is. So this marks the photo attached, keeps its verified flag
        ' at 0 and sets page 2.
        lobjChecklist.SaveDocmentCheckList(77, liPhoto, 1, -1, 2, NewCase)
        ' pbCheckForAttached limits the read to attached rows, which here is the photo, with the
        ' saved path and page 2.
        Dim lobjAttached As DataRow = lobjChecklist.GetDocumentCheckList(NewCase, plProposalID:=77, pbCheckForAttached:=True).Tables(0).Rows(0)
        Assert.Equal("/docs/77/photo.jpg", lobjAttached("ATTACHMENT"))
        Assert.Equal(2, CInt(lobjAttached("PageNo")))

        Dim liPending As Integer
        ' The count of attached but unverified documents comes back through the ByRef argument:
        ' the photo counts as 1.
        lobjChecklist.CheckAllAttachedDocIsVerified(77, liPending)
        Assert.Equal(1, liPending)
        ' Setting the verified flag to 1, with -1 for the rest, brings the count to 0.
        lobjChecklist.SaveDocmentCheckList(77, liPhoto, -1, 1, -1, NewCase)
        lobjChecklist.CheckAllAttachedDocIsVerified(77, liPending)
        Assert.Equal(0, liPending)

        ' Dropping the optional documents the proposal no longer lists takes their attachments too.
        Assert.True(lobjChecklist.DeleteDocumentCheckList(77, NewCase, liDeed.ToString()))
        Assert.Equal(liDeed, lobjChecklist.GetDocumentCheckList(NewCase, plProposalID:=77).Tables(0).Rows(0)("DocumentID"))
        Assert.Equal(1, lobjChecklist.GetDocumentCheckList(NewCase, plProposalID:=77).Tables(0).Rows.Count)
        Assert.Equal(0, lobjFile.GetAttachmentCount(77))
        ' DeleteDocumentsChecklist clears every row of proposal 77. The read with IsPropIdCheckReq
        ' then falls back to the master's two documents again.
        Assert.True(lobjChecklist.DeleteDocumentsChecklist(77))
        Assert.Equal(2, lobjChecklist.GetDocumentCheckList(NewCase, plProposalID:=77, IsPropIdCheckReq:=True).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub SaveDocmentCheckListInsertsOnceThenChangesOnlyWhatItIsGiven()
        Dim lobjChecklist As New NT_DocumentMaster
        ' Proposal 80, document 5: attached 1, verified 0, page 3, version 1, objection 1, plus a
        ' remark and a multi-reference date text.
        lobjChecklist.SaveDocmentCheckList(80, 5, 1, 0, 3, NewCase, plDepartmentID:=3, psVerifiedRemarks:="seen", piVersion:=1,
                                           piObjectionRequire:=1, psMultiRefDate:="2024-01-05")
        Dim liId As Integer = clsDataAccessFunctions.GetValue("SELECT Id FROM NT_Document_CheckList", "TCDataSource")
        lobjChecklist.GetDocCheckListById(liId)
        ' IsApplied is not given and reads 0. ReferanceDate reads 1 January 1900 even though a
        ' multi-reference date text was passed.
        Assert.Equal(0, lobjChecklist.IsApplied)
        Assert.Equal(#1/1/1900#, CDate(lobjChecklist.ReferanceDate))

        ' Same proposal, document and version: the row is changed. -1 and "" leave a column as it was,
        ' while an ObjectionRequire left at its default of 0 clears the shortfall.
        lobjChecklist.SaveDocmentCheckList(80, 5, -1, 1, -1, NewCase, piValidateFlag:=-1, piVersion:=1, mdtReferanceDate:=#2/3/2024#)
        lobjChecklist.GetDocCheckListById(liId)
        Assert.Equal(1, lobjChecklist.AttachedFlag)
        Assert.Equal(1, lobjChecklist.VerifiedFlag)
        Assert.Equal(3, lobjChecklist.PageNo)
        Assert.Equal("seen", lobjChecklist.VerifiedRemarks)
        Assert.Equal(0, lobjChecklist.ObjectionRequire)
        Assert.Equal(#2/3/2024#, CDate(lobjChecklist.ReferanceDate))
        ' The first call sets objection 1 and new remarks. The second passes -1 for objection and
        ' no remarks, so it changes neither.
        lobjChecklist.SaveDocmentCheckList(80, 5, -1, -1, -1, NewCase, piVersion:=1, piObjectionRequire:=1, psVerifiedRemarks:="re-checked")
        lobjChecklist.SaveDocmentCheckList(80, 5, -1, -1, -1, NewCase, piVersion:=1, piObjectionRequire:=-1)
        lobjChecklist.GetDocCheckListById(liId)
        Assert.Equal(1, lobjChecklist.ObjectionRequire)
        Assert.Equal("re-checked", lobjChecklist.VerifiedRemarks)

        ' Another version is a row of its own.
        lobjChecklist.SaveDocmentCheckList(80, 5, 0, 0, 0, NewCase, plDepartmentID:=3, piVersion:=2)
        Assert.Equal(2L, clsDataAccessFunctions.GetValue("SELECT COUNT(*) FROM NT_Document_CheckList WHERE ProposalId = 80", "TCDataSource"))

        ' Without a version every version's row is changed, each keeping its own version.
        lobjChecklist.SaveDocmentCheckList(80, 5, -1, -1, 4, NewCase)
        Assert.Equal(2L, clsDataAccessFunctions.GetValue("SELECT COUNT(*) FROM NT_Document_CheckList WHERE PageNo = 4 AND Version IN (1, 2)", "TCDataSource"))

        ' A row that cannot be written reaches the caller.
        Assert.ThrowsAny(Of Exception)(Sub() lobjChecklist.SaveDocmentCheckList(80, 6, 1, 0, 3, NewCase, psReferanceNo:=New String("x"c, 101)))
    End Sub

    <Fact>
    Public Sub FailedChecklistUpdateIsUndone()
        Dim lobjChecklist As New NT_DocumentMaster
        lobjChecklist.SaveDocmentCheckList(81, 5, 1, 0, 3, NewCase, plDepartmentID:=3, psVerifiedRemarks:="seen", piVersion:=1)
        Dim liId As Integer = clsDataAccessFunctions.GetValue("SELECT Id FROM NT_Document_CheckList", "TCDataSource")
        lobjChecklist.GetDocCheckListById(liId)
        lobjChecklist.VerifiedRemarks = "verified"
        ' This first update succeeds and stores "verified", the value the rollback below must
        ' leave in place.
        lobjChecklist.UpdateDocChecklist()
        ' A reference number too long for its column fails the update, which leaves no transaction
        ' open: a caller's own transaction after it is still the caller's to undo.
        lobjChecklist.ReferanceNo = New String("x"c, 101)
        ' The update fails on the overlong reference number and throws. The later steps show it
        ' left no transaction behind.
        Assert.ThrowsAny(Of Exception)(Sub() lobjChecklist.UpdateDocChecklist())
        lobjChecklist.ReferanceNo = "R-1"
        lobjChecklist.VerifiedRemarks = "undone"
        ' BeginTrans returns a flag that is handed back to RollBackTrans. The update in between
        ' becomes part of the caller's transaction.
        Dim lbOuter As Boolean = clsDataAccessFunctions.BeginTrans("TCDataSource")
        lobjChecklist.UpdateDocChecklist()
        clsDataAccessFunctions.RollBackTrans(lbOuter, "TCDataSource")
        lobjChecklist.GetDocCheckListById(liId)
        ' The rollback undoes "undone", and "verified" from the earlier committed update is still
        ' there.
        Assert.Equal("verified", lobjChecklist.VerifiedRemarks)
    End Sub

    <Fact>
    Public Sub AttachedDocumentsAwaitingVerificationOrValidationAreCounted()
        Dim lobjChecklist As New NT_DocumentMaster
        ' Proposal 90 gets document 1 attached and unverified in department 3, document 2 attached
        ' and verified with validate 0 in department 4, and document 3 not attached.
        lobjChecklist.SaveDocmentCheckList(90, 1, 1, 0, 0, NewCase, piValidateFlag:=1, plDepartmentID:=3)
        lobjChecklist.SaveDocmentCheckList(90, 2, 1, 1, 0, NewCase, piValidateFlag:=0, plDepartmentID:=4)
        lobjChecklist.SaveDocmentCheckList(90, 3, 0, 0, 0, NewCase, plDepartmentID:=3)
        ' Proposal 91 also has an unverified attachment. It must not count toward proposal 90.
        lobjChecklist.SaveDocmentCheckList(91, 1, 1, 0, 0, NewCase, plDepartmentID:=3)

        Dim liCount As Integer
        ' Only document 1 is both attached and unverified, so it is the returned row and the count
        ' is 1.
        Assert.Equal(1, lobjChecklist.CheckAllAttachedDocIsVerified(90, liCount).Rows(0)("DocumentID"))
        Assert.Equal(1, liCount)
        ' With pbCheckForValidate, document 2 is the row returned: it is attached with validate
        ' flag 0, even though it is verified.
        Assert.Equal(2, lobjChecklist.CheckAllAttachedDocIsVerified(90, liCount, pbCheckForValidate:=True).Rows(0)("DocumentID"))
        ' In department 4 the only document, 2, is verified, so nothing is pending and the count
        ' is 0.
        lobjChecklist.CheckAllAttachedDocIsVerified(90, liCount, piDeptId:=4)
        Assert.Equal(0, liCount)
        ' Message id 0 gives the same count of 1 as the call made without a message id.
        lobjChecklist.CheckAllAttachedDocIsVerified(90, liCount, piMessageID:=0)
        Assert.Equal(1, liCount)
    End Sub

    <Fact>
    Public Sub ShortfallIsRaisedForAProposalAndClearedForOneDocument()
        Dim liDeed As Integer = AddDocument("Title deed", DocumentMaster.enDocumentType.MandatoryDocuments, 3)
        Dim liPhoto As Integer = AddDocument("Site photo", DocumentMaster.enDocumentType.MandatoryDocuments, 3)
        Dim lobjChecklist As New NT_DocumentMaster
        For Each liDocument As Integer In {liDeed, liPhoto}
            lobjChecklist.SaveDocmentCheckList(95, liDocument, 1, 0, 0, NewCase, plDepartmentID:=3)
        Next
        lobjChecklist.SaveDocmentCheckList(96, liDeed, 1, 0, 0, NewCase, plDepartmentID:=3)

        ' Both of proposal 95's rows get objection 1, while proposal 96's row is left at 0.
        Assert.True(lobjChecklist.ChangeDocumentShortfallStatus(95, 1))
        Assert.Equal(2, lobjChecklist.GetDocumentCheckList(NewCase, plProposalID:=95, piObjectionRequire:=1).Tables(0).Rows.Count)
        Assert.Equal(0, lobjChecklist.GetDocumentCheckList(NewCase, plProposalID:=96, piObjectionRequire:=1).Tables(0).Rows.Count)
        ' Passing a document id limits the change to that document. Here the photo is cleared and
        ' the deed stays in shortfall.
        lobjChecklist.ChangeDocumentShortfallStatus(95, 0, liPhoto)
        Dim lobjShort As DataTable = lobjChecklist.GetDocumentCheckList(NewCase, plProposalID:=95, piObjectionRequire:=1).Tables(0)
        Assert.Equal(1, lobjShort.Rows.Count)
        Assert.Equal(liDeed, lobjShort.Rows(0)("DocumentID"))
    End Sub

    <Fact>
    Public Sub AttachmentIsSavedReadChangedListedWithItsChecklistAndDeleted()
        Dim liDeed As Integer = AddDocument("Title deed", DocumentMaster.enDocumentType.MandatoryDocuments, 3)
        Call New NT_DocumentMaster().SaveDocmentCheckList(60, liDeed, 1, 0, 1, NewCase, plDepartmentID:=3)
        Dim lobjFile As New NT_DocumentAttachment With {.ProposaID = 60, .DocumentId = liDeed, .AttachmentPath = "/docs/60/deed.pdf",
            .AttachedFileName = "deed.pdf", .Extension = ".pdf", .AttachedOn = #5/2/2024#, .Type = 1}
        ' Save returns the new attachment id, and the reads, updates and delete below use it.
        Dim liAttach As Integer = lobjFile.Save()

        Dim lobjRead As New NT_DocumentAttachment
        lobjRead.GetAttachmentDetailsById(liAttach)
        Assert.Equal("deed.pdf", lobjRead.AttachedFileName)
        ' AttachmentSize was never set, and it reads back as the text "0".
        Assert.Equal("0", lobjRead.AttachmentSize)
        ' UpdateVitualPath works on the attachment id, while UpdateDocAttach_Status works on
        ' proposal 60. Both changes show on the reloaded row.
        lobjRead.UpdateVitualPath(liAttach, "http://files/60/deed.pdf")
        lobjRead.UpdateDocAttach_Status(60, 2)
        lobjRead.GetAttachmentDetailsById(liAttach)
        Assert.Equal("http://files/60/deed.pdf", lobjRead.VirtualPath)
        Assert.Equal(2, lobjRead.Status)
        lobjRead.Remark = "clear copy"
        ' Update writes the loaded row back with the new remark. The status-2 filter then finds
        ' it.
        lobjRead.Update()
        Assert.Equal("clear copy", lobjRead.GetAttachmentDetails(60, piStatus:=2).Tables(0).Rows(0)("Remark"))

        ' The result joins the checklist row with the master's name and the attachment's id.
        Dim lobjList As DataRow = lobjRead.GetAttachmentwithDocumentCheckList(NewCase.ToString(), plProposalID:=60).Tables(0).Rows(0)
        Assert.Equal("Title deed", lobjList("DocumentName"))
        Assert.Equal(liAttach, lobjList("AttachID"))
        ' A version filter keeps the checklist rows of that version.
        Call New NT_DocumentMaster().SaveDocmentCheckList(61, liDeed, 1, 0, 1, NewCase, plDepartmentID:=3, piVersion:=2)
        Dim liSecond As Integer = New NT_DocumentAttachment With {.ProposaID = 61, .DocumentId = liDeed, .AttachmentPath = "/docs/61/deed.pdf",
            .AttachedFileName = "deed.pdf", .Extension = ".pdf", .AttachedOn = #5/2/2024#, .Type = 1}.Save()
        Assert.Equal(liSecond, lobjRead.GetAttachmentwithDocumentCheckList(NewCase.ToString(), plProposalID:=61, piVersion:=2).Tables(0).Rows(0)("AttachID"))
        Assert.Equal(0, lobjRead.GetAttachmentwithDocumentCheckList(NewCase.ToString(), plProposalID:=61, piVersion:=1).Tables(0).Rows.Count)
        ' The document filter is given as text. The deed's single attachment on 60 counts as 1,
        ' and none remain once it is deleted by id.
        Assert.Equal(1, lobjRead.GetAttachmentCount(60, liDeed.ToString()))
        lobjRead.DeleteByAttachID(liAttach)
        Assert.Equal(0, lobjRead.GetAttachmentCount(60))
    End Sub

    <Fact>
    Public Sub DocumentSentForVerificationIsListedUpdatedAndDeleted()
        Dim lobjSent As New NT_DocumetVerifyList With {.ProposalID = 40, .DocumentID = 5, .SentOn = #4/1/2024#, .Remarks = "to land records"}
        ' Create returns the new id, which is positive. Update and Delete below act on the same
        ' object.
        Assert.True(lobjSent.Create() > 0)
        lobjSent.ReceivedOn = #4/9/2024#
        lobjSent.Remarks = "verified by land records"
        lobjSent.Update()
        ' The list is read by proposal and document, and by proposal alone after the delete.
        Dim lobjList As DataTable = lobjSent.GetVerifyDocumentList(40, 5)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("verified by land records", lobjList.Rows(0)("Remarks"))
        Assert.Equal(#4/9/2024#, lobjList.Rows(0)("ReceivedOn"))
        lobjSent.Delete()
        Assert.Equal(0, lobjSent.GetVerifyDocumentList(40).Rows.Count)
    End Sub

    ''' <summary>Adds a misc-document master row and returns its id.</summary>
    Private Shared Function AddMiscDocument(ByVal psName As String, ByVal piType As Integer) As Integer
        Dim lobjDocument As New Mst_MiscDocument_Master With {.DocumentName = psName, .DocDescription = psName, .CategoryId = 1,
            .DocumentType = piType, .SortId = 1, .Status = 1}
        ' Save fills Id on the object, and the function returns it.
        lobjDocument.Save()
        Return lobjDocument.Id
    End Function

    <Fact>
    Public Sub MiscDocumentMasterIsSavedListedAndUpdated()
        Dim liPan As Integer = AddMiscDocument("PAN card", 1)
        AddMiscDocument("Partnership deed", 2)
        Dim lobjMaster As New Mst_MiscDocument_Master
        ' Both documents are in category 1. With a second filter of "1", the first row is the
        ' type-1 PAN card.
        Assert.Equal(2, lobjMaster.GetDocumentList("1").Tables(0).Rows.Count)
        Assert.Equal("PAN card", lobjMaster.GetDocumentList("1", "1").Tables(0).Rows(0)("DocumentName"))
        ' GetDetailById loads the row into the object, and Update writes the changed name back
        ' under the same id.
        lobjMaster.GetDetailById(liPan)
        lobjMaster.DocumentName = "PAN card of the firm"
        lobjMaster.Update()
        lobjMaster.GetDetailById(liPan)
        Assert.Equal("PAN card of the firm", lobjMaster.DocumentName)
        ' A document whose type was never set is still saved.
        Dim lobjUntyped As New Mst_MiscDocument_Master With {.DocumentName = "Letter", .DocDescription = "Letter", .CategoryId = 1, .SortId = 2, .Status = 1}
        lobjUntyped.Save()
        Assert.True(lobjUntyped.Id > 0)
        ' The sort list is checked before the query runs: anything but column names gives Nothing.
        Assert.Null(lobjMaster.GetDocumentList("1", SortOrder:="SortId; DROP TABLE x"))
    End Sub

    <Fact>
    Public Sub MiscDocumentSubmissionHeadIsCreatedReadAndChecked()
        Dim lobjHead As New Misc_DocumentHead With {.ProposalID = 50, .DocDate = #6/1/2024#, .Status = 0, .AttachBy = 9,
            .MsgId = 3, .VerNum = 1, .EnteredBy = clsEnums.EnteredBy.Applicant}
        lobjHead.Create()
        Assert.True(lobjHead.Id > 0)
        ' While the head's status is 0, the check with no status list is True and the check
        ' against "1,2" is False. After the update to status 1, "1,2" gives True.
        Assert.True(lobjHead.CheckDocStatus(50))
        Assert.False(lobjHead.CheckDocStatus(50, "1,2"))
        lobjHead.Status = 1
        lobjHead.AcceptBy = 4
        lobjHead.Update()
        Dim lobjRead As New Misc_DocumentHead
        ' GetMyDetail loads the head by id, and status, accepter and EnteredBy all read back as
        ' saved.
        lobjRead.GetMyDetail(lobjHead.Id)
        Assert.Equal(1, lobjRead.Status)
        Assert.Equal(4, lobjRead.AcceptBy)
        Assert.Equal(clsEnums.EnteredBy.Applicant, lobjRead.EnteredBy)
        Assert.True(lobjRead.CheckDocStatus(50, "1,2"))
    End Sub

    <Fact>
    Public Sub MiscDocumentProcessRowsAreSavedListedCountedAndDeleted()
        Dim liPan As Integer = AddMiscDocument("PAN card", 1)
        Dim liGst As Integer = AddMiscDocument("GST certificate", 1)
        Dim lobjHead As New Misc_DocumentHead With {.ProposalID = 51, .DocDate = #6/1/2024#, .Status = 0, .AttachBy = 9}
        lobjHead.Create()
        Dim lobjProcess As New Misc_DocumentProcess
        ' Before anything is attached, the process lists every master document, two of them mandatory.
        Assert.Equal(2, lobjProcess.GetDocumentProcessList(7).Tables(0).Rows.Count)
        ' Both master documents are type 1, so the count is 2. Once the PAN row is saved as
        ' attached, the count drops to 1.
        Assert.Equal(2, lobjProcess.GetMendatoryDocCount(7))

        Dim lobjRow As New Misc_DocumentProcess With {.DocumentId = liPan, .ProcessId = 7, .Type = 1, .AttachedFlag = 1,
            .Process_Description = "PAN", .ParentId = lobjHead.Id, .IsFinal = 0, .Remarks = "copy"}
        lobjRow.Save()
        Assert.Equal(1, lobjProcess.GetMendatoryDocCount(7))
        ' The row is reloaded by its id before the verified flag is changed, so Update writes back
        ' the saved values plus that flag.
        lobjRow.GetDetailById(lobjRow.Id)
        lobjRow.VarifiedFlag = 1
        lobjRow.Update()
        Dim lobjList As DataTable = lobjProcess.GetDocumentProcessList(7, piVarifiedFlag:=1).Tables(0)
        Assert.Equal(liPan, lobjList.Rows(0)("DocumentId"))
        ' The GST document has no process row, so it is listed from the master with Id 0.
        Assert.Equal(1, lobjProcess.GetMISCDocumentProcessList(7).Tables(0).Select("DocumentId = " & liGst & " AND Id = 0").Length)
        ' A document type filter limits the master documents listed.
        Assert.Equal(0, lobjProcess.GetMISCDocumentProcessList(7, msDocumentType:="2").Tables(0).Rows.Count)
        ' The PAN row hangs under the head of proposal 51, attached by 9, and it is the one row
        ' listed.
        Assert.Equal(1, lobjProcess.GetDocumentList(51, iAttachBy:=9).Tables(0).Rows.Count)

        ' Deleting process 7's rows returns True, and the mandatory count goes back to 2.
        Assert.True(lobjProcess.DeleteByProcessId(7))
        Assert.Equal(2, lobjProcess.GetMendatoryDocCount(7))
    End Sub

    <Fact>
    Public Sub GeneralFormIsSavedUpdatedAndShownInTheChecklist()
        Dim liDeed As Integer = AddDocument("Title deed", DocumentMaster.enDocumentType.MandatoryDocuments, 3)
        Call New NT_DocumentMaster().SaveDocmentCheckList(30, liDeed, 1, 0, 0, NewCase, plDepartmentID:=3)
        Dim lobjForm As New B_Document_GeneralForm With {.ProposalId = 30, .OrderNo = "ORD/1", .OrderDate = #7/1/2024#, .Type = "1",
            .DocumentId = liDeed, .Remarks = "zoning order"}
        ' Save returns the form's id, and Update then writes the changed order number under that
        ' id.
        Dim liForm As Integer = lobjForm.Save()
        Assert.True(liForm > 0)
        lobjForm.OrderNo = "ORD/1A"
        lobjForm.Update()

        Dim lobjRead As New B_Document_GeneralForm
        lobjRead.GetDocumentDetails(liForm)
        Assert.Equal("ORD/1A", lobjRead.OrderNo)
        Assert.Equal(#7/1/2024#, lobjRead.OrderDate)
        Assert.Equal(1, lobjRead.GetByProposalId(30, liDeed).Tables(0).Rows.Count)
        ' The checklist of proposal 30 is joined with its form and the master. The row shows the
        ' updated order number and the document name.
        Dim lobjList As DataRow = lobjRead.GetDocumentCheckList(30, B_Document_GeneralForm.CaseType.NewCase).Tables(0).Rows(0)
        Assert.Equal("ORD/1A", lobjList("OrderNo"))
        Assert.Equal("Title deed", lobjList("DocumentName"))

        ' The form id is passed here. Afterwards proposal 30 has no form, and its checklist row
        ' stays with an empty OrderNo.
        lobjRead.DeleteByProposalID(liForm)
        Assert.Equal(0, lobjRead.GetByProposalId(30).Tables(0).Rows.Count)
        Assert.Equal("", lobjRead.GetDocumentCheckList(30, B_Document_GeneralForm.CaseType.NewCase).Tables(0).Rows(0)("OrderNo"))
    End Sub

    <Fact>
    Public Sub GeneralFormChecklistShowsOnlyTheProposalsOwnForm()
        Dim liOrder As Integer = AddDocument("Government order", DocumentMaster.enDocumentType.MandatoryDocuments, 3)
        Call New NT_DocumentMaster().SaveDocmentCheckList(31, liOrder, 1, 0, 0, NewCase, plDepartmentID:=3)
        Call New NT_DocumentMaster().SaveDocmentCheckList(32, liOrder, 1, 0, 0, NewCase, plDepartmentID:=3)
        Call New B_Document_GeneralForm With {.ProposalId = 31, .OrderNo = "GO-17A", .OrderDate = #7/1/2024#, .Type = "1", .DocumentId = liOrder}.Save()

        Dim lobjList As DataTable = New B_Document_GeneralForm().GetDocumentCheckList(32, B_Document_GeneralForm.CaseType.NewCase).Tables(0)
        ' Single also checks that proposal 32 gets exactly one row. Its OrderNo is empty and does
        ' not borrow 31's "GO-17A".
        Assert.Equal("", lobjList.Rows.Cast(Of DataRow)().Single()("OrderNo"))
    End Sub

    <Fact>
    Public Sub AffidavitsAreSavedCheckedAndListedAsPending()
        ' Proposal 1 is the approved parent (type 1); 2 is the type 3 / 2 proposal under it, 3 a retention case with none.
        Run("INSERT INTO Message (MsgID, MsgTypID, MsgSubTypID) VALUES (11, 1, 0), (12, 3, 2), (13, 3, 0)")
        ' Proposal 2 has parent 1, and all three proposals are in area 8. Mst_PostArea maps area 8
        ' to post 21, the post given as psDEId.
        Run("INSERT INTO ELLANO_TemplateProposals (ProposalID, DocID, BCPNO, CaseTrack, ProposalStatus, ParentProposalID, AreaCode) VALUES " &
            "(1, 11, 'B/1', 'NT', 5, 0, 8), (2, 12, 'B/2', 'NT', 1, 1, 8), (3, 13, 'B/3', 'RT', 3, 0, 8)")
        Run("INSERT INTO Mst_PostArea (LocationId, PostId) VALUES (8, 21)")
        ' The quarter-1 affidavit has the architect's and site-photo parts but not the
        ' developer's.
        Dim lobjAffidavit As New B_ProjectAffidavits With {.ProposalId = 1, .Years = 2024, .QuarterType = clsEnums.enQuaterType.Quarter1,
            .IsArchitect = 1, .IsDeveloper = 0, .IsSitePhoto = 1}
        lobjAffidavit.Save()
        Assert.True(lobjAffidavit.Id > 0)
        ' One year is counted for proposal 1. CheckAffidavit is False while the developer's part
        ' is missing.
        Assert.Equal(1, lobjAffidavit.GetTotalNoOfYearCount(1))
        Assert.False(lobjAffidavit.CheckAffidavit(1, "2024", "1", "1"))

        ' Parent 1 still lacks the developer's affidavit; 3 has none at all. Both are pending for DE post 21.
        Dim lobjPending As DataTable = lobjAffidavit.GetAffidavitPendingList(1, 0, "5", "NT", "2024", "1",
            B_ProjectAffidavits.enAffidavitStatus.Pending, psDEId:="21")
        ' The ids are sorted before comparing, so the test does not depend on row order. Proposal
        ' 2, the child of 1, is not in the list.
        Assert.Equal({1, 3}, lobjPending.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ProposalID"))).OrderBy(Function(i) i).ToArray())

        lobjAffidavit.IsDeveloper = 1
        lobjAffidavit.Update()
        ' With the developer's part set, the check turns True and the approved list holds one row.
        Assert.True(lobjAffidavit.CheckAffidavit(1, "2024", "1", "1"))
        Dim lobjApproved As DataTable = lobjAffidavit.GetAffidavitPendingList(1, 0, "5", "NT", "2024", "1", B_ProjectAffidavits.enAffidavitStatus.Approved)
        Assert.Equal(1, lobjApproved.Rows.Count)
        ' The list reads the proposal's BCPNO, "B/1".
        Assert.Equal("B/1", lobjAffidavit.GetProposalAffedavitList().Rows(0)("BCPNO"))

        Dim lobjRead As New B_ProjectAffidavits
        ' GetDetailsById loads the affidavit, and Delete removes that loaded row. No affidavits
        ' are left for proposal 1.
        lobjRead.GetDetailsById(lobjAffidavit.Id)
        Assert.Equal(clsEnums.enQuaterType.Quarter1, lobjRead.QuarterType)
        lobjRead.Delete()
        Assert.Equal(0, lobjRead.GetAffedavitList(1).Rows.Count)
    End Sub

End Class
