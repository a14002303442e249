Imports Xunit

''' <summary>
''' Citizen interaction (complaints, proposal feedback, public notices, meetings, events), run through
''' the library's classes against the database stand-in.
''' </summary>
Public Class CitizenTests

    ''' <summary>
    ''' Each test starts with these five tables emptied, since xUnit creates a fresh instance of the
    ''' class per test.
    ''' </summary>
    Public Sub New()
        Empty("B_ComplainRegister", "BP_ProposalFeedback", "BP_ProposalNotice", "MeetingDetails", "tbl_Events")
    End Sub

    ''' <summary>
    ''' Every complaint gets LocationId 6 and a reference built from its city; only the city and the
    ''' status differ, which is what the filters below tell apart.
    ''' </summary>
    Private Shared Function AddComplaint(ByVal psCity As String, ByVal piStatus As Integer) As B_ComplainRegister
        Dim lobjComplaint As New B_ComplainRegister With {.RefNumber = "C/" & psCity, .Name = "Asha", .Address = "Lane 4", .MobileNo = "98",
            .EmailID = "a@x", .CreatedOn = #3/1/2024 10:30:00 AM#, .IssueDescription = "Unauthorised floor", .City = psCity,
            .Status = piStatus, .ResolvedBy = "", .Remarks = "", .LocationId = 6}
        lobjComplaint.Save()
        Return lobjComplaint
    End Function

    ''' <summary>
    ''' Every feedback has Type 1, LocationID 6 and TargetPostID 8, and a file number ending in its
    ''' proposal ID, e.g. "BCP/12/70", which the file-number filter below matches.
    ''' </summary>
    Private Shared Function AddFeedBack(ByVal piProposalID As Integer, ByVal pdMeetingOn As Date) As BP_ProposalFeedBack
        Dim lobjFeedBack As New BP_ProposalFeedBack With {.ProposalID = piProposalID, .Type = 1, .SourceID = 2, .Name = "Ravi", .Address = "Ward 3",
            .PhoneNo = "99", .LocationID = 6, .FileNo = "BCP/12/" & piProposalID, .Subject = "Setback", .Remarks = "Too close",
            .TargetPostID = 8, .Status = BP_ProposalFeedBack.enStatus.Pending, .ResolvedRemarks = "", .CreatedOn = #1/2/2024#, .MeetingOn = pdMeetingOn}
        lobjFeedBack.AddFeedBack()
        Return lobjFeedBack
    End Function

    ''' <summary>
    ''' Keeps the row order of the first table, so an assertion on the returned array also checks
    ''' the order of the query's results.
    ''' </summary>
    Private Shared Function Ids(ByVal pobjData As DataSet) As Integer()
        Return pobjData.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ID"))).ToArray()
    End Function

    <Fact>
    Public Sub ComplaintIsSavedLoadedListedByStatusAndUpdated()
        Dim lobjPune As B_ComplainRegister = AddComplaint("Pune", 1)
        AddComplaint("Nashik", 2)
        Assert.True(lobjPune.Id > 0)
        Dim lobjRead As New B_ComplainRegister
        lobjRead.GetMyDetail(lobjPune.Id)
        Assert.Equal("Unauthorised floor", lobjRead.IssueDescription)
        ' The time of day in CreatedOn survives the round trip.
        Assert.Equal(#3/1/2024 10:30:00 AM#, lobjRead.CreatedOn)
        ' Only the Pune complaint has status 1 at this point.
        Assert.Equal({lobjPune.Id}, Ids(lobjRead.GetComplainByStatus("1")))
        ' The status list is passed as bare text and the city list already quoted, with or without
        ' the N prefix; with location "6" both complaints match.
        Assert.Equal(2, lobjRead.GetComplainByStatus("1, 2", "'Pune', N'Nashik'", "6").Tables(0).Rows.Count)

        lobjRead.Status = 2 : lobjRead.ResolvedBy = "Officer" : lobjRead.ResolvedOn = #3/9/2024#
        ' After this update both complaints have status 2.
        lobjRead.Update()
        Assert.Equal(2, lobjRead.GetComplainByStatus("2").Tables(0).Rows.Count)
        Dim lobjAgain As New B_ComplainRegister
        lobjAgain.GetMyDetail(lobjPune.Id)
        Assert.Equal("Officer", lobjAgain.ResolvedBy)
        Assert.Equal(#3/9/2024#, lobjAgain.ResolvedOn)
    End Sub

    <Fact>
    Public Sub ComplaintListRejectsUnquotedFilterText()
        AddComplaint("Pune", 1)
        ' An unquoted city makes the listing give Nothing instead of a DataSet.
        Assert.Null(New B_ComplainRegister().GetComplainByStatus("", "Pune"))
    End Sub

    <Fact>
    Public Sub FeedBackIsAddedLoadedListedAndResolved()
        Dim lobjFeedBack As BP_ProposalFeedBack = AddFeedBack(70, #1/15/2024#)
        AddFeedBack(71, #1/15/2024#)
        Assert.True(lobjFeedBack.ID > 0)
        Dim lobjRead As New BP_ProposalFeedBack
        ' The second key has to match the proposal; with proposal 71 nothing loads and ID stays 0.
        lobjRead.GetMyDetail(lobjFeedBack.ID, 71)
        Assert.Equal(0, lobjRead.ID)
        lobjRead.GetMyDetail(lobjFeedBack.ID, 70)
        Assert.Equal("Setback", lobjRead.Subject)
        Assert.Equal(BP_ProposalFeedBack.enStatus.Pending, lobjRead.Status)

        lobjRead.Status = BP_ProposalFeedBack.enStatus.Resolved : lobjRead.ResolvedRemarks = "Revised plan"
        lobjRead.Update()
        ' Only the resolved feedback comes back, since the one for proposal 71 is still pending.
        Assert.Equal({lobjFeedBack.ID}, Ids(lobjRead.GetAllFeedBack(piStatus:=BP_ProposalFeedBack.enStatus.Resolved)))
        ' The spaces around the file-number fragment do not stop the match, and target post 8 is
        ' shared, so the fragment alone singles out proposal 70.
        Assert.Equal({lobjFeedBack.ID}, Ids(lobjRead.GetAllFeedBack(psBCPNOLike:=" /12/70 ", piTargetPostID:=8)))
        ' Both feedbacks share type 1 and location 6.
        Assert.Equal(2, lobjRead.GetAllFeedBack(piType:=1, piLocationID:=6).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub DateRangeFilterCoversWholeDaysOnTheSqlBranch()
        ' The from-date's time is dropped to midnight and the to-date is carried to 23:59:59, both
        ' written month-day-year, so a whole day at each end is covered.
        Assert.Equal("  AND MeetingOn  BETWEEN  '01-15-2024 00:00:00.000' AND '01-20-2024 23:59:59.000'" & vbNewLine,
                     BP_ProposalFeedBack.DateRangeFilteration(#1/15/2024 9:00:00 AM#, #1/20/2024#, "MeetingOn"))
        ' Both dates at 1/1/1900 mean no range, giving an empty clause.
        Assert.Equal("", BP_ProposalFeedBack.DateRangeFilteration(#1/1/1900#, #1/1/1900#, "MeetingOn"))

        Dim liStart As Integer = AddFeedBack(70, #1/15/2024#).ID
        ' Six in the evening on the end date still falls inside the range because the end runs to
        ' 23:59:59.
        Dim liEnd As Integer = AddFeedBack(70, #1/20/2024 6:00:00 PM#).ID
        Dim liAfter As Integer = AddFeedBack(70, #1/21/2024#).ID
        Dim lobjList As New BP_ProposalFeedBack
        ' The first positional argument is the proposal ID; the 1/21 entry lies past the end of
        ' the range.
        Assert.Equal({liStart, liEnd}, Ids(lobjList.GetAllFeedBack(70, pdFromDate:=#1/15/2024#, pdToDate:=#1/20/2024#)))
        ' An end date left unset (Date.MinValue) runs up to today.
        Assert.Equal({liEnd, liAfter}, Ids(lobjList.GetAllFeedBack(70, pdFromDate:=#1/16/2024#, pdToDate:=Date.MinValue)))
        ' So does an end date left at its 1/1/1900 default.
        Assert.Equal({liEnd, liAfter}, Ids(lobjList.GetAllFeedBack(70, pdFromDate:=#1/16/2024#)))
    End Sub

    <Fact>
    Public Sub NoticeIsSavedListedUpdatedAndDeleted()
        Dim lobjNotice As New BP_ProposalNotice With {.ProposalId = 70, .MsgID = 5, .Publisher = "Daily News", .PublishOn = #2/1/2024#,
            .PublishBy = 9, .CreatedOn = #1/30/2024#, .NotificationNo = "N/1", .NotificationDate = #1/29/2024#, .Size = 12.5, .Rate = 40, .Amount = 500}
        lobjNotice.Save()
        Assert.True(lobjNotice.Id > 0)
        Dim lobjRead As New BP_ProposalNotice
        Assert.Equal(1, lobjRead.GetDetailsByProposalId(70, 5).Tables(0).Rows.Count)
        ' GetDetailsByProposalId also loads the found row into the object, so its properties can
        ' be read straight after.
        Assert.Equal("Daily News", lobjRead.Publisher)
        Assert.Equal(12.5, lobjRead.Size)

        lobjRead.Amount = 650 : lobjRead.Publisher = "Evening Post"
        ' Update rewrites the row with the Id loaded above.
        lobjRead.Update()
        Dim lobjAgain As New BP_ProposalNotice
        Assert.Equal(1, lobjAgain.GetDetailsById(lobjNotice.Id, 70).Tables(0).Rows.Count)
        Assert.Equal(650, lobjAgain.Amount)
        Assert.Equal("Evening Post", lobjAgain.Publisher)
        lobjAgain.DeleteById(lobjNotice.Id)
        ' With only the proposal ID given, no notice remains after the delete.
        Assert.Equal(0, lobjAgain.GetDetailsByProposalId(70).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub MeetingIsSavedListedUpdatedAndDeleted()
        Dim lobjMeeting As New MeetingDetails With {.MeetingNumber = "M/1", .MeetingDate = #4/10/2024 11:00:00 AM#, .Subject = "Layouts",
            .Location = "Hall", .MeetingStatus = MeetingDetails.enMeetingStatus.Pending, .NoticeStatus = MeetingDetails.enNoticeStatus.Draft,
            .AgendaSubject = "Agenda", .AttachmentID = 33, .NoticeNumber = "", .ChairmanRemarks = "",
            .SentToChairman = MeetingDetails.enSentToChairman.NotSent, .MeetingType = MeetingDetails.enMeetingType.Layout}
        ' SaveData returns True on success and gives a new meeting its ID.
        Assert.True(lobjMeeting.SaveData())
        Dim liFirst As Integer = lobjMeeting.ID
        Assert.True(liFirst > 0)
        ' The second meeting sets no date or status, and shares AttachmentID 33, the value passed
        ' to GetMeetingList below.
        Dim lobjSecond As New MeetingDetails With {.MeetingNumber = "M/2", .Subject = "Buildings", .AttachmentID = 33}
        lobjSecond.SaveData()

        Dim lobjRead As New MeetingDetails
        lobjRead.GetMyDetail(liFirst)
        Assert.Equal("Layouts", lobjRead.Subject)
        Assert.Equal(MeetingDetails.enSentToChairman.NotSent, lobjRead.SentToChairman)
        Assert.Equal(MeetingDetails.enMeetingType.Layout, lobjRead.MeetingType)
        lobjRead.MeetingStatus = MeetingDetails.enMeetingStatus.Completed
        ' With ID already loaded by GetMyDetail, SaveData changes the existing row; the list below
        ' still holds two meetings.
        Assert.True(lobjRead.SaveData())
        Dim ldtList As DataTable = lobjRead.GetMeetingList(33)
        ' The later-saved meeting comes first in the list.
        Assert.Equal({lobjSecond.ID, liFirst}, ldtList.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ID"))).ToArray())
        ' The Completed status is stored as 1.
        Assert.Equal(1, CInt(ldtList.Rows(1)("MeetingStatus")))

        ' Delete returns True and removes only the given meeting.
        Assert.True(lobjRead.Delete(liFirst))
        Assert.Equal(1, lobjRead.GetMeetingList(33).Rows.Count)
    End Sub

    <Fact>
    Public Sub EventIsSavedListedByStatusAndCompleted()
        Dim lobjEvent As New tbl_Events With {.PersonId = 12, .EventType = tbl_Events.enEventType.General, .EventDate = #5/5/2024#,
            .Description = "Site visit due", .Status = tbl_Events.enEventStatus.Pending, .ProcessId = 3}
        lobjEvent.Save()
        ' Events are listed per person and status.
        Dim lobjRows As DataTable = lobjEvent.GetEventList(12, tbl_Events.enEventStatus.Pending).Tables(0)
        Assert.Equal("Site visit due", lobjRows.Rows(0)("Description"))

        lobjEvent.Status = tbl_Events.enEventStatus.Complete
        ' Changing the status moves the event from the pending list to the complete list.
        lobjEvent.Update()
        Assert.Equal(0, lobjEvent.GetEventList(12, tbl_Events.enEventStatus.Pending).Tables(0).Rows.Count)
        Assert.Equal(1, lobjEvent.GetEventList(12, tbl_Events.enEventStatus.Complete).Tables(0).Rows.Count)
    End Sub

End Class
