Imports Xunit

''' <summary>
''' Allocation policies and their member groups (round-robin rounds, random pick), post-wise
''' allotment counters and the stays of a file at a post, run against the database stand-in.
''' </summary>
Public Class AllocationTests

    ''' <summary>
    ''' xUnit creates a new instance for every test, so Empty is called on these tables before each
    ''' one. Counts asserted later, such as one policy for OrgID 4 or two allocations in iteration
    ''' 1, assume nothing is left over from another test.
    ''' </summary>
    Public Sub New()
        Empty("BPM_FlowAlotPolicy", "BPM_FlowPolicyGroup", "BPM_PolicyGrpAllocation", "B_PropAllotment",
              "B_PropAllotmentDetails", "Mst_Holiday", "Mst_Post", "Person", "Designation")
    End Sub

    ''' <summary>
    ''' Every policy made here belongs to OrgID 4 and starts at CurIterNum 1. That is why the tests
    ''' list policies with GetList(4) and expect allocations stamped with iteration 1. Save must
    ''' answer True or the test fails at once.
    ''' </summary>
    Private Shared Function NewPolicy() As BPM_FlowAlotPolicy
        Dim lobjPolicy As New BPM_FlowAlotPolicy With {.SerCls = 1, .SerType = 2, .SerSubType = 3, .PName = "Building plans",
            .Condition = "Area<500", .CreatedOn = #1/10/2024#, .ValidityDate = #12/31/2030#, .CreatedBy = 9, .OrgID = 4, .IsActive = 1, .CurIterNum = 1}
        Assert.True(lobjPolicy.Save())
        Return lobjPolicy
    End Function

    ''' <summary>
    ''' A new member starts free, with IsAlloted True read back as 1, and its post comes from the
    ''' person: piAuthID 3 gives AuthPostID 103. The returned ID is the one Save assigned, and
    ''' callers use designation 31 for members that GetFlowPolicyGroup should consider.
    ''' </summary>
    Private Shared Function NewMember(ByVal piPolicyID As Integer, ByVal piDesignationID As Integer, ByVal piAuthID As Integer, Optional ByVal pbActive As Boolean = True) As Integer
        Dim lobjMember As New BPM_FlowPolicyGroup With {.PolicyID = piPolicyID, .DesignationID = piDesignationID, .AuthID = piAuthID,
            .AuthPostID = piAuthID + 100, .IsAlloted = True, .IsActive = pbActive, .Priority = 1}
        Assert.True(lobjMember.Save())
        Return lobjMember.ID
    End Function

    ''' <summary>
    ''' IsAlloted takes three values in these tests: 1 for a free member, 2 while TempAllocate holds
    ''' it, and 0 once Allocate has given it a file.
    ''' </summary>
    Private Shared Function Member(ByVal piID As Integer) As DataRow
        Return Row("SELECT IsAlloted, TotalReceived FROM BPM_FlowPolicyGroup WHERE ID = @p0", piID)
    End Function

    <Fact>
    Public Sub PolicyGroupMemberIsCheckedSavedListedAndDeactivated()
        ' The designation, person and post rows exist so GetList can show their names; the person
        ' is stored as "Asha$Rao" and GetList returns the name with a space in place of the dollar
        ' sign.
        Dim liDesignation As Integer = Run("INSERT INTO Designation (DesignationName) VALUES (@p0) RETURNING DesignationID", "Junior Engineer")
        Dim liPerson As Integer = Run("INSERT INTO Person (Name) VALUES (@p0) RETURNING PersonId", "Asha$Rao")
        Dim liPost As Integer = Run("INSERT INTO Mst_Post (PostName) VALUES (@p0) RETURNING ID", "JE Ward 2")
        Dim lobjMember As New BPM_FlowPolicyGroup With {.PolicyID = 7, .DesignationID = liDesignation, .AuthID = liPerson,
            .AuthPostID = liPost, .IsAlloted = True, .IsActive = True, .TotalReceived = 0, .Priority = 2}
        ' Check answers False before Save and True after for the same policy, designation, person
        ' and post, so it tells whether such a member is already stored.
        Assert.False(lobjMember.Check(7, liDesignation, liPerson, liPost))
        Assert.True(lobjMember.Save())
        Assert.True(lobjMember.Check(7, liDesignation, liPerson, liPost))

        ' GetList(7) returns only the members of policy 7, and IsAlloted True comes back as 1.
        Dim lobjList As DataTable = lobjMember.GetList(7)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("Asha Rao", lobjList.Rows(0)("PersonName"))
        Assert.Equal("Junior Engineer", lobjList.Rows(0)("DesignationName"))
        Assert.Equal("JE Ward 2", lobjList.Rows(0)("PostName"))
        Assert.Equal(1, CInt(lobjList.Rows(0)("IsAlloted")))

        ' Update writes IsActive, and GetList still returns the deactivated member, with IsActive
        ' 0, rather than dropping it.
        lobjMember.IsActive = False
        Assert.True(lobjMember.Update())
        Assert.Equal(0, CInt(lobjMember.GetList(7).Rows(0)("IsActive")))
    End Sub

    <Fact>
    Public Sub PolicyIsSavedUpdatedAndAllocatesAFileToAMember()
        Dim lobjPolicy As BPM_FlowAlotPolicy = NewPolicy()
        Dim liMember As Integer = NewMember(lobjPolicy.ID, 31, 1)
        lobjPolicy.Condition = "Area<1000"
        Assert.True(lobjPolicy.Update())
        ' GetList takes the OrgID, 4 here, and shows the Condition that Update wrote.
        Dim lobjList As DataTable = lobjPolicy.GetList(4)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("Area<1000", lobjList.Rows(0)("Condition"))
        Assert.Equal("Building plans", lobjList.Rows(0)("PName"))

        ' With one free active member in designation 31 it must be the pick; TempAllocate holds
        ' it, Allocate records proposal 501 and flow 701 against it, and
        ' CheckAndUpdateForNewIteration answers True.
        Dim lobjPick As DataRow = lobjPolicy.GetFlowPolicyGroup(501, 601, "31")
        Assert.Equal(liMember, CInt(lobjPick("ID")))
        Assert.True(lobjPolicy.TempAllocate(liMember))
        Assert.True(lobjPolicy.Allocate(liMember, 501, 601, 701))
        Assert.True(lobjPolicy.CheckAndUpdateForNewIteration(lobjPolicy.ID))

        Dim lobjAllocation As DataRow = Row("SELECT * FROM BPM_PolicyGrpAllocation WHERE PGroupID = @p0", liMember)
        Assert.Equal(501, CInt(lobjAllocation("ProposalID")))
        Assert.Equal(701, CInt(lobjAllocation("FlowID")))
        ' The allocation carries the iteration that was current when Allocate ran, 1, and after
        ' Allocate the member's TotalReceived reads 1.
        Assert.Equal(1, CInt(lobjAllocation("IterationNum")))
        Assert.Equal(1, CInt(Member(liMember)("TotalReceived")))
    End Sub

    <Fact>
    Public Sub RoundStaysOpenUntilEveryActiveMemberHasHadAFile()
        Dim lobjPolicy As BPM_FlowAlotPolicy = NewPolicy()
        Dim liFirst As Integer = NewMember(lobjPolicy.ID, 31, 1)
        Dim liSecond As Integer = NewMember(lobjPolicy.ID, 31, 2)
        ' The inactive third member is never picked, but the end of this test shows it is reset
        ' with the others when a round closes.
        Dim liInactive As Integer = NewMember(lobjPolicy.ID, 31, 3, False)

        ' The pick may be either active member, so the other one is worked out from whichever came
        ' back.
        Dim liPicked As Integer = lobjPolicy.GetFlowPolicyGroup(501, 601, "31")("ID")
        Dim liOther As Integer = If(liPicked = liFirst, liSecond, liFirst)
        lobjPolicy.TempAllocate(liPicked)
        Assert.Equal(2, CInt(Member(liPicked)("IsAlloted")))
        lobjPolicy.Allocate(liPicked, 501, 601, 701)
        lobjPolicy.CheckAndUpdateForNewIteration(lobjPolicy.ID)
        ' The other member is still free: the round goes on and only it can be picked.
        Assert.Equal(0, CInt(Member(liPicked)("IsAlloted")))
        Assert.Equal(liOther, CInt(lobjPolicy.GetFlowPolicyGroup(502, 602, "31")("ID")))

        ' A member held (2) keeps the round open too.
        lobjPolicy.TempAllocate(liOther)
        ' A held member counts as neither free nor done, so the round stays open, and with no
        ' member at 1 left GetFlowPolicyGroup answers Nothing.
        lobjPolicy.CheckAndUpdateForNewIteration(lobjPolicy.ID)
        Assert.Equal(2, CInt(Member(liOther)("IsAlloted")))
        Assert.Null(lobjPolicy.GetFlowPolicyGroup(502, 602, "31"))

        ' Once every active member has had a file, all are freed and the iteration number goes up.
        lobjPolicy.Allocate(liOther, 502, 602, 702)
        lobjPolicy.CheckAndUpdateForNewIteration(lobjPolicy.ID)
        ' The inactive member is reset to 1 as well, though it took no part in the round.
        For Each liID As Integer In {liFirst, liSecond, liInactive}
            Assert.Equal(1, CInt(Member(liID)("IsAlloted")))
        Next
        Assert.Equal(2, CInt(lobjPolicy.GetList(4).Rows(0)("CurIterNum")))
        ' COUNT comes back as a Long, hence 2L; both allocations of the closed round, proposals
        ' 501 and 502, keep IterationNum 1 after CurIterNum moves to 2.
        Assert.Equal(2L, Run("SELECT COUNT(*) FROM BPM_PolicyGrpAllocation WHERE IterationNum = 1"))
    End Sub

    <Fact>
    Public Sub RandomPickIsAlwaysAFreeActiveMemberOfTheDesignation()
        Dim lobjPolicy As BPM_FlowAlotPolicy = NewPolicy()
        ' The three free members of designation 31 are the only valid answers. The fourth is taken
        ' out by Allocate alone, without TempAllocate, one member is inactive and one belongs to
        ' designation 32, so a draw outside the list would show that one of these filters failed.
        Dim lobjFree As New List(Of Integer) From {NewMember(lobjPolicy.ID, 31, 1), NewMember(lobjPolicy.ID, 31, 2), NewMember(lobjPolicy.ID, 31, 3)}
        Dim liTaken As Integer = NewMember(lobjPolicy.ID, 31, 4)
        lobjPolicy.Allocate(liTaken, 500, 600, 700)
        NewMember(lobjPolicy.ID, 31, 5, False)
        NewMember(lobjPolicy.ID, 32, 6)
        ' Twenty draws give the random pick many chances to land on an excluded member.
        For liTry As Integer = 1 To 20
            Assert.Contains(CInt(lobjPolicy.GetFlowPolicyGroup(501, 601, "31")("ID")), lobjFree)
        Next
        ' No free member of the designation: nothing is picked.
        Assert.Null(lobjPolicy.GetFlowPolicyGroup(501, 601, "33"))
    End Sub

    <Fact>
    Public Sub PostAllotmentIsPickedByLoadLoadedAndUpdated()
        Dim liDesignation As Integer = Run("INSERT INTO Designation (DesignationName) VALUES (@p0) RETURNING DesignationID", "Draftsman")
        Dim lsInsert As String = "INSERT INTO B_PropAllotment (DesignId, PostId, Priority, Status, TotalFileReceived, TotalFileInHand, TotalFileClear, TotalFileOnHold)" &
            " VALUES (@p0, @p1, @p2, @p3, 0, @p4, 0, @p5) RETURNING Id"
        ' Load here is TotalFileInHand plus TotalFileOnHold: 4 + 2 = 6 at post 11, 3 + 1 = 4 at
        ' post 12 and 1 + 3 = 4 at post 13, so post 11 loses outright.
        Dim liBusy As Integer = Run(lsInsert, liDesignation, 11, 1, 0, 4, 2)
        Dim liLowPriority As Integer = Run(lsInsert, liDesignation, 12, 2, 0, 3, 1)
        Dim liHighPriority As Integer = Run(lsInsert, liDesignation, 13, 1, 1, 1, 3)
        ' The person sits at post 12, so GetAllAlloties can name who holds that allotment; the
        ' stored dollar sign comes back as a space.
        Run("INSERT INTO Person (Name, PostID) VALUES (@p0, @p1) RETURNING PersonId", "Ravi$Kumar", 12)

        ' 4 in hand and on hold at posts 12 and 13: the lower Priority wins the tie.
        Dim lobjAllotment As New B_PropAllotment
        ' GetPriorityList loads the chosen row into the object itself, setting Id and PostId.
        lobjAllotment.GetPriorityList(liDesignation)
        Assert.Equal(liHighPriority, lobjAllotment.Id)
        Assert.Equal(13, lobjAllotment.PostId)
        ' Post 13's row has Status 1, and GetDetailByPostId leaves Id at 0 for it; post 12's row,
        ' with Status 0, loads. GetPriorityList chose post 13 regardless of its Status.
        lobjAllotment.GetDetailByPostId(13)
        Assert.Equal(0, lobjAllotment.Id)
        lobjAllotment.GetDetailByPostId(12)
        Assert.Equal(liLowPriority, lobjAllotment.Id)

        ' Update writes the counters of the row last loaded, post 12's, and a fresh object that
        ' reads it by Id with GetMyDetails sees them.
        lobjAllotment.TotalFileReceived = 1
        lobjAllotment.TotalFileInHand = 4
        lobjAllotment.Update()
        Dim lobjRead As New B_PropAllotment
        lobjRead.GetMyDetails(liLowPriority)
        Assert.Equal(4, lobjRead.TotalFileInHand)
        Assert.Equal(1, lobjRead.TotalFileReceived)
        Assert.Equal(12, lobjRead.PostId)

        ' GetAllList returns all three rows whatever their Status.
        Assert.Equal(3, lobjRead.GetAllList().Tables(0).Rows.Count)
        Dim lobjAlloties As DataTable = lobjRead.GetAllAlloties().Tables(0)
        Assert.Equal("Ravi Kumar", lobjAlloties.Select("Id = " & liLowPriority)(0)("Name"))
        ' The post 11 row has no Person at that post, yet it is still listed with its designation
        ' name.
        Assert.Equal("Draftsman", lobjAlloties.Select("Id = " & liBusy)(0)("DesignationName"))
    End Sub

    ''' <summary>
    ''' InwardDate and OutwardDate start equal, so a new stay has no elapsed time until a test moves
    ''' OutwardDate; Save returns the new Id, which must be positive.
    ''' </summary>
    Private Shared Function NewStay(ByVal piParentId As Integer, ByVal pdtInward As Date) As B_PropAllotmentDetails
        Dim lobjStay As New B_PropAllotmentDetails With {.ParentId = piParentId, .ProposalId = 501, .FileNo = "BP/501/2024",
            .InwardDate = pdtInward, .OutwardDate = pdtInward, .Status = 1}
        Assert.True(lobjStay.Save() > 0)
        Return lobjStay
    End Function

    <Fact>
    Public Sub FileStayIsSavedClosedAndListed()
        Dim liParent As Integer = Run("INSERT INTO B_PropAllotment (DesignId, PostId, Priority, Status, TotalFileReceived, TotalFileInHand, TotalFileClear, TotalFileOnHold)" &
                                      " VALUES (5, 12, 1, 0, 0, 0, 0, 0) RETURNING Id")
        NewStay(liParent, #3/1/2024 9:00:00 AM#)
        Dim lobjStay As New B_PropAllotmentDetails
        ' The stay is found by proposal, parent, post and Status together, so once its Status
        ' becomes 2 it has to be read with 2.
        lobjStay.GetDetailByProposalId(501, liParent, 12, 1)
        Assert.True(lobjStay.Id > 0)
        Assert.Equal("BP/501/2024", lobjStay.FileNo)

        ' From 1 March 9:00 to 4 March 11:30 is 3 days 2 hours 30 minutes, and with no holidays
        ' stored TotalDays is 3.
        lobjStay.OutwardDate = #3/4/2024 11:30:00 AM#
        lobjStay.Status = 2
        lobjStay.Update()
        lobjStay.GetDetailByProposalId(501, liParent, 12, 2)
        Assert.Equal(#3/4/2024 11:30:00 AM#, lobjStay.OutwardDate)
        Assert.Equal(3, lobjStay.TotalDays)

        Dim lobjHeld As B_PropAllotmentDetails = NewStay(liParent, #3/5/2024#)
        lobjHeld.Status = 3
        lobjHeld.UpdateOnHold()
        ' With no status list both stays come back: the closed one at Status 2 and the held one at
        ' Status 3.
        Assert.Equal(2, lobjStay.GetDetailListByParentId(liParent, 12).Tables(0).Rows.Count)
        ' The status list is text, and spaces around the numbers are accepted; 9 matches nothing
        ' here, which leaves only the held stay.
        Dim lobjHeldList As DataTable = lobjStay.GetDetailListByParentId(liParent, 12, " 3, 9").Tables(0)
        Assert.Equal(1, lobjHeldList.Rows.Count)
        Assert.Equal(lobjHeld.Id, CInt(lobjHeldList.Rows(0)("Id")))
        ' The post is a filter too: post 99 has no stays under this parent.
        Assert.Equal(0, lobjStay.GetDetailListByParentId(liParent, 99).Tables(0).Rows.Count)
        ' A status list that is not whole numbers is logged and answered with Nothing.
        Assert.Null(lobjStay.GetDetailListByParentId(liParent, 12, "1,,2"))
        ' A stay stored without a file number cannot be loaded, and the caller is told so.
        Run("INSERT INTO B_PropAllotmentDetails (ParentId, ProposalId, InwardDate, OutwardDate, Status) VALUES (@p0, 502, @p1, @p1, 1)", liParent, #3/6/2024#)
        Assert.ThrowsAny(Of Exception)(Function() lobjStay.GetDetailByProposalId(502, liParent, 12, 1))
    End Sub

    <Fact>
    Public Sub ElapsedTimeIsDaysHoursMinutesLessTheStaysHolidays()
        ' From 14 March 10:00 to 18 March 12:45 is 4 days 2 hours 45 minutes.
        Dim lobjStay As B_PropAllotmentDetails = NewStay(1, #3/14/2024 10:00:00 AM#)
        lobjStay.OutwardDate = #3/18/2024 12:45:00 PM#
        lobjStay.Update()
        Assert.Equal({4, 2, 45}, {lobjStay.TotalDays, lobjStay.TotalHrs, lobjStay.TotalMinutes})

        ' Update counts the holidays from InwardDate to OutwardDate: 15 and 16 March, not today's.
        For Each ldtHoliday As Date In {#3/15/2024#, #3/16/2024#, Today}
            Run("INSERT INTO Mst_Holiday (HolidayDate, HolidayName) VALUES (@p0, 'Holiday') RETURNING ID", ldtHoliday)
        Next
        ' Update recounts the stored holidays each time it runs: the two in range take the days
        ' from 4 to 2 and leave hours and minutes alone.
        lobjStay.Update()
        Assert.Equal({2, 2, 45}, {lobjStay.TotalDays, lobjStay.TotalHrs, lobjStay.TotalMinutes})

        ' Fewer days than holidays: the day count stops at zero.
        lobjStay.InwardDate = #3/15/2024 9:00:00 AM#
        lobjStay.OutwardDate = #3/16/2024 2:15:00 PM#
        ' From 15 March 9:00 to 16 March 14:15 is 1 day 5 hours 15 minutes; both holidays lie in
        ' range, so 1 − 2 would give −1, and the day count is held at 0.
        lobjStay.Update()
        Assert.Equal({0, 5, 15}, {lobjStay.TotalDays, lobjStay.TotalHrs, lobjStay.TotalMinutes})
        ' Reading the row back shows that Update stores the same three values it sets on the
        ' object.
        Dim lobjRow As DataRow = Row("SELECT TotalDays, TotalHrs, TotalMinutes FROM B_PropAllotmentDetails WHERE Id = @p0", lobjStay.Id)
        Assert.Equal({0, 5, 15}, {CInt(lobjRow(0)), CInt(lobjRow(1)), CInt(lobjRow(2))})
    End Sub

End Class
