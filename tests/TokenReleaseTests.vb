Imports Xunit

''' <summary>
''' The automatic-scrutiny token queue (numbering per day, supersede, busy-token string, queued
''' files) and the AutoDCR software releases with their person mappings, run through the library's
''' classes against the database stand-in. All dates are fixed.
''' </summary>
Public Class TokenReleaseTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for every Fact, so this runs before each test; the
    ''' token numbers of 1 and the row counts asserted below hold only because these tables start
    ''' empty.
    ''' </summary>
    Public Sub New()
        Empty("B_TokenAssignment", "B_AutoDCRRelease", "B_AutoDCRMapping", "ELLANO_TemplateProposals",
              "BP_Proposal_Status", "B_ProjectDetails", "Organisation")
    End Sub

    ''' <summary>A proposal (run key "K/id", folder "F id") with its status row for automatic scrutiny.</summary>
    Private Shared Sub AddProposal(ByVal piProposalId As Integer, ByVal piAutoScrutinyStatus As Short, ByVal psQueueNumber As String)
        ' The values bind as @p0..@p3 in order, so proposal 701 gets TempNo "T-701", folder "F701"
        ' and run key "K/701"; CaseType is the literal 'N' that the day's token list reads back.
        Run("INSERT INTO ELLANO_TemplateProposals (ProposalID, BCPNO, TempNo, CaseType, RevNo, FolderName, AutoDCRRunKey) VALUES (@p0, '', @p1, 'N', '0', @p2, @p3)",
            piProposalId, "T-" & piProposalId, "F" & piProposalId, "K/" & piProposalId)
        ' AutoScrutinyStatus and QueueNumber are what the queued-file and busy-token queries
        ' filter on, so each test sets them per proposal.
        Dim lobjStatus As New BP_Proposal_Status With {.ProposalID = piProposalId, .AutoScrutinyStatus = piAutoScrutinyStatus,
            .QueueNumber = psQueueNumber, .ScrutinyMode = 0}
        lobjStatus.Add()
    End Sub

    Private Shared Function AddToken(ByVal piProposalId As Integer, ByVal pdtDate As Date) As B_TokenAssignment
        Dim lobjToken As New B_TokenAssignment With {.ProposalId = piProposalId, .TokenDate = pdtDate, .TokenStatus = 0, .ScrutinyRemarks = ""}
        ' The number is counted from the tokens already saved for that day, so tokens here are
        ' saved one at a time, each before the next number is asked for.
        lobjToken.TokenNo = lobjToken.GetNextTokenNo(pdtDate)
        ' Save gives the token its Id, which the tests compare against later lookups.
        lobjToken.Save()
        Return lobjToken
    End Function

    <Fact>
    Public Sub TokenIsGivenQueuedAndUpdated()
        AddProposal(701, 1, "Q1")
        Dim lobjToken As B_TokenAssignment = AddToken(701, #3/15/2024 10:00:00 AM#)
        Assert.True(lobjToken.Id > 0)
        ' The table is empty, so the first token of the day is number 1.
        Assert.Equal(1, lobjToken.TokenNo)

        Dim lobjRead As New B_TokenAssignment
        lobjRead.GetTokenDetailByProposalId(701)
        Assert.Equal(lobjToken.Id, lobjRead.Id)
        Assert.Equal(#3/15/2024 10:00:00 AM#, lobjRead.TokenDate)

        ' Proposal 701 has status 1 and queue Q1, so it is the one file returned; its Path joins
        ' the folder "F701" and the run key with "/" turned into "_", giving "F701/K_701".
        Dim lobjFile As DataRow = lobjRead.GetSubmittedFiles_AutoScrutiny("1", True, "0", psQueueNumber:="Q1").Tables(0).Rows(0)
        Assert.Equal(701, CInt(lobjFile("ProposalID")))
        Assert.Equal("T-701", lobjFile("FileNo"))
        Assert.Equal("F701/K_701", lobjFile("Path"))
        ' With status list "2" nothing is returned, since the only proposal has auto-scrutiny
        ' status 1.
        Assert.Equal(0, lobjRead.GetSubmittedFiles_AutoScrutiny("2").Tables(0).Rows.Count)

        lobjRead.ScrutinyStartDate = #3/15/2024 11:00:00 AM#
        lobjRead.ScrutinyRemarks = "Done"
        lobjRead.ScrutinyStatus = 1
        lobjRead.TokenStatus = 1
        ' Update writes the scrutiny fields back by Id; the fresh instance loaded by GetMyDetail
        ' shows they reached the table, TokenStatus included as a Short.
        lobjRead.Update()
        Dim lobjAgain As New B_TokenAssignment
        lobjAgain.GetMyDetail(lobjToken.Id)
        Assert.Equal("Done", lobjAgain.ScrutinyRemarks)
        Assert.Equal(1S, lobjAgain.TokenStatus)
        Assert.Equal(#3/15/2024 11:00:00 AM#, lobjAgain.ScrutinyStartDate)
        Assert.Equal(1, lobjAgain.GetTokenList().Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub TokensAreNumberedPerDayAndANewTokenSupersedesTheOld()
        AddProposal(711, 1, "Q1")
        AddProposal(712, 1, "Q2")
        ' The second token is one second before midnight, so it still belongs to the first day and
        ' takes number 2, while the token at midnight of the next day restarts at 1.
        Dim lobjFirst As B_TokenAssignment = AddToken(711, #3/15/2024 9:00:00 AM#)
        Dim lobjSecond As B_TokenAssignment = AddToken(712, #3/15/2024 11:59:59 PM#)
        Dim lobjNextDay As B_TokenAssignment = AddToken(711, #3/16/2024#)
        Assert.Equal(2, lobjSecond.TokenNo)
        Assert.Equal(1, lobjNextDay.TokenNo)

        ' The older token of 711 is superseded (status 2) but still counts for its day.
        Dim lobjRead As New B_TokenAssignment
        ' With no status given, the latest token of 711, the next day's, is returned.
        lobjRead.GetTokenDetailByProposalId(711)
        Assert.Equal(lobjNextDay.Id, lobjRead.Id)
        ' Asking for status "2" finds the first token, which saving the new token for the same
        ' proposal marked as superseded.
        lobjRead.GetTokenDetailByProposalId(711, "2")
        Assert.Equal(lobjFirst.Id, lobjRead.Id)
        ' The first day holds the superseded token 1 and token 2, so the next is 3; a day with no
        ' tokens starts at 1.
        Assert.Equal(3, lobjRead.GetNextTokenNo(#3/15/2024#))
        Assert.Equal(1, lobjRead.GetNextTokenNo(#3/17/2024#))
        ' A proposal with no token resets Id to 0 instead of keeping the token loaded just before.
        lobjRead.GetTokenDetailByProposalId(713)
        Assert.Equal(0, lobjRead.Id)
    End Sub

    <Fact>
    Public Sub BusyTokensAreListedAsDateNumberAndRunKey()
        AddProposal(721, 1, "Q1")
        AddProposal(722, 1, "Q2")
        ' Proposal 723 has auto-scrutiny status 3, so the busy list below leaves its token out.
        AddProposal(723, 3, "Q3")
        AddToken(721, #3/15/2024 9:00:00 AM#)
        AddToken(722, #3/15/2024 9:30:00 AM#)
        AddToken(723, #3/15/2024 9:45:00 AM#)

        Dim lobjToken As New B_TokenAssignment
        ' The list comes as one string of "yyyymmdd-N (run key)" entries joined by " , "; it is
        ' split and sorted because the order of the entries is not fixed.
        Dim lsList() As String = Split(lobjToken.GetBussyTokenList(0, 1), " , ")
        Array.Sort(lsList)
        Assert.Equal({"20240315-1 (K/721)", "20240315-2 (K/722)"}, lsList)
        ' When nothing matches, the result is the empty string, not Nothing.
        Assert.Equal("", lobjToken.GetBussyTokenList(2, 1))
        ' The token list of a day carries the same "yyyymmdd-N" number and the proposal's case type.
        Dim lobjList As DataTable = lobjToken.GetTokenProposalList(#3/15/2024#, #3/15/2024#, "0").Tables(0)
        ' The day's list is not filtered by auto-scrutiny status, so all three tokens appear,
        ' 723's included.
        Assert.Equal(3, lobjList.Rows.Count)
        Assert.Equal("N", lobjList.Rows(0)("CaseType"))
        ' A range covering only the next day holds no token.
        Assert.Equal(0, lobjToken.GetTokenProposalList(#3/16/2024#, #3/16/2024#).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub QueuedFilesOfTheNewTablesCarryTheirOrganisation()
        Run("INSERT INTO Organisation (OrgID, OrgNm, OrgShortNm) VALUES (5, @p0, @p1)", "City Council", "CC")
        ' FileNo goes in as a bound text value; the proposal exists only in the project table,
        ' with OrgID 5 pointing at the organisation above.
        Run("INSERT INTO B_ProjectDetails (ProposalId, FileNo, TempNo, RevisionNo, FolderPath, CaseType, OrgID) VALUES (731, @p0, 'T-731', 2, 'P/731', 1, 5)", "BP/9")
        Dim lobjStatus As New BP_Proposal_Status With {.ProposalID = 731, .AutoScrutinyStatus = 1, .ScrutinyMode = 1}
        lobjStatus.Add()
        AddToken(731, #3/15/2024 9:00:00 AM#)

        ' NewTB reads the queue from B_ProjectDetails, so FileNo comes from there and ULB is the
        ' organisation's short name found through OrgID 5.
        Dim lobjFiles As DataTable = New B_TokenAssignment().GetSubmittedFiles_AutoScrutiny("1", enTabDbstructure:=B_TokenAssignment.enDBStructure.NewTB).Tables(0)
        Assert.Equal(1, lobjFiles.Rows.Count)
        Assert.Equal("BP/9", lobjFiles.Rows(0)("FileNo"))
        Assert.Equal("CC", lobjFiles.Rows(0)("ULB"))
        ' A status list that is not numbers is refused: the error is logged and Nothing comes back.
        Assert.Null(New B_TokenAssignment().GetSubmittedFiles_AutoScrutiny("1); DELETE FROM Organisation; --"))
    End Sub

    <Fact>
    Public Sub ReleaseIsSavedMappedListedAndDeleted()
        Dim lobjRelease As New B_AutoDCRRelease With {.VersionName = "AutoDCR 7.1", .URL = "http://dcr/7.1", .ToolTip = "Latest", .ImagePath = "img/71.png",
            .DisplayName = "AutoDCR", .ReleaseDate = #1/10/2024#, .ReleaseType = B_AutoDCRRelease.enReleaseType.AutoDCR}
        ' Save gives the release its VersionID, which the mapping then refers to.
        lobjRelease.Save()
        Assert.True(lobjRelease.VersionID > 0)
        Dim lobjMap As New B_AutoDCRMapping With {.VersionID = lobjRelease.VersionID, .PersonID = 41, .PostID = 3, .DesignationID = 9}
        lobjMap.Save()
        Assert.True(lobjMap.ID > 0)
        lobjMap.PostID = 4
        ' Update writes the PostID change from 3 to 4, which the fresh read confirms.
        lobjMap.Update()
        Dim lobjMapRead As New B_AutoDCRMapping
        lobjMapRead.GetMyDetail(lobjMap.ID)
        Assert.Equal(4, lobjMapRead.PostID)
        Assert.Equal(1, lobjMapRead.GetDetailByPersonId(41).Tables(0).Rows.Count)

        lobjRelease.ToolTip = "Stable"
        lobjRelease.Update()
        Dim lobjRead As New B_AutoDCRRelease
        lobjRead.GetMyDetail(lobjRelease.VersionID)
        Assert.Equal("Stable", lobjRead.ToolTip)
        Assert.Equal(B_AutoDCRRelease.enReleaseType.AutoDCR, lobjRead.ReleaseType)
        Assert.Equal(#1/10/2024#, lobjRead.ReleaseDate)
        ' The person's versions are found through the mapping rows, so person 41 sees the one
        ' release.
        Dim lobjVersions As DataTable = lobjRead.GetVersionByPersonId(41).Tables(0)
        Assert.Equal(1, lobjVersions.Rows.Count)
        Assert.Equal("AutoDCR 7.1", lobjVersions.Rows(0)("VersionName"))
        Assert.Equal(1, lobjRead.GetAllVersion().Tables(0).Rows.Count)

        ' The mapping is deleted before the release it refers to; afterwards neither table lists
        ' anything for the version.
        lobjMapRead.Delete(lobjMap.ID)
        lobjRead.Delete(lobjRelease.VersionID)
        Assert.Equal(0, lobjRead.GetMyAllDetail().Tables(0).Rows.Count)
        Assert.Equal(0, lobjMapRead.GetDetailByVersionId(lobjRelease.VersionID).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub NewReleaseSupersedesTheLastOfItsTypeAndTakesItsMappings()
        Dim lobjOld As New B_AutoDCRRelease With {.VersionName = "7.1", .ReleaseDate = #1/10/2024#, .ReleaseType = B_AutoDCRRelease.enReleaseType.AutoDCR}
        lobjOld.Save()
        For Each liPerson As Integer In {41, 42}
            Dim lobjMap As New B_AutoDCRMapping With {.VersionID = lobjOld.VersionID, .PersonID = liPerson, .PostID = 3, .DesignationID = 9}
            lobjMap.Save()
        Next
        ' A release of another type, saved between the two AutoDCR releases, shows that only the
        ' last release of the same type is superseded.
        Dim lobjPre As New B_AutoDCRRelease With {.VersionName = "Pre 2", .ReleaseDate = #1/20/2024#, .ReleaseType = B_AutoDCRRelease.enReleaseType.PreDCR}
        lobjPre.Save()
        Dim lobjNew As New B_AutoDCRRelease With {.VersionName = "7.2", .ReleaseDate = #2/1/2024#, .ReleaseType = B_AutoDCRRelease.enReleaseType.AutoDCR}
        ' Saving 7.2 sets ReleaseFlag 1 on 7.1, leaves the PreDCR release at 0, and copies 7.1's
        ' two mappings to 7.2 with their DesignationID 9; the PreDCR release gets none.
        lobjNew.Save()

        Dim lobjRead As New B_AutoDCRRelease
        lobjRead.GetMyDetail(lobjOld.VersionID)
        Assert.Equal(1, lobjRead.ReleaseFlag)
        lobjRead.GetMyDetail(lobjPre.VersionID)
        Assert.Equal(0, lobjRead.ReleaseFlag)
        Dim lobjCopied As DataTable = New B_AutoDCRMapping().GetDetailByVersionId(lobjNew.VersionID).Tables(0)
        Assert.Equal(2, lobjCopied.Rows.Count)
        Assert.Equal(9, CInt(lobjCopied.Rows(0)("DesignationID")))
        Assert.Equal(0, New B_AutoDCRMapping().GetDetailByVersionId(lobjPre.VersionID).Tables(0).Rows.Count)

        ' Person 42 is now mapped to 7.1 and 7.2; passing 1 narrows the list to the superseded
        ' 7.1.
        Assert.Equal(2, lobjRead.GetVersionByPersonId(42).Tables(0).Rows.Count)
        Dim lobjSuperseded As DataTable = lobjRead.GetVersionByPersonId(42, 1).Tables(0)
        Assert.Equal(1, lobjSuperseded.Rows.Count)
        Assert.Equal("7.1", lobjSuperseded.Rows(0)("VersionName"))
    End Sub

End Class
