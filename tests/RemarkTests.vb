Imports Xunit

''' <summary>
''' Scrutiny note-sheets, department, document and utility remarks, remark history and
''' rejections, run through the library's classes against the database stand-in.
''' </summary>
Public Class RemarkTests

    ''' <summary>
    ''' xUnit creates a new instance of the class for every Fact, so this constructor runs before
    ''' each test. The row counts asserted below assume that these tables start with no rows left
    ''' over from another test.
    ''' </summary>
    Public Sub New()
        Empty("B_ScrutinyRemarks", "B_DepartmentRemarks", "B_DocumentRemarks", "B_RemarkHistory", "B_PropRejection",
              "B_PropRejectionDetails", "B_GIFT_UtilityRemarks", "Person", "Message", "Message$Document", "Message_Flow",
              "Message_Flow_Target", "OrgPerson__Info", "B_ProjectDetails", "BP_Proposal_Status")
    End Sub

    ''' <summary>
    ''' Returns the key that the INSERT hands back. The tests use this key as an authority or
    ''' applicant id, so that lists which join back to Person can show the name.
    ''' </summary>
    Private Shared Function AddPerson(ByVal psName As String) As Integer
        Return Run("INSERT INTO Person (Name) VALUES (@p0) RETURNING PersonId", psName)
    End Function

    ''' <summary>
    ''' Saves a note-sheet on proposal 801 with a fixed date, FlowId 55, status NewNoteSheet,
    ''' language 1 and Description1 "d1". Only the authority, remark type, message id and text vary
    ''' between calls. Callers then read the new row's Id from the returned object.
    ''' </summary>
    Private Shared Function NewNote(ByVal piAuthority As Integer, ByVal penType As clsEnums.enRemarksType, ByVal piMessage As Integer, ByVal psRemarks As String) As B_ScrutinyRemarks
        Dim lobjNote As New B_ScrutinyRemarks With {.ProposalId = 801, .NoType = penType, .Remarks = psRemarks, .RemarksDate = #4/2/2024 10:30:00 AM#,
            .AuthorityId = piAuthority, .LanguageId = 1, .Description = "desc", .Attachment = "note.pdf", .Status = B_ScrutinyRemarks.enStatus.NewNoteSheet,
            .MessageId = piMessage, .Remarks1 = "r1", .Description1 = "d1", .FlowId = 55}
        lobjNote.Save()
        Return lobjNote
    End Function

    <Fact>
    Public Sub ScrutinyNoteSheetIsSavedListedUpdatedAndDeleted()
        ' The "$" in the name is deliberate. GetMyDetail gives it back unchanged as AuthName,
        ' while the GetScrutinyRemarks list shows "Asha Rao" in AutorityName. So only the list
        ' query turns "$" into a space.
        Dim liOfficer As Integer = AddPerson("Asha$Rao")
        Dim lobjFirst As B_ScrutinyRemarks = NewNote(liOfficer, clsEnums.enRemarksType.Dcouemnt_Submission, 11, "Missing NOC")
        Dim lobjSecond As B_ScrutinyRemarks = NewNote(liOfficer, clsEnums.enRemarksType.SiteVisit, 12, "Setback short")
        ' Save fills Id on the object it was called on, so the saved note can be read back by key.
        Assert.True(lobjFirst.Id > 0)

        Dim lobjRead As New B_ScrutinyRemarks
        lobjRead.GetMyDetail(lobjFirst.Id)
        Assert.Equal("Missing NOC", lobjRead.Remarks)
        Assert.Equal("Asha$Rao", lobjRead.AuthName)
        Assert.Equal(#4/2/2024 10:30:00 AM#, lobjRead.RemarksDate)
        Assert.Equal(55, lobjRead.FlowId)

        ' Of the two notes, only the second has type SiteVisit, and both belong to this officer,
        ' so exactly one row matches.
        Dim lobjList As DataTable = lobjRead.GetScrutinyRemarks(801, clsEnums.enRemarksType.SiteVisit, liOfficer)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("Asha Rao", lobjList.Rows(0)("AutorityName"))
        ' The second argument is a comma-separated id list. Together with the message list "11,12"
        ' it lets both notes of proposal 801 through.
        Assert.Equal(2, lobjRead.GetScrutinyRemarksByProposalId(801, "1, 3", msMessageId:="11,12").Rows.Count)
        ' Both notes are still NewNoteSheet for this officer, so a pending note-sheet exists at
        ' this point.
        Assert.True(lobjRead.GetPendingNotesheet(801, liOfficer, B_ScrutinyRemarks.enStatus.NewNoteSheet))

        ' This overload of UpdateStatusById takes a note id and writes the status held on the
        ' object, here Submitted.
        lobjRead.Status = B_ScrutinyRemarks.enStatus.Submitted
        lobjRead.UpdateStatusById(lobjFirst.Id)
        ' UpdateById writes the object's Remarks onto the first note only. The check below finds
        ' the new text when it looks the note up by message 11.
        lobjRead.Remarks = "NOC received"
        lobjRead.UpdateById(lobjFirst.Id)
        Dim lobjByFlow As New B_ScrutinyRemarks
        ' Looks the note up by proposal and message 11, which is the first note. This shows that
        ' both updates landed and that FlowId 55 was kept.
        lobjByFlow.GetScrutinyRemarksByFlowID(801, 11)
        Assert.Equal("NOC received", lobjByFlow.Remarks)
        Assert.Equal(B_ScrutinyRemarks.enStatus.Submitted, lobjByFlow.Status)
        Assert.Equal(55, lobjByFlow.FlowId)

        ' Update on the originally saved object changes the second note's text in place.
        lobjSecond.Remarks = "Setback fixed"
        lobjSecond.Update()
        ' This overload takes the proposal id instead of a note id. Afterwards the second note is
        ' found as Signed and no NewNoteSheet note is left pending for the officer.
        lobjRead.UpdateStatusById(801, B_ScrutinyRemarks.enStatus.Signed)
        Dim lobjLatest As New B_ScrutinyRemarks
        ' Loads the SiteVisit note of this officer in Signed status, which is the second note. It
        ' carries its new text and the Description1 set in NewNote.
        lobjLatest.GetScrutinyRemarksByAuthorityId(801, clsEnums.enRemarksType.SiteVisit, liOfficer, B_ScrutinyRemarks.enStatus.Signed)
        Assert.Equal("Setback fixed", lobjLatest.Remarks)
        Assert.Equal("d1", lobjLatest.Description1)
        Assert.False(lobjRead.GetPendingNotesheet(801, liOfficer, B_ScrutinyRemarks.enStatus.NewNoteSheet))

        ' Proposal, message 12, type, status and authority together pick out the second note, so
        ' exactly one note remains on proposal 801.
        lobjRead.DeleteById(801, 12, clsEnums.enRemarksType.SiteVisit, B_ScrutinyRemarks.enStatus.Signed, liOfficer)
        Assert.Equal(1, lobjRead.GetScrutinyRemarksByProposalId(801).Rows.Count)
    End Sub

    <Fact>
    Public Sub DepartmentRemarkIsSavedReadUpdatedAndDeleted()
        ' The remark is built fully populated so that the read-back below can compare the stored
        ' values.
        Dim lobjRemark As New B_DepartmentRemarks With {.ProposalId = 802, .DepartmentID = 4, .ReceivedOn = #5/1/2024#, .DispatchedOn = #5/3/2024#,
            .Remark = "Fire NOC needed", .Status = 1, .PostID = 70, .DeptName = "Fire", .AddressTo = "Chief Fire Officer"}
        ' Save answers the proposal id 802, not the new row key. The key is placed in ID, which
        ' the next line checks.
        Assert.Equal(802, lobjRemark.Save())
        Assert.True(lobjRemark.ID > 0)

        Dim lobjRead As New B_DepartmentRemarks
        lobjRead.GetRemarkById(lobjRemark.ID)
        Assert.Equal("Fire NOC needed", lobjRead.Remark)
        Assert.Equal(#5/3/2024#, lobjRead.DispatchedOn)
        lobjRead.Remark = "Fire NOC given"
        lobjRead.Status = 2
        ' Status moves from 1 to 2 here. The list filter on the next step asks for status 2, so
        ' the row is found only if the update was stored.
        lobjRead.Update()
        ' The filter values match the row's department 4, its new status 2 and post 70. The one
        ' row returned therefore carries the updated text.
        Dim lobjList As DataTable = lobjRead.GetRemarksByProposalID(802, "4", 2, "70").Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("Fire NOC given", lobjList.Rows(0)("Remark"))

        ' The delete goes by proposal, so every department remark of 802 goes, not only this one.
        lobjRead.DeleteByProposalID(802)
        Assert.Equal(0, lobjRead.GetRemarksByProposalID(802).Tables(0).Rows.Count)
        ' Reading a deleted id finds nothing and leaves ProposalId at 0. This is how the test
        ' confirms the row is gone.
        lobjRead.GetRemarkById(lobjRemark.ID)
        Assert.Equal(0, lobjRead.ProposalId)
    End Sub

    <Fact>
    Public Sub DepartmentRemarkInboxListsProposalsAwaitingADepartment()
        Dim liApplicant As Integer = AddPerson("Ravi Kumar")
        ' Each pass builds one inward message (901, 902) with a document, a flow targeting person
        ' 77 on post 70, and a proposal numbered message id minus 100. Message 901 gives proposal
        ' 801 with temp number T-901, and 902 gives 802 with T-902.
        For Each liMsg As Integer In {901, 902}
            Run("INSERT INTO Message (MsgID, MsgTypID, MsgSubTypID, State, StartDate, MsgSrcId, MsgSrcClsId, MsgClsId, MsgSubClsId, MsgCreateDt, MessageMode) " &
                "VALUES (@p0, 3, 0, 2, @p1, 40, 5, 6, 1, @p1, 1)", liMsg, #6/10/2024 9:00:00 AM#)
            Run("INSERT INTO Message$Document (DocId, Remarks) VALUES (@p0, 'inward')", liMsg)
            Run("INSERT INTO Message_Flow (FlowID, MsgID, FlowStatus, MsgFlowSrcId) VALUES (@p0, @p0, 1, 40)", liMsg)
            Run("INSERT INTO Message_Flow_Target (FlowID, MsgID, TargetId, TargetPostId, SentDate, ResponderActive) VALUES (@p0, @p0, 77, 70, @p1, 'Y')", liMsg, #6/11/2024#)
            ' FileNo is stored empty. The inbox row below still shows "T-901" as FileNo, so the
            ' list falls back to the temp number when no file number is set.
            Run("INSERT INTO B_ProjectDetails (ProposalId, DocId, FileNo, TempNo, ApplicantId, ProposalDate, OwnerName) VALUES (@p0, @p1, '', @p2, @p3, @p4, 'S. Patil')",
                liMsg - 100, liMsg, "T-" & liMsg, liApplicant, #6/1/2024#)
            Run("INSERT INTO BP_Proposal_Status (ProposalID, DwgStatus, DwgSubStatus) VALUES (@p0, 1, 3)", liMsg - 100)
        Next
        ' Message source 40 of class 5 is what the inbox reports as Name for the sender.
        Run("INSERT INTO OrgPerson__Info (Id, ClsId, Name) VALUES (40, 5, @p0)", "Arch. Mehta")
        ' Both proposals get a department remark on post 70: 801 with status 1 and 802 with status
        ' 2. Only the status differs, so the status filter is what separates them.
        Call New B_DepartmentRemarks With {.ProposalId = 801, .Status = 1, .PostID = 70, .Remark = "pending"}.Save()
        Call New B_DepartmentRemarks With {.ProposalId = 802, .Status = 2, .PostID = 70, .Remark = "done"}.Save()

        ' "T-9" matches both temp numbers, and both messages share every other filter value. The
        ' department-remark status "1" is therefore what narrows the inbox to proposal 801 alone.
        Dim lobjInbox As DataTable = B_DepartmentRemarks.GetProposalListBDR(piMsgTypId:=3, plTargetId:=77, psTargetPostID:="70", psState:="2",
            psSubState:=clsEnums.enProposalScrutiny.Drawing, psFinalState:="3", psResponderActive:="Y", pdtStartFromDate:=#6/1/2024#,
            pdtStartToDate:=#6/30/2024#, psTEMPNo:="T-9", piMessageMode:=1, psDepartmentRemarkStatus:="1", psPostId:=70)
        Assert.Equal(1, lobjInbox.Rows.Count)
        Assert.Equal(801, lobjInbox.Rows(0)("ProposalId"))
        Assert.Equal("T-901", lobjInbox.Rows(0)("FileNo"))
        Assert.Equal("Arch. Mehta", lobjInbox.Rows(0)("Name"))
        ' ConsultantName is the Person name of the proposal's applicant.
        Assert.Equal("Ravi Kumar", lobjInbox.Rows(0)("ConsultantName"))
    End Sub

    <Fact>
    Public Sub DocumentRemarkIsSavedReadAndUpdated()
        ' Two remarks on proposal 803 by the same person. Only the first carries a message, a flow
        ' and a compliance flag.
        Dim lobjRemark As New B_DocumentRemarks With {.DocumentID = 3, .ProposalID = 803, .Remarks = "Sale deed unsigned", .RemarkBy = 21,
            .RemarkDate = #7/1/2024#, .MsgID = 13, .FlowID = 5, .IsComplied = 0}
        lobjRemark.Save()
        Call New B_DocumentRemarks With {.DocumentID = 4, .ProposalID = 803, .Remarks = "Map ok", .RemarkBy = 21, .RemarkDate = #7/1/2024#}.Save()

        lobjRemark.Remarks = "Sale deed signed"
        lobjRemark.IsComplied = 1
        ' Update writes back the changed text and compliance flag on the row that Save created.
        lobjRemark.Update()
        Dim lobjRead As New B_DocumentRemarks
        lobjRead.GetDetailsByID(lobjRemark.ID)
        Assert.Equal("Sale deed signed", lobjRead.Remarks)
        ' The expected value 1S shows that IsComplied is a Short.
        Assert.Equal(1S, lobjRead.IsComplied)
        Assert.Equal(13, lobjRead.MsgID)
        ' With only the proposal id, both remarks are listed. Adding document 4 and remark-by 21
        ' in the next call brings "Map ok" first.
        Assert.Equal(2, lobjRead.GetDocumentRemarks(803).Tables(0).Rows.Count)
        Assert.Equal("Map ok", lobjRead.GetDocumentRemarks(803, 4, 21).Tables(0).Rows(0)("Remarks"))
    End Sub

    <Fact>
    Public Sub RemarkHistoryNumbersVersionsPerProposal()
        ' ID here is the proposal the history belongs to. Two saves under 804 get versions 1 and
        ' 2, and the single save under 805 gets 1, so versions are numbered per proposal.
        For Each lsRemark As String In {"first", "second"}
            Call New B_RemarkHistory With {.ID = 804, .Remark = lsRemark, .ReceivedOn = #8/1/2024#, .DispatchedOn = #8/2/2024#}.Save()
        Next
        Dim lobjOther As New B_RemarkHistory With {.ID = 805, .Remark = "other", .ReceivedOn = #8/1/2024#, .DispatchedOn = #8/2/2024#}
        lobjOther.Save()

        Dim lobjHistory As DataTable = lobjOther.GetRemarkDetails(804).Tables(0)
        ' DataTable.Select("", "Version") returns the rows sorted by Version ascending. The LINQ
        ' Select then maps them to integers for comparison.
        Assert.Equal({1, 2}, lobjHistory.Select("", "Version").Select(Function(r) CInt(r("Version"))).ToArray())
        Assert.Equal(1, lobjOther.GetRemarkDetails(805).Tables(0).Rows(0)("Version"))

        ' HistoryID was filled by the earlier Save and picks the one history row to rewrite.
        lobjOther.UpdateRemarkHistory(805, lobjOther.HistoryID, "other, revised")
        ' With -1 as the proposal, the lookup goes by history id alone and returns the revised
        ' row.
        Assert.Equal("other, revised", lobjOther.GetRemarkDetails(-1, lobjOther.HistoryID).Tables(0).Rows(0)("Remark"))
        lobjOther.DeleteByID(805, lobjOther.HistoryID)
        Assert.Equal(0, lobjOther.GetRemarkDetails(805).Tables(0).Rows.Count)
        ' With no arguments every history row is listed. After the delete, only 804's two versions
        ' remain.
        Assert.Equal(2, lobjOther.GetRemarkDetails().Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub RejectionIsVersionedWithItsReasons()
        Dim lobjRejection As New B_PropRejection With {.ProposalId = 806, .MessageId = 14, .RejectionType = clsEnums.enRejectionType.Objection,
            .RejectionNo = "OBJ/1", .RejectionDate = #9/1/2024#, .RejectBy = 21, .VerifyBy = 22, .ValidateBy = 23, .RejectionRemarks = "Objections"}
        ' The caller, not Save, chooses the version. The maximum is 0 before any row exists, so
        ' the first version becomes 0 + 1 = 1.
        Assert.Equal(0, lobjRejection.GetMaxVersion(806, 14, clsEnums.enRejectionType.Objection))
        lobjRejection.Version = lobjRejection.GetMaxVersion(806, 14, clsEnums.enRejectionType.Objection) + 1
        lobjRejection.Save()
        ' Saving the same object a second time stores another row. The next maximum is 1 + 1 = 2,
        ' and Id then points at the version-2 row.
        lobjRejection.Version = lobjRejection.GetMaxVersion(806, 14, clsEnums.enRejectionType.Objection) + 1
        lobjRejection.Save()
        Assert.Equal(2, lobjRejection.GetMaxVersion(806, 14, clsEnums.enRejectionType.Objection))
        ' Versions are counted per rejection type, so ShowCause still starts from 0.
        Assert.Equal(0, lobjRejection.GetMaxVersion(806, 14, clsEnums.enRejectionType.ShowCause))

        ' Three reasons are saved out of order: ref 2 under Document, then refs 1 and 3 under
        ' Drawing, all with ReferanceType 1.
        For Each lobjReason In {New With {.Ref = 2, .Cat = clsEnums.enRejectionCategory.Document, .Desc = "Title deed"},
                                New With {.Ref = 1, .Cat = clsEnums.enRejectionCategory.Drawing, .Desc = "FSI exceeded"},
                                New With {.Ref = 3, .Cat = clsEnums.enRejectionCategory.Drawing, .Desc = "Setback"}}
            Call New B_PropRejectionDetails With {.ParentId = lobjRejection.Id, .ReferanceId = lobjReason.Ref, .ReferanceType = 1, .Category = lobjReason.Cat,
                .Description = lobjReason.Desc, .Remarks = "r", .DiscretionName = "d", .RequiredValue = "1.5", .ProposedValue = "1.8"}.Save()
        Next
        Dim lobjDetails As New B_PropRejectionDetails
        ' With the filters "1", "1" only the two Drawing reasons come back, ordered by reference
        ' (ref 1 before ref 3).
        Dim lobjReasons As DataTable = lobjDetails.GetRejectionByParentId(lobjRejection.Id, "1", "1")
        Assert.Equal({"FSI exceeded", "Setback"}, lobjReasons.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Description"))).ToArray())
        Dim lobjByCategory As DataSet = lobjDetails.GetRejectionList(lobjRejection.Id)
        ' GetRejectionList answers one table per category, named after the category, with Drawing
        ' before Document.
        Assert.Equal({"Drawing", "Document"}, lobjByCategory.Tables.Cast(Of DataTable).Select(Function(t) t.TableName).ToArray())
        ' Loads the first listed reason, "FSI exceeded", by its key.
        lobjDetails.GetMayDetail(lobjReasons.Rows(0)("Id"))
        Assert.Equal("1.8", lobjDetails.ProposedValue)

        lobjRejection.RejectionRemarks = "Objections, revised"
        lobjRejection.Update()
        Dim lobjRead As New B_PropRejection
        ' Read back through the Id filled by the second Save, so the version-2 row is the one
        ' checked.
        lobjRead.GetMayDetail(lobjRejection.Id)
        Assert.Equal("Objections, revised", lobjRead.RejectionRemarks)
        Assert.Equal(2, lobjRead.Version)
        Assert.Equal(clsEnums.enRejectionType.Objection, lobjRead.RejectionType)
        ' Both saved versions carry message 14, so both rows match.
        Assert.Equal(2, lobjRead.GetRejectionList(806, "14", "1").Rows.Count)
        ' The version filter " 2 " is trimmed before use and keeps only the second version.
        Assert.Equal(1, lobjRead.GetRejectionList(806, piVersion:=" 2 ").Rows.Count)
    End Sub

    <Fact>
    Public Sub UtilityRemarkIsSavedPerTypeUpdatedAndDeleted()
        Dim lobjRemark As New B_GIFT_UtilityRemarks With {.ProposalId = 807, .RemarkType = B_GIFT_UtilityRemarks.enGIFT_UtilityType.PowerReqBuilding,
            .Remarks = "2 MW", .AuthorityId = 21}
        ' Save answers the new key, which is also placed in ID. The test compares it with the
        ' read-back later.
        Assert.True(lobjRemark.Save() > 0)
        ' A second remark of another type on the same proposal. The type-specific read and delete
        ' below must leave it alone.
        Call New B_GIFT_UtilityRemarks With {.ProposalId = 807, .RemarkType = B_GIFT_UtilityRemarks.enGIFT_UtilityType.DcsReqBuilding, .Remarks = "DCS"}.Save()

        lobjRemark.Remarks = "3 MW"
        lobjRemark.Update()
        Dim lobjRead As New B_GIFT_UtilityRemarks
        ' GetRemarks picks the row by proposal and type. It loads the same row that was saved and
        ' updated, with the same ID.
        lobjRead.GetRemarks(807, B_GIFT_UtilityRemarks.enGIFT_UtilityType.PowerReqBuilding)
        Assert.Equal("3 MW", lobjRead.Remarks)
        Assert.Equal(lobjRemark.ID, lobjRead.ID)
        Assert.Equal(2, lobjRead.GetAllRemarksByProposalId(807).Tables(0).Rows.Count)

        ' The delete is limited to one type, so the DcsReqBuilding remark survives.
        lobjRead.DeleteByProposalID(807, B_GIFT_UtilityRemarks.enGIFT_UtilityType.PowerReqBuilding)
        lobjRead.GetRemarks(807, B_GIFT_UtilityRemarks.enGIFT_UtilityType.PowerReqBuilding)
        ' A read that finds nothing leaves ID at 0.
        Assert.Equal(0, lobjRead.ID)
        Assert.Equal(1, lobjRead.GetAllRemarksByProposalId(807, B_GIFT_UtilityRemarks.enGIFT_UtilityType.DcsReqBuilding).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub IdListsAreCheckedBeforeTheyReachTheQuery()
        ' Authority 0 means no Person row exists; only the id list handling is under test here.
        NewNote(0, clsEnums.enRemarksType.Dcouemnt_Submission, 11, "a")
        Dim lobjNote As New B_ScrutinyRemarks
        ' Items are trimmed and may be negative, so " 1 ,-1" is accepted and the note is found.
        Assert.Equal(1, lobjNote.GetScrutinyRemarksByProposalId(801, " 1 ,-1").Rows.Count)
        ' An item that is not a whole number, such as "1;2" or "11--", makes these methods return
        ' Nothing without giving back a table.
        Assert.Null(lobjNote.GetScrutinyRemarksByProposalId(801, "1;2"))
        Assert.Null(lobjNote.GetScrutinyRemarks(801, clsEnums.enRemarksType.Dcouemnt_Submission, msMessageId:="11--"))

        Call New B_PropRejection With {.ProposalId = 808, .MessageId = 15, .RejectionType = clsEnums.enRejectionType.ShowCause, .Version = 1}.Save()
        ' Spaces around " 15 , 16" are trimmed, and the ShowCause rejection on message 15 is
        ' found.
        Assert.Equal(1, New B_PropRejection().GetRejectionList(808, " 15 , 16", "2").Rows.Count)
        ' The empty item between the two commas makes the whole list fail, so Nothing is returned.
        Assert.Null(New B_PropRejection().GetRejectionList(808, "15,,16"))

        Call New B_PropRejectionDetails With {.ParentId = 9, .ReferanceType = 4, .Category = clsEnums.enRejectionCategory.SiteVisit}.Save()
        ' This method behaves differently from the ones above. A non-numeric item such as "x" is
        ' dropped, not refused, so "x, 4" still finds the row with type 4.
        Assert.Equal(1, New B_PropRejectionDetails().GetRejectionByParentId(9, "x, 4").Rows.Count)
        ' With "x" alone nothing is left to match, and an empty table comes back instead of
        ' Nothing.
        Assert.Equal(0, New B_PropRejectionDetails().GetRejectionByParentId(9, "x").Rows.Count)
    End Sub

End Class
