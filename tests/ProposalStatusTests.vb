Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' Proposal status, stages, actions, inward/outward register, printing and backup tracking, run
''' through the library's classes against the database stand-in.
''' </summary>
Public Class ProposalStatusTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for every Fact, so this call runs before each test
    ''' and every test starts from the same listed tables; a table a new test writes to belongs in
    ''' this list too.
    ''' </summary>
    Public Sub New()
        Empty("BP_Proposal_Status", "BP_ProposalStages", "BP_ProposalActions", "BP_ProposalActionDetails",
              "BP_InwardOutward", "BP_PrintingDetails", "BP_BackupHistory", "ELLANO_TemplateProposals",
              "Message", "Message$Document", "Message_Flow", "Message_Flow_Target", "Person", "Mst_Holiday")
    End Sub

    ''' <summary>A proposal of case sub-type piCaseSubType with its message (state, start date) and status row.</summary>
    Private Shared Sub AddProposal(ByVal piProposalId As Integer, ByVal piMsgId As Integer, ByVal piState As Integer, ByVal pdtStart As Date,
                                   ByVal piCaseSubType As Integer, ByVal piDwgSubStatus As Integer)
        ' Message type 3 and sub-type 17 are the values the pendency and pending-file calls below
        ' pass, so every proposal made here can match them; only the state and start date vary per
        ' proposal.
        Run("INSERT INTO Message (MsgID, MsgTypID, MsgSubTypID, State, StartDate, MsgSrcId, MsgSrcClsId, MsgClsId, MsgSubClsId) VALUES (@p0, 3, 17, @p1, @p2, 0, 0, 6, 1)", piMsgId, piState, pdtStart)
        Run("INSERT INTO Message$Document (DocId, CurrentSequence) VALUES (@p0, 1)", piMsgId)
        ' CaseSubType is written as text, FolderName as "F" plus the id (the backup test expects
        ' "F31") and AutoDCRRunKey as "K/" plus the id, so each proposal's keys are distinct and
        ' predictable.
        Run("INSERT INTO ELLANO_TemplateProposals (ProposalID, DocID, CaseSubType, FolderName, AutoDCRRunKey) VALUES (@p0, @p1, @p2, @p3, @p4)",
            piProposalId, piMsgId, CStr(piCaseSubType), "F" & piProposalId, "K/" & piProposalId)
        ' The status row goes in through the library's own Add and links the proposal to its
        ' message and drawing sub-status.
        Dim lobjStatus As New BP_Proposal_Status With {.ProposalID = piProposalId, .MsgID = piMsgId, .DwgSubStatus = piDwgSubStatus}
        lobjStatus.Add()
    End Sub

    <Fact>
    Public Sub ProposalStatusIsAddedReadAndUpdated()
        ' The apostrophe in Remark checks that text survives the write and the read unchanged, and
        ' the date carries a time the round trip must keep.
        Dim lobjStatus As New BP_Proposal_Status With {.ProposalID = 301, .MsgID = 4001, .Remark = "Owner's copy", .QueueNumber = "Q7",
            .DwgSubStatus = BP_Proposal_Status.enDrawingState.Scrutiny_Done, .AutoScrutinyDate = #2/3/2024 10:30:00 AM#,
            .IsObjected = BP_Proposal_Status.enIsObjected.YES}
        lobjStatus.Add()

        Dim lobjRead As New BP_Proposal_Status
        ' The key passed is the ProposalID given to Add; an ID above zero shows a row was loaded
        ' rather than the object left at its defaults.
        lobjRead.GetByProcessID(301)
        Assert.True(lobjRead.ID > 0)
        Assert.Equal(4001, lobjRead.MsgID)
        Assert.Equal(CInt(BP_Proposal_Status.enDrawingState.Scrutiny_Done), lobjRead.DwgSubStatus)
        Assert.Equal("Owner's copy", lobjRead.Remark)
        Assert.Equal(#2/3/2024 10:30:00 AM#, lobjRead.AutoScrutinyDate)
        Assert.Equal(BP_Proposal_Status.enIsObjected.YES, lobjRead.IsObjected)

        lobjRead.DocSubStatus = BP_Proposal_Status.enDocument.Document_Verified
        lobjRead.Remark = "Verified"
        ' Reading again by message id shows the changed fields next to QueueNumber, which Update
        ' left as Add stored it.
        lobjRead.Update()
        Dim lobjByMsg As New BP_Proposal_Status
        lobjByMsg.GetProcessByMsgId(4001)
        Assert.Equal(301, lobjByMsg.ProposalID)
        Assert.Equal(CInt(BP_Proposal_Status.enDocument.Document_Verified), lobjByMsg.DocSubStatus)
        Assert.Equal("Verified", lobjByMsg.Remark)
        Assert.Equal("Q7", lobjByMsg.QueueNumber)

        ' A second Add for the same proposal rewrites its row instead of adding one.
        lobjStatus.DwgSubStatus = BP_Proposal_Status.enDrawingState.Drawing_Verified
        lobjStatus.Add()
        lobjByMsg.GetProcessByMsgId(4001)
        ' Equal IDs and a table count of one are the two checks behind that: the row kept its
        ' identity and no copy was made.
        Assert.Equal(lobjRead.ID, lobjByMsg.ID)
        Assert.Equal(CInt(BP_Proposal_Status.enDrawingState.Drawing_Verified), lobjByMsg.DwgSubStatus)
        Assert.Equal(1L, clsDataAccessFunctions.GetValue("SELECT COUNT(*) FROM BP_Proposal_Status", "TCDataSource"))
    End Sub

    <Fact>
    Public Sub FilePendancyCountsOpenFilesAheadInTheQueue()
        ' Only proposals 1 to 3 share drawing sub-status 4, case sub-type 2 and an open message
        ' state; 4, 5 and 6 each differ in exactly one of those.
        AddProposal(1, 11, 1, #1/10/2024#, 2, 4)
        AddProposal(2, 12, 50, #1/11/2024#, 2, 4)
        AddProposal(3, 13, 1, #1/12/2024#, 2, 4)
        AddProposal(4, 14, 9, #1/9/2024#, 2, 4)       ' closed message state
        AddProposal(5, 15, 1, #1/8/2024#, 3, 4)       ' other case sub-type
        AddProposal(6, 16, 1, #1/7/2024#, 2, 5)       ' other drawing sub-status
        Dim lobjStatus As New BP_Proposal_Status
        ' States 1 and 50 both count here, giving 3 (proposals 1, 2, 3), while proposal 4 with
        ' state 9 is left out.
        Assert.Equal(3, lobjStatus.GetFilePandancy(4, 2))
        ' With a message given, only files started before it count.
        Assert.Equal(2, lobjStatus.GetFilePandancy(4, 2, 13))
        ' Message 13 started on 12 January, so proposals 1 and 2 (10 and 11 January) are ahead of
        ' it; message 11 started on 10 January, the earliest of the three, so nothing is ahead of
        ' it.
        Assert.Equal(0, lobjStatus.GetFilePandancy(4, 2, 11))
        ' Passing message type 3 and sub-type 17, as AddProposal writes them, keeps all three;
        ' type 4 on the next line matches no message and the count drops to 0.
        Assert.Equal(3, lobjStatus.GetFilePandancy(4, 2, 0, 3, 17, "0", "0"))
        Assert.Equal(0, lobjStatus.GetFilePandancy(4, 2, 0, 4))
    End Sub

    <Fact>
    Public Sub PendingFilesOfADesignationSkipHolidaysInTheAge()
        ' The person links designation 7 to post 101, the post the flows below target; designation
        ' 8 has no person and so reaches no post.
        Run("INSERT INTO Person (PersonId, Name, DesignID, PostID) VALUES (1, 'Clerk', 7, 101)")
        For Each liProposal As Integer In {21, 22, 23}
            AddProposal(liProposal, liProposal + 100, 1, Now, 2, 0)
        Next
        ' Files came in 9, 6 and 2 days ago to post 101.
        Dim liAge() As Integer = {9, 6, 2}
        For liIndex As Integer = 0 To 2
            ' FlowID is set equal to MsgID, so flow 121 belongs to proposal 21's message; the
            ' inward date lies the given number of days before now.
            Run("INSERT INTO Message_Flow (FlowID, MsgID, InwardNo, InwardDate) VALUES (@p0, @p0, 'IN', @p1)", 121 + liIndex, Now.AddDays(-liAge(liIndex)))
            ' TargetId 1 is the person inserted above and TargetPostId 101 its post, so each flow
            ' points at designation 7's only post.
            Run("INSERT INTO Message_Flow_Target (FlowID, MsgID, TargetId, TargetPostId, ResponderActive) VALUES (@p0, @p0, 1, 101, '1')", 121 + liIndex)
        Next

        Dim lobjFiles As DataTable = BP_Proposal_Status.GetAllPendingFiles(7, "1", 3, 17, 5, BP_Proposal_Status.enDocument.Document_Not_Recieve)
        ' With 5 days allowed, files 21 (9 days) and 22 (6 days) fall before the cut-off and 23 (2
        ' days) does not; sorting by ProposalId fixes the order the array is compared in.
        Assert.Equal({21, 22}, lobjFiles.Select("", "ProposalId").Select(Function(r) CInt(r("ProposalId"))).ToArray())
        ' A holiday within the last 5 days pushes the cut-off a day further back.
        Run("INSERT INTO Mst_Holiday (HolidayDate, HolidayName) VALUES (@p0, 'Fair')", Today.AddDays(-3))
        lobjFiles = BP_Proposal_Status.GetAllPendingFiles(7, "1", 3, 17, 5, BP_Proposal_Status.enDocument.Document_Not_Recieve)
        ' The cut-off moves from 5 to 6 days back, so file 22 at six days no longer falls before
        ' it and only 21 remains.
        Assert.Equal(21, CInt(lobjFiles.Rows(0)("ProposalId")))
        Assert.Equal(1, lobjFiles.Rows.Count)
        ' Other document states, or a designation with no posts, list nothing.
        Assert.Equal(0, BP_Proposal_Status.GetAllPendingFiles(7, "1", 3, 17, 5, BP_Proposal_Status.enDocument.Document_Verified).Rows.Count)
        ' A designation with no posts gives Nothing rather than an empty table, so callers must
        ' check for Nothing before reading Rows.
        Assert.Null(BP_Proposal_Status.GetAllPendingFiles(8, "1", 3, 17, 5, BP_Proposal_Status.enDocument.Document_Not_Recieve))
    End Sub

    <Fact>
    Public Sub StagesAreCreatedListedAndUpdated()
        ' The '$' in the name does not come back: the stage list shows "SrEngineer"; post 66 of
        ' the second stage has no person, so its Name comes back as an empty string.
        Run("INSERT INTO Person (PersonId, Name, PostID) VALUES (1, 'Sr$Engineer', 55)")
        Dim lobjStage As New ProposalStages With {.ProposalId = 301, .StageType = ProposalStages.StageTypeEnum.DemandNote,
            .CreatedOnDate = #3/1/2024#, .CreatedbyPostID = 55, .Remarks = "Demand", .MessageId = 9}
        ' CreateStages returns the new StageID, and the list below puts this earlier stage first.
        Dim llFirst As Long = lobjStage.CreateStages()
        Assert.True(llFirst > 0)
        Dim lobjSecond As New ProposalStages With {.ProposalId = 301, .StageType = ProposalStages.StageTypeEnum.CCCreated,
            .CreatedOnDate = #3/5/2024#, .CreatedbyPostID = 66, .IsPostedtoExtApp = ProposalStages.PostedtoExtAppStatus.Pending}
        lobjSecond.CreateStages()

        Dim lobjList As DataTable = lobjStage.GetLstOfStages(301)
        Assert.Equal(2, lobjList.Rows.Count)
        Assert.Equal(llFirst, CLng(lobjList.Rows(0)("StageID")))
        Assert.Equal("SrEngineer", lobjList.Rows(0)("Name"))
        Assert.Equal("", lobjList.Rows(1)("Name"))
        ' A descending sort on PS.CreatedOn with the stage type limited to CCCreated leaves only
        ' the second stage.
        Assert.Equal(1, lobjStage.GetLstOfStages(301, 0, "PS.CreatedOn", Windows.Forms.SortOrder.Descending, ProposalStages.StageTypeEnum.CCCreated).Rows.Count)
        ' A created-by list of "55, x" still finds the post-55 stage, while "x" alone matches
        ' none.
        Assert.Equal(1, lobjStage.GetLstOfStages(301, psCreatedBy:="55, x").Rows.Count)
        Assert.Equal(0, lobjStage.GetLstOfStages(301, psCreatedBy:="x").Rows.Count)

        lobjStage.Remarks = "Demand paid"
        lobjStage.IsPostedtoExtApp = ProposalStages.PostedtoExtAppStatus.Posting_Completed
        ' The first stage's new Remarks are found again by message id 9, which only that stage
        ' carries.
        lobjStage.UpdateConditions()
        Assert.Equal("Demand paid", lobjStage.GetLstOfStages(301, 9).Rows(0)("Remarks"))
        ' With the first stage now Posting_Completed, only the second, created as Pending, is left
        ' for this status; its post id comes back as a Long.
        Dim lobjPending As DataTable = lobjStage.GetProposaslByStatus(ProposalStages.PostedtoExtAppStatus.Pending)
        Assert.Equal(1, lobjPending.Rows.Count)
        Assert.Equal(66L, lobjPending.Rows(0)("CreatedbyPostID"))
    End Sub

    <Fact>
    Public Sub ProposalActionIsCreatedLoadedAndTimed()
        ' The stored time is 1 day 20 hours 50 minutes, and the 9:00 start is what the elapsed
        ' time on Update is counted from.
        Dim lobjAction As New BP_ProposalAction With {.ProposalID = 301, .MsgType = 3, .StageType = BP_ProposalAction.ProposalAction.Objection,
            .StartDate = #4/1/2024 9:00:00 AM#, .FileNo = "F-1", .GenerateFlag = 0, .NoofDays = 1, .NoofHour = 20, .NoofMinute = 50}
        lobjAction.Create()
        Assert.True(lobjAction.ProposalActionID > 0)
        ' Create commits what it stored, so a rollback the caller makes afterwards leaves it there.
        clsDataAccessFunctions.RollBackTrans(True, "DataSource")

        Dim lobjRead As New BP_ProposalAction
        ' Matching ProposalActionID and DetailID show that Create wrote both the action and its
        ' detail.
        lobjRead.GetDetailByID(301, BP_ProposalAction.ProposalAction.Objection, 3)
        Assert.Equal(lobjAction.ProposalActionID, lobjRead.ProposalActionID)
        Assert.Equal(lobjAction.DetailID, lobjRead.DetailID)
        Assert.Equal("F-1", lobjRead.FileNo)
        Assert.Equal(#4/1/2024 9:00:00 AM#, lobjRead.StartDate)

        ' 5h 20m spent on top of the stored 1d 20h 50m carries into 2d 2h 10m.
        lobjRead.ENDDate = #4/1/2024 2:20:00 PM#
        lobjRead.VerifyFlag = 1
        lobjRead.GenerateFlag = 1
        ' Minutes 50 + 20 = 70 carry one hour and leave 10; hours 20 + 5 + 1 = 26 carry one day
        ' and leave 2; days 1 + 1 = 2.
        lobjRead.Update(0)
        Dim lobjFile As New BP_ProposalAction
        ' GetFileNo takes the message type before the stage, the other way round from
        ' GetDetailByID.
        lobjFile.GetFileNo(301, 3, BP_ProposalAction.ProposalAction.Objection)
        Assert.Equal(2, lobjFile.NoofDays)
        Assert.Equal(2, lobjFile.NoofHour)
        Assert.Equal(10, lobjFile.NoofMinute)
        Assert.Equal(1, lobjFile.Iterations)
        Assert.Equal(1, lobjFile.VerifyFlag)
        Assert.Equal(#4/1/2024 2:20:00 PM#, lobjFile.ENDDate)
        Assert.Equal(1, lobjFile.GetProposalAction(301).Tables(0).Rows.Count)
        lobjFile.FileNo = New String("F"c, 51)
        ' A 51-character file number cannot be written, and Update lets that failure reach the
        ' caller as an exception.
        Assert.ThrowsAny(Of Exception)(Function() lobjFile.Update(1))
    End Sub

    <Fact>
    Public Sub ProposalActionWithNoGenerateFlagIsSavedWithFlagZero()
        Dim lobjAction As New BP_ProposalAction With {.ProposalID = 2, .MsgType = 3, .StageType = BP_ProposalAction.ProposalAction.TimeExtension}
        lobjAction.Create()
        Assert.True(lobjAction.ProposalActionID > 0)
        ' GenerateFlag starts at 1 so that reading 0 proves the value came from the stored row and
        ' not from the object.
        Dim lobjRead As New BP_ProposalAction With {.GenerateFlag = 1}
        lobjRead.GetDetailByID(2, BP_ProposalAction.ProposalAction.TimeExtension, 3)
        Assert.Equal(lobjAction.ProposalActionID, lobjRead.ProposalActionID)
        Assert.Equal(0, lobjRead.GenerateFlag)
        ' A detail that cannot be written leaves no transaction open behind it.
        Dim lobjFailed As New BP_ProposalAction With {.ProposalID = 3, .MsgType = 3, .StageType = BP_ProposalAction.ProposalAction.TimeExtension, .FileNo = New String("F"c, 51)}
        Assert.ThrowsAny(Of Exception)(Function() lobjFailed.Create())
        Assert.False(clsDataAccessFunctions.RollBackTrans(True, "DataSource"))
    End Sub

    <Fact>
    Public Sub InwardOutwardEntriesAreVersionedListedAndUpdated()
        ' Person 5 is the entry's IssuedBy, which the list shows as IssuedByName.
        Run("INSERT INTO Person (PersonId, Name) VALUES (5, 'Clerk One')")
        Dim lobjEntry As New BP_InwardOutward With {.ProposalId = 301, .NoType = clsEnums.enInwardOutwardType.Inward,
            .Category = clsEnums.enInwardOutwardCategory.Inward, .InwardOutwardNo = "IN/1", .InwardOutwardDate = #5/2/2024#,
            .Remarks = "First", .FileNo = "F-1", .IssuedBy = 5, .DocumentPath = "", .MessageId = 9}
        lobjEntry.Save()
        Dim liFirst As Integer = lobjEntry.Id
        lobjEntry.InwardOutwardNo = "IN/2"
        lobjEntry.Save()
        ' Saving again after a change makes a new row with its own Id, so both numbers are kept as
        ' versions.
        Assert.NotEqual(liFirst, lobjEntry.Id)

        Dim lobjList As DataTable = lobjEntry.GetInwardOutwardList(301, clsEnums.enInwardOutwardType.Inward)
        Assert.Equal(2, lobjList.Rows.Count)
        ' The newest entry comes first, numbered Version 2; a filter on the Outward category finds
        ' neither Inward entry.
        Assert.Equal("IN/2", lobjList.Rows(0)("InwardOutwardNo"))
        Assert.Equal(2, lobjList.Rows(0)("Version"))
        Assert.Equal("Clerk One", lobjList.Rows(0)("IssuedByName"))
        Assert.Equal(0, lobjEntry.GetInwardOutwardList(301, clsEnums.enInwardOutwardType.Inward, clsEnums.enInwardOutwardCategory.Outward).Rows.Count)

        Dim lobjRead As New BP_InwardOutward
        ' Loading the first Id still brings back "IN/1" with Version 1, so the second save left
        ' the older row untouched.
        lobjRead.GetDetailByID(liFirst)
        Assert.Equal("IN/1", lobjRead.InwardOutwardNo)
        Assert.Equal(1, lobjRead.Version)
        lobjRead.IsDigiSigned = 1
        lobjRead.XCoordinate = 12.5
        ' The lookup below with miIsDigiSigned 1 returns this first version, the only signed one,
        ' with its coordinate.
        lobjRead.Update()
        Dim lobjSigned As New BP_InwardOutward
        lobjSigned.GetInwardOutwardDetail(301, clsEnums.enInwardOutwardType.Inward, clsEnums.enInwardOutwardCategory.Inward, miIsDigiSigned:=1)
        Assert.Equal(liFirst, lobjSigned.Id)
        Assert.Equal(12.5, lobjSigned.XCoordinate)
    End Sub

    <Fact>
    Public Sub PrintingDetailsAreCreatedLoadedAndUpdated()
        Dim lobjPrint As New BP_PrintingDetails With {.ProposalID = 301, .NoOfSheets = 4, .AutoDCRKey = "K/301", .CreatedOn = #6/1/2024#}
        Dim llId As Long = lobjPrint.Create()
        Assert.True(llId > 0)
        Dim lobjRead As New BP_PrintingDetails
        ' GetPrintingDetails returns the rows and also fills this object from them, which is why
        ' PrintID and AutoDCRKey are set afterwards and Update below reaches the same row.
        Assert.Equal(1, lobjRead.GetPrintingDetails(301).Rows.Count)
        Assert.Equal(llId, lobjRead.PrintID)
        Assert.Equal("K/301", lobjRead.AutoDCRKey)
        lobjRead.NoOfSheets = 6
        lobjRead.Update()
        lobjRead.GetPrintingDetails(301)
        ' NoOfSheets is a Short, hence 6S.
        Assert.Equal(6S, lobjRead.NoOfSheets)
    End Sub

    <Fact>
    Public Sub BackupHistoryListsPendingFilesUntilBackedUp()
        ' These proposals get folders F31 and F32 in the template table, and that is where the
        ' pending list's FolderName comes from.
        AddProposal(31, 131, 1, Now, 2, 0)
        AddProposal(32, 132, 1, Now, 2, 0)
        For Each liProposal As Integer In {31, 32}
            Dim lobjHistory As New BP_BackupHistory With {.ProposalId = liProposal, .Status = 0, .BackupDate = #7/1/2024#}
            ' Status 0 marks each history row as waiting, so both appear in the pending list.
            lobjHistory.Add()
        Next
        Dim lobjBackup As New BP_BackupHistory
        Dim lobjPending As DataTable = lobjBackup.PendingFilesForBackup().Tables(0)
        Assert.Equal(2, lobjPending.Rows.Count)
        Assert.Equal("F31", lobjPending.Select("ProposalId = 31")(0)("FolderName"))

        ' Add on an existing proposal only changes its status.
        Dim lobjDone As New BP_BackupHistory With {.ProposalId = 31, .Status = 1}
        lobjDone.Add()
        ' Proposal 31 now has status 1 and drops out, leaving 32 as the only pending row.
        Assert.Equal(32, CInt(lobjBackup.PendingFilesForBackup().Tables(0).Rows(0)("ProposalId")))

        ' An id list with anything but digits, commas and spaces updates nothing; a clean one does.
        lobjBackup.Status = 1
        ' UpdateByProposalId writes the Status and BackupDate set on this object to each proposal
        ' in the list.
        lobjBackup.BackupDate = #7/2/2024#
        lobjBackup.UpdateByProposalId("32;")
        Assert.Equal(1, lobjBackup.PendingFilesForBackup().Tables(0).Rows.Count)
        lobjBackup.UpdateByProposalId("31, 32")
        ' "31, 32" gives 32 status 1 as well, so the pending list is empty.
        Assert.Equal(0, lobjBackup.PendingFilesForBackup().Tables(0).Rows.Count)
    End Sub

End Class
