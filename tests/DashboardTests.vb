Imports Xunit

''' <summary>
''' The proposal inbox and worklists (message reads, proposal lists with filters, pending work),
''' the office-hours inward date, the dashboard counts over the VW_* views and the cumulative state report,
''' run against the database stand-in.
''' </summary>
Public Class DashboardTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for every fact, so this constructor runs before
    ''' each test and hands the same table list to Empty. A test that starts writing to another
    ''' table needs that table added to this list.
    ''' </summary>
    Public Sub New()
        Empty("Message", "Message$Document", "Message_Flow", "Message_Flow_Target", "B_ProjectDetails",
              "ELLANO_TemplateProposals", "BP_Proposal_Status", "Person", "OrgPerson__Info", "Designation",
              "Org_Config", "Mst_Holiday", "BP_Proposal_AnnexureA1", "ELLANO_PrevSanctionData", "GlobalFSI_GARRATEC")
    End Sub

    ''' <summary>The named columns of a row, joined by commas.</summary>
    Private Shared Function Values(ByVal pobjRow As DataRow, ParamArray ByVal psColumns() As String) As String
        ' Each cell goes through CStr and the results are joined with no spaces, so an assert
        ' compares one text such as "1,1,0,1". A DBNull cell would make CStr throw, so only
        ' columns that hold values can be asked for.
        Return String.Join(",", Array.ConvertAll(psColumns, Function(lsColumn) CStr(pobjRow(lsColumn))))
    End Function

    ''' <summary>A proposal file (message piMsg, proposal piMsg - 100) from architect 40, sent to officer 77 at post 70.</summary>
    Private Shared Sub AddFile(ByVal piMsg As Integer, ByVal piMsgTyp As Integer, ByVal piState As Integer, ByVal psStatus As String,
                               Optional ByVal piDwgVerifyState As Integer = 0, Optional ByVal psFastTrackNo As String = "")
        ' The @p markers take the trailing arguments by position, so @p3 is the 3 June 2024 start
        ' used for both StartDate and MsgCreateDt. Source 40 is the architect whose counts the
        ' dashboard test reads.
        Run("INSERT INTO Message (MsgID, MsgTypID, MsgSubTypID, State, StartDate, MsgSrcId, MsgSrcClsId, MsgClsId, MsgSubClsId, MsgCreateDt, IsAssign) " &
            "VALUES (@p0, @p1, 0, @p2, @p3, 40, 5, 6, 1, @p3, 0)", piMsg, piMsgTyp, piState, #6/3/2024 9:00:00 AM#)
        Run("INSERT INTO Message$Document (DocId) VALUES (@p0)", piMsg)
        ' FlowID reuses the message id, so every file has exactly one flow, and its source is the
        ' same architect 40.
        Run("INSERT INTO Message_Flow (FlowID, MsgID, FlowStatus, MsgFlowSrcId) VALUES (@p0, @p0, 1, 40)", piMsg)
        ' Officer 77, post 70 and ResponderActive '1' are the values the tests pass as target,
        ' target post and responder filters.
        Run("INSERT INTO Message_Flow_Target (FlowID, MsgID, TargetId, TargetPostId, ResponderActive) VALUES (@p0, @p0, 77, 70, '1')", piMsg)
        ' The proposal id is the message id less 100, so file 701 is proposal 601; that is why the
        ' status updates below name ProposalID 601. The lists then report the temp number "T-701"
        ' as FileNo.
        Run("INSERT INTO B_ProjectDetails (ProposalId, DocId, FileNo, TempNo, ApplicantId, ConsultantID, OwnerName) VALUES (@p0, @p1, '', @p2, 40, 0, 'S. Patil')",
            piMsg - 100, piMsg, "T-" & piMsg)
        Run("INSERT INTO ELLANO_TemplateProposals (ProposalID, DocID, BCPNO, TempNo, InwardDate, ArchitectID, ProposalStatus, FastTrackNo) " &
            "VALUES (@p0, @p1, '', @p2, @p3, 40, @p4, @p5)", piMsg - 100, piMsg, "T-" & piMsg, #6/3/2024#, psStatus, psFastTrackNo)
        ' With DwgVerifyState left at 0 a file is not drawing-verified. Passing 2 is what makes
        ' file 703 count under DrawingVerified on the architect's dashboard.
        Run("INSERT INTO BP_Proposal_Status (ProposalID, IsPermanentReject, DwgVerifyState) VALUES (@p0, 0, @p1)", piMsg - 100, piDwgVerifyState)
    End Sub

    <Fact>
    Public Sub MessageIsReadInTheAskedStateAndAssigned()
        ' Only the columns this test reads are filled. State 2 is the state the reads below ask
        ' for, and class 6 is the value AssignData must carry into MsgClsId.
        Run("INSERT INTO Message (MsgID, MsgClsId, State, Subject, LastModified) VALUES (501, 6, 2, 'Inward', @p0)", #6/3/2024#)
        Dim lobjMessage As New BPIMC_Message
        ' The sort name is padded and in lower case, and the read still returns the message.
        Dim lobjData As DataSet = lobjMessage.GetMessageData_IMC(501, 2, " subject ", True)
        Assert.Equal("Inward", lobjData.Tables(0).Rows(0)("Subject"))
        ' The default state 0 leaves the message out; a sort name outside the column list only drops the order.
        Assert.Equal(0, lobjMessage.GetMessageData_IMC(501).Tables(0).Rows.Count)
        ' The row count of 1 also shows that Message still holds the message after the read.
        Assert.Equal(1, lobjMessage.GetMessageData_IMC(501, 2, "Subject; DELETE FROM Message").Tables(0).Rows.Count)
        ' AssignData takes the table from the first read and loads its row into the object's
        ' properties, which is where MsgClsId gets its value.
        lobjMessage.AssignData(lobjData.Tables(0))
        Assert.Equal(6, lobjMessage.MsgClsId)
    End Sub

    <Fact>
    Public Sub InwardDateFollowsOfficeHoursAndHolidays()
        ' WorkStart carries an AM suffix with no space, while WorkEnd is a bare 24-hour '18:00'.
        ' Both forms are read, and the later update checks the '06:00PM' form as well.
        Run("INSERT INTO Org_Config (WorkStart, WorkEnd) VALUES ('09:30AM', '18:00')")
        ' 12 June 2024 is the only holiday. Times on that day, or after closing on the 11th, roll
        ' on to 13 June.
        Run("INSERT INTO Mst_Holiday (HolidayDate) VALUES (@p0)", #6/12/2024#)
        Dim lobjConfig As New clsConfiguration
        ' Within hours the time stands; before opening it moves to 9:30; at closing hour up to the minute it stands.
        Assert.Equal(#6/10/2024 2:15:20 PM#, lobjConfig.GetInwardDate(#6/10/2024 2:15:20 PM#))
        ' Before opening the date keeps its seconds: 9:10:05 becomes 9:30:05, while 7:45:00
        ' becomes exactly 9:30:00.
        Assert.Equal(#6/10/2024 9:30:05 AM#, lobjConfig.GetInwardDate(#6/10/2024 9:10:05 AM#))
        Assert.Equal(#6/10/2024 9:30:00 AM#, lobjConfig.GetInwardDate(#6/10/2024 7:45:00 AM#))
        Assert.Equal(#6/10/2024 6:00:00 PM#, lobjConfig.GetInwardDate(#6/10/2024 6:00:00 PM#))
        ' After closing it moves to 9:30 next day; a holiday moves it on to the next working day at 9:30.
        Assert.Equal(#6/11/2024 9:30:00 AM#, lobjConfig.GetInwardDate(#6/10/2024 6:01:00 PM#))
        Assert.Equal(#6/11/2024 9:30:00 AM#, lobjConfig.GetInwardDate(#6/10/2024 10:00:00 PM#))
        Assert.Equal(#6/13/2024 9:30:00 AM#, lobjConfig.GetInwardDate(#6/12/2024 11:00:00 AM#))
        ' 7 PM on the 11th is after closing, and the next day is the holiday on the 12th, so the
        ' date lands on the 13th at 9:30.
        Assert.Equal(#6/13/2024 9:30:00 AM#, lobjConfig.GetInwardDate(#6/11/2024 7:00:00 PM#))
        ' A closing time kept with PM is an afternoon hour.
        Run("UPDATE Org_Config SET WorkEnd = '06:00PM'")
        ' With '06:00PM' stored, 2:15 PM stays unchanged. If the end time were read as 6 AM, 2:15
        ' PM would fall after closing and be moved.
        Assert.Equal(#6/10/2024 2:15:20 PM#, lobjConfig.GetInwardDate(#6/10/2024 2:15:20 PM#))
    End Sub

    <Fact>
    Public Sub PendingProposalsAreListedByDaysAtTheOfficer()
        AddFile(701, 3, 2, "1")
        ' The two start dates are set relative to Now, 10 days and 2 days back, so the day limit
        ' in the query below splits them whatever day the test runs.
        Run("UPDATE Message SET StartDate = @p0 WHERE MsgID = 701", Now.AddDays(-10))
        AddFile(702, 3, 2, "1")
        Run("UPDATE Message SET StartDate = @p0 WHERE MsgID = 702", Now.AddDays(-2))
        ' Person 77 is the flow target, and this row gives that person designation 8, which the
        ' designation filter matches.
        Run("INSERT INTO Designation (DesignationID, DesignationName) VALUES (8, 'JE')")
        Run("INSERT INTO Person (PersonId, Name, DesignID) VALUES (77, 'Asha Rao', 8)")
        ' With a limit of 5 days, only file 701, started 10 days ago, is listed. File 702, started
        ' 2 days ago, is left out.
        Dim lobjPending As DataTable = New clsConfiguration().GetPendingProposals(5, psMsgState:="2", psDesignationId:="8", psTargetPostId:="70").Tables(0)
        Assert.Equal(1, lobjPending.Rows.Count)
        Assert.Equal("T-701", lobjPending.Rows(0)("FileNo"))
        ' A limit of 0 and no state, designation or post filter, only the target person, lists
        ' both files.
        Assert.Equal(2, New clsConfiguration().GetPendingProposals(0, psTargetId:="77").Tables(0).Rows.Count)
        ' Pending documents: proposals with an annexure, by proposal status.
        Run("INSERT INTO BP_Proposal_AnnexureA1 (ProposalID) VALUES (602)")
        Dim lobjDocuments As DataTable = New clsConfiguration().GetPendingDocuments(0, psProposalsStatus:="1", psTargetPostId:="70").Tables(0)
        Assert.Equal(1, lobjDocuments.Rows.Count)
        Assert.Equal("T-702", lobjDocuments.Rows(0)("FileNo"))
    End Sub

    <Fact>
    Public Sub ProposalInboxListsTheFilesAtAPost()
        AddFile(701, 3, 2, "1")
        AddFile(702, 3, 1, "1")
        ' Architect 40 is entered in both person tables with the same name, and the list's
        ' ApplicantName reads that name back.
        Run("INSERT INTO Person (PersonId, Name) VALUES (40, 'Arch. Mehta')")
        Run("INSERT INTO OrgPerson__Info (Id, ClsId, Name) VALUES (40, 5, 'Arch. Mehta')")
        ' File 702 is in state 1, so state 2 leaves only 701. Its 3 June start falls inside the
        ' June range.
        Dim lobjList As DataTable = B_ProjectDetails.GetProposalList(piMsgTypId:=3, psState:="2", psTargetPostID:="70", psResponderActive:="1",
                                                                     pdtStartFromDate:=#6/1/2024#, pdtStartToDate:=#6/30/2024#)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("T-701", lobjList.Rows(0)("FileNo"))
        Assert.Equal("Arch. Mehta", lobjList.Rows(0)("ApplicantName"))
        ' The construction-period stage filters on its own status column.
        Run("UPDATE BP_Proposal_Status SET ConstructionPeriodStatus = 2, OtherStatus = 0 WHERE ProposalID = 601")
        Assert.Equal(1, B_ProjectDetails.GetProposalListBySorceId(piMsgTypId:=3, psState:="2", psSubState:=clsEnums.enProposalScrutiny.ConstructionPeriod,
                                                                  psFinalState:="2").Rows.Count)
        ' The responder filter reads the message's flow targets.
        Assert.Equal(1, B_ProjectDetails.GetProposalListBySorceId(piMsgTypId:=3, psState:="2", psResponderActive:="1").Rows.Count)
        ' The court-cases stage filters on its own status column: the final state when given, else the stage.
        Run("UPDATE BP_Proposal_Status SET CourtCasesStatus = 1 WHERE ProposalID = 601")
        Assert.Equal(1, B_ProjectDetails.GetProposalList(piMsgTypId:=3, psState:="2", psSubState:=clsEnums.enProposalScrutiny.CourtCases, psFinalState:="1").Rows.Count)
        Assert.Equal(1, B_ProjectDetails.GetProposalListBySorceId(piMsgTypId:=3, psState:="2", psSubState:=clsEnums.enProposalScrutiny.CourtCases, psFinalState:="1").Rows.Count)
        Assert.Equal(1, B_ProjectDetails.GetDistinctProposalList(piMsgTypId:=3, psState:="2", psSubState:=clsEnums.enProposalScrutiny.CourtCases, psFinalState:="1").Rows.Count)
        Run("UPDATE BP_Proposal_Status SET CourtCasesStatus = 7 WHERE ProposalID = 601")
        Assert.Equal(1, B_ProjectDetails.GetDistinctProposalList(piMsgTypId:=3, psState:="2", psSubState:=clsEnums.enProposalScrutiny.CourtCases).Rows.Count)
        ' The inbox is read from BP_Proposal_Status, and it still carries the file number and the
        ' proposal id of file 701.
        Dim lobjInbox As DataTable = BP_Proposal_Status.GetMessage_Process(piMsgTypId:=3, psState:="2", psTargetPostID:="70", psResponderActive:="1")
        Assert.Equal(1, lobjInbox.Rows.Count)
        Assert.Equal("T-701", lobjInbox.Rows(0)("FileNo"))
        ' The proposal id is 601, the message id 701 less 100.
        Assert.Equal(601, lobjInbox.Rows(0)("ProposalID"))
        ' A misc rejection is stored as category 9 in MiscRejectionStatus, its state in MiscRejectionSubStatus.
        Run("UPDATE BP_Proposal_Status SET MiscRejectionStatus = 9, MiscRejectionSubStatus = 1 WHERE ProposalID = 601")
        Assert.Equal(1, BP_Proposal_Status.GetMessage_Process(piMsgTypId:=3, psState:="2", psTargetPostID:="70", psResponderActive:="1",
                                                              psSubState:=BP_Proposal_Status.enProposalScrutiny.MiscRejection, psFinalState:="1").Rows.Count)
    End Sub

    <Fact>
    Public Sub DashboardCountsAddUpTheProposalsByStatus()
        AddFile(701, 3, 2, "1", psFastTrackNo:="FT-9")
        AddFile(702, 3, 2, "2")
        ' Files 701 and 702 are message type 3, while 703 is type 1 with status "3" and a verified
        ' drawing. All three are from architect 40.
        AddFile(703, 1, 2, "3", piDwgVerifyState:=2)
        Dim lobjAppendix As New ProposalAppendixA
        ' The architect's row covers all three files. That gives one in process, one rejected, and
        ' one with a verified drawing from 703.
        Dim lobjArchitect As DataRow = lobjAppendix.GetPreApprovalProposalCount(40).Rows(0)
        Assert.Equal("1,1,0,1", Values(lobjArchitect, "InProcess", "Rejected", "ScrutinyDone", "DrawingVerified"))
        ' The officer query for post 70, state 2 and type 3 covers only 701 and 702, so 703's type
        ' 1 file is left out. That leaves one in process and one rejected.
        Dim lobjOfficer As DataRow = lobjAppendix.GetPreApprovalProposalCount(70, 2, MsgTypId:=3).Rows(0)
        Assert.Equal("1,1,0,0", Values(lobjOfficer, "InProcess", "Rejected", "PlanApproved", "Approved"))
        Dim lobjPlinth As DataRow = lobjAppendix.GetPlinthOCCProposalCount(70, ProposalAppendixA.ProposalMsgTypeEnum.Plinth, "2").Rows(0)
        Assert.Equal("0,0,1", Values(lobjPlinth, "InProcess", "Rejected", "Approved"))
        ' Nothing matched gives DBNull sums; a process type with no view gives Nothing.
        Assert.Equal(DBNull.Value, lobjAppendix.GetPreApprovalProposalCount(41).Rows(0)("InProcess"))
        Assert.Null(lobjAppendix.GetPlinthOCCProposalCount(70, ProposalAppendixA.ProposalMsgTypeEnum.IOD, "2"))
    End Sub

    <Fact>
    Public Sub CummulativeStateListsProposalsWithTheirAreas()
        ' Proposal 11 has an empty BCPNO, so the report's FileNo is its temp number "T-11". Its
        ' CaseType '1' is reported as "New".
        Run("INSERT INTO ELLANO_TemplateProposals (ProposalID, BCPNO, TempNo, CaseType, ArchitectTypeName, InwardDate) VALUES (11, '', 'T-11', '1', 'Architect', @p0)", #6/2/2024#)
        ' Proposal 12 has BCPNO "B-12", which becomes its FileNo, and CaseType '2' is reported as
        ' "Revised". It is listed first, and its inward date, 1 June, is the earlier of the two.
        Run("INSERT INTO ELLANO_TemplateProposals (ProposalID, BCPNO, TempNo, CaseType, ArchitectTypeName, InwardDate) VALUES (12, 'B-12', 'T-12', '2', 'Engineer', @p0)", #6/1/2024#)
        ' Areas are reported to two places: 250.456 becomes 250.46 and 1000 becomes 1000.00. The
        ' coverage area it lacks is reported as 0.00.
        Run("INSERT INTO ELLANO_PrevSanctionData (ProposalID, ProposedFloorArea, GrossPlotAreaMini) VALUES (11, 250.456, 1000)")
        ' This row has no gross plot area, which is reported as 0.00, while
        ' ConsideredMinAreaOfPlot 400.5 is reported as the coverage area "400.50".
        Run("INSERT INTO ELLANO_PrevSanctionData (ProposalID, ProposedFloorArea, ConsideredMinAreaOfPlot) VALUES (12, 90, 400.5)")
        ' GetCummu_GARRATEC reads this row back with RegulPer at four places, "1.5000".
        Run("INSERT INTO GlobalFSI_GARRATEC (RegulPer, AreaFlag) VALUES (1.5, 1)")
        Dim lobjReport As New CummulativeState_GARRATEC
        Dim lobjRows As DataRowCollection = lobjReport.GetCummulativeData_GARRATEC().Tables(0).Rows
        Assert.Equal("B-12,Revised,90.00,0.00,400.50", Values(lobjRows(0), "FileNo", "CaseType", "BUPArea", "GrossArea", "CoverageArea"))
        Assert.Equal("T-11,New,250.46,1000.00,0.00", Values(lobjRows(1), "FileNo", "CaseType", "BUPArea", "GrossArea", "CoverageArea"))
        Assert.Equal("1.5000,1", Values(lobjReport.GetCummu_GARRATEC().Tables(0).Rows(0), "RegulPer", "AreaFlag"))
    End Sub

End Class
