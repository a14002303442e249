Imports Xunit

''' <summary>
''' Workflow templates and their steps (template matching, next level by flow type), moving open files
''' from one post to another, scrutiny-flow templates with their office mappings, and post/condition rules,
''' run against the database stand-in.
''' </summary>
Public Class WorkflowTests

    Public Sub New()
        ' Besides the workflow tables, the lookup tables (Department, Record$Location,
        ' Designation, Mst_Post, Person) and the message and record flow tables are emptied, since
        ' the queries under test join them.
        Empty("BP_WorkFlow_Template", "BP_Flow_TemplateDetails", "Mst_ScrutinyFlowTemplate", "Mst_ScrutinyFlowMapping",
              "Post_Condition_Mapping", "BP_Misc", "Department", "Record$Location", "Designation", "Mst_Post", "Person",
              "ELLANO_TemplateProposals", "BP_ProposalMessages", "BP_Proposal_AnnexureA1", "Message", "Message_Flow",
              "Message_Flow_Target", "Message$Document", "Record_Flow", "Record_Flow_Target")
    End Sub

    ''' <summary>An active template of department 1, zone 10, ward 20, area 30 for the plot area range given.</summary>
    Private Shared Function NewTemplate(ByVal pdFrom As Integer, ByVal pdTo As Integer, ByVal piFlowType As Integer,
                                        Optional ByVal penType As clsWorkFlowTemplate.enWorkType = clsWorkFlowTemplate.enWorkType.Scrutiny) As clsWorkFlowTemplate
        ' Department 1, zone 10, ward 20, area 30, municipal property 0 and org 5 are fixed.
        ' Templates from this helper therefore differ only in plot range, flow type and work type.
        Dim lobjTemplate As New clsWorkFlowTemplate With {.DepartmentID = 1, .Type = penType, .ZoneID = 10, .WardID = 20, .AreaID = 30,
            .MunicipalProperty = 0, .PlotArea = pdFrom, .PlotAreaTo = pdTo, .FlowType = piFlowType, .OrgID = 5, .CreatedOn = #3/1/2024#,
            .Description = "Scrutiny " & pdFrom & "-" & pdTo, .FlowVer = 1, .IsActive = 1}
        ' Add gives the template its ID, which steps use as their parent.
        lobjTemplate.Add()
        Return lobjTemplate
    End Function

    Private Shared Function NewStep(ByVal piParentID As Integer, ByVal piLevel As Integer, ByVal piDesignationID As Integer, ByVal piPostID As Integer) As clsWorkFlowDetails
        ' Every step is a Reviewer step with the same action, due days and empty letter list. Only
        ' parent, level, designation and post vary.
        Dim lobjStep As New clsWorkFlowDetails With {.ParentID = piParentID, .CurrentLevel = piLevel, .DesignationID = piDesignationID, .PostID = piPostID,
            .Active = 1, .WorkFlowActor = clsEnums.enWorkFlowActor.Reviewer, .Action = "Drawing_Scrutiny", .OrgID = 5, .LetterEnums = "", .DueDays = 3}
        lobjStep.Add()
        Return lobjStep
    End Function

    ''' <summary>A person of org 5 holding a post with a designation.</summary>
    Private Shared Sub AddPerson(ByVal piPersonID As Integer, ByVal psName As String, ByVal piDesignationID As Integer, ByVal piPostID As Integer)
        ' Names are built from the IDs, so designation 8 becomes "Designation 8" and post 112
        ' becomes "Post 112". Later asserts compare against these names.
        Run("INSERT INTO Designation (DesignationID, DesignationName) VALUES (@p0, @p1)", piDesignationID, "Designation " & piDesignationID)
        Run("INSERT INTO Mst_Post (ID, PostName) VALUES (@p0, @p1)", piPostID, "Post " & piPostID)
        ' Person names here contain "$", which the scrutiny list later shows as a space.
        Run("INSERT INTO Person (PersonId, Name, DesignID, PostID, OrgID) VALUES (@p0, @p1, @p2, @p3, 5)", piPersonID, psName, piDesignationID, piPostID)
    End Sub

    ''' <summary>A proposal of zone 10 and the given ward, plot area 250, whose message has an open flow to the post.</summary>
    Private Shared Sub AddOpenFile(ByVal piProposalID As Integer, ByVal piWardID As Integer, ByVal piTargetID As Integer, ByVal piTargetPostID As Integer)
        ' The message ID is the proposal ID plus 200, so proposal 301 gets message 501. The inbox
        ' test updates messages 501 and 502 relying on this.
        Dim liMsgID As Integer = piProposalID + 200
        ' Message type 3 and subtype 17 are the values FlowTransfer and GetScrutinyFlow_Process
        ' later receive as their first two arguments.
        Run("INSERT INTO Message (MsgID, MsgTypID, MsgSubTypID, State) VALUES (@p0, 3, 17, 1)", liMsgID)
        ' TempNo "T-" plus the proposal ID later comes back as FileNo, and plot area 250 is the
        ' value template matching and FlowTransfer compare against.
        Run("INSERT INTO ELLANO_TemplateProposals (ProposalID, DocID, BCPNO, TempNo, WardID, AreaCode, Boundres, PlotArea) VALUES (@p0, @p1, '', @p2, 10, @p3, 0, 250)",
            piProposalID, liMsgID, "T-" & piProposalID, piWardID)
        Run("INSERT INTO BP_ProposalMessages (ProposalID, MessageID) VALUES (@p0, @p1)", piProposalID, liMsgID)
        Run("INSERT INTO BP_Proposal_AnnexureA1 (ProposalID) VALUES (@p0)", piProposalID)
        ' RETURNING lets Run hand back the generated flow ID, which the target row needs.
        Dim liFlowID As Integer = Run("INSERT INTO Message_Flow (MsgID, FlowOrder, FlowSequenceNo, InwardNo, InwardDate, OutwardDate, FlowStatus, Remarks," &
            " MsgFlowSrcClsId, MsgFlowSrcId, MsgFlowSrcPostId, PrevFlowId, TargetDesignationID) VALUES (@p0, 1, 1, 'IN-1', '2024-03-01', '1900-01-01', 1, ''," &
            " 5, 1, 100, 0, 7) RETURNING FlowID", liMsgID)
        ' The target row puts the open file at the given person and post, with ResponderActive
        ' '1'. The pending-document and flow-transfer queries look for this row.
        Run("INSERT INTO Message_Flow_Target (FlowID, MsgID, TargetClsId, TargetSubClsId, TargetId, TargetPostId, TargetType, SentDate, ResponderActive)" &
            " VALUES (@p0, @p1, 5, 2, @p2, @p3, 1, '2024-03-01', '1')", liFlowID, liMsgID, piTargetID, piTargetPostID)
    End Sub

    <Fact>
    Public Sub TemplateIsAddedFoundUpdatedAndDeleted()
        ' These rows let the template list fill department and zone names through its joins.
        Run("INSERT INTO Department (DeptID, DeptName) VALUES (1, 'Town Planning')")
        Run("INSERT INTO Record$Location (LocationID, LocationName) VALUES (10, 'East Zone')")
        Dim lobjTemplate As clsWorkFlowTemplate = NewTemplate(0, 200, 2)
        Assert.True(lobjTemplate.ID > 0)

        Dim lobjLoaded As New clsWorkFlowTemplate
        lobjLoaded.GetMyDetail(lobjTemplate.ID)
        Assert.Equal(200, lobjLoaded.PlotAreaTo)
        Assert.Equal(clsWorkFlowTemplate.enWorkType.Scrutiny, lobjLoaded.Type)
        ' Zone 10 and department 1 resolve to their names. Ward 20 has no location row, so
        ' WardName comes back as an empty string, not a null.
        Dim lobjList As DataTable = lobjLoaded.GetAllWorkFlowTemplate(piDepartmentID:=1).Tables(0)
        Assert.Equal("East Zone", lobjList.Rows(0)("ZoneName"))
        Assert.Equal("Town Planning", lobjList.Rows(0)("DeptName"))
        Assert.Equal("", lobjList.Rows(0)("WardName"))
        ' The same criteria are a duplicate of another template, not of the template itself.
        Assert.False(lobjLoaded.CheckDuplicate(0, 1, clsWorkFlowTemplate.enWorkType.Scrutiny, 10, 20, 30))
        Assert.True(lobjLoaded.CheckDuplicate(lobjTemplate.ID, 1, clsWorkFlowTemplate.enWorkType.Scrutiny, 10, 20, 30))

        lobjLoaded.Description = "Scrutiny small plots"
        ' Update reports success as True.
        Assert.True(lobjLoaded.Update())
        Assert.Equal("Scrutiny small plots", lobjLoaded.GetAllWorkFlowTemplate(psDescription:="Scrutiny small plots").Tables(0).Rows(0)("Description"))
        ' A fractional plot area bound survives a load and an update.
        Run("UPDATE BP_WorkFlow_Template SET PlotAreaTo = 200.5 WHERE ID = @p0", lobjTemplate.ID)
        ' Reloading after the direct SQL change puts 200.5 into the object. The following Update
        ' then writes back the value the object holds.
        lobjLoaded.GetMyDetail(lobjTemplate.ID)
        Assert.True(lobjLoaded.Update())
        Assert.Equal(200.5D, CDec(Run("SELECT PlotAreaTo FROM BP_WorkFlow_Template WHERE ID = @p0", lobjTemplate.ID)))
        ' Delete takes the ID as a string, the same form as the ID list checked in the last test.
        Assert.True(lobjLoaded.Delete(CStr(lobjTemplate.ID)))
        ' With no filter, an empty list shows the template is gone.
        Assert.Equal(0, lobjLoaded.GetAllWorkFlowTemplate().Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub StepsAreAddedListedSteppedThroughAndDeleted()
        ' The steps of parent 9 sit at levels 1, 2 and 4, leaving a gap at 3 so the next-step
        ' lookup must skip a level.
        Dim lobjFirst As clsWorkFlowDetails = NewStep(9, 1, 7, 111)
        NewStep(9, 2, 8, 112)
        Dim lobjLast As clsWorkFlowDetails = NewStep(9, 4, 9, 113)
        Dim lobjSteps As DataTable = lobjFirst.GetAllFlowTemplateDetails(9).Tables(0)
        ' Steps are listed in ascending level order.
        Assert.Equal({1, 2, 4}, lobjSteps.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("CurrentLevel"))).ToArray())
        ' GreaterThenEqual with level 2 keeps levels 2 and 4.
        Assert.Equal(2, lobjFirst.GetAllFlowTemplateDetails(9, piCurrentLevel:=2, penCurrentLevelType:=clsWorkFlowDetails.enCurrentLevelWith.GreaterThenEqual).Tables(0).Rows.Count)
        ' Next and previous take the nearest level on each side.
        Assert.Equal(4, CInt(lobjFirst.GetFlowTemplateDetailsNextPrevious(clsWorkFlowDetails.enNextPreviuos.eNext, 2, 9).Tables(0).Rows(0)("CurrentLevel")))
        Assert.Equal(1, CInt(lobjFirst.GetFlowTemplateDetailsNextPrevious(clsWorkFlowDetails.enNextPreviuos.ePrevious, 2, 9).Tables(0).Rows(0)("CurrentLevel")))
        ' Beyond the last level, the lookup returns an empty table rather than failing.
        Assert.Equal(0, lobjFirst.GetFlowTemplateDetailsNextPrevious(clsWorkFlowDetails.enNextPreviuos.eNext, 4, 9).Tables(0).Rows.Count)

        lobjLast.Action = "Final_Approve"
        lobjLast.Update()
        Dim lobjLoaded As New clsWorkFlowDetails
        ' The step is loaded by template 9 and level 4, so the changed action of the last step
        ' shows up.
        lobjLoaded.GetFlowDetails(9, 4, -1)
        Assert.Equal("Final_Approve", lobjLoaded.Action)
        Assert.Equal(clsEnums.enWorkFlowActor.Reviewer, lobjLoaded.WorkFlowActor)
        ' Delete takes the step's own ID. Only levels 1 and 2 remain.
        lobjLoaded.Delete(lobjLast.ID)
        Assert.Equal(2, lobjFirst.GetAllFlowTemplateDetails(9).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub TemplateIsMatchedByPlotAreaAndActiveState()
        ' The two ranges share the bound 200, and both templates have flow type 2.
        Dim lobjSmall As clsWorkFlowTemplate = NewTemplate(0, 200, 2)
        Dim lobjLarge As clsWorkFlowTemplate = NewTemplate(200, 500, 2)
        ' Only the large template gets a step, designation 8 at post 112.
        NewStep(lobjLarge.ID, 1, 8, 112)
        AddOpenFile(301, 20, 11, 111)
        ' Both bounds are inclusive: the first template by ID wins at 200.
        Assert.Equal(lobjLarge.ID, lobjSmall.GetTemplateId(250, 1, clsWorkFlowTemplate.enWorkType.Scrutiny, 10))
        Assert.Equal(lobjSmall.ID, lobjSmall.GetTemplateId(200, 1, clsWorkFlowTemplate.enWorkType.Scrutiny, 10))
        ' 600 lies outside both ranges, and 0 is the no-match result.
        Assert.Equal(0, lobjSmall.GetTemplateId(600, 1, clsWorkFlowTemplate.enWorkType.Scrutiny, 10))
        ' The database picks the same template from the proposal (zone, ward, plot area 250) or from the criteria.
        Assert.Equal(lobjLarge.ID, lobjSmall.GetTemplateId1(301, 1, clsWorkFlowTemplate.enWorkType.Scrutiny, 2))
        ' 501 is the message of proposal 301, and flow type 2 is the type of both templates.
        Assert.Equal(2, clsWorkFlowTemplate.GetFlowTypeID(501))
        ' The designation of the matched template's first step comes back as text.
        Assert.Equal(CStr(8), New CommonSqlFunctions().GetDesignationID(301, 1, 1, 2, clsWorkFlowTemplate.enWorkType.Scrutiny))
        ' The one row is the single step of the large template found by the full set of criteria.
        Assert.Equal(1, lobjSmall.GetNextWorkflowlevelAction(1, clsWorkFlowTemplate.enWorkType.Scrutiny, 10, 20, 30, 0, 250, 1, 2).Tables(0).Rows.Count)
        ' An inactive template is no longer matched.
        lobjLarge.IsActive = 0
        ' Update must store IsActive 0, because the lookups below filter on it.
        lobjLarge.Update()
        Assert.Equal(0, lobjSmall.GetNextWorkflowlevelAction(1, clsWorkFlowTemplate.enWorkType.Scrutiny, 10, 20, 30, 0, 250, 1, 2).Tables(0).Rows.Count)
        Assert.Equal(0, lobjSmall.GetTemplateId1(301, 1, clsWorkFlowTemplate.enWorkType.Scrutiny, 2))
    End Sub

    <Fact>
    Public Sub NextLevelFollowsTheFlowTypesRouteToPeople()
        ' Both templates cover plot areas 200 to 500. The work type (Scrutiny or IOD) keeps the
        ' post flow and the designation flow apart.
        Dim lobjPostFlow As clsWorkFlowTemplate = NewTemplate(200, 500, 2)
        NewStep(lobjPostFlow.ID, 1, 8, 112)
        Dim lobjDesignationFlow As clsWorkFlowTemplate = NewTemplate(200, 500, clsWorkFlowTemplate.enFlowType.Designation, clsWorkFlowTemplate.enWorkType.IOD)
        ' The designation flow's step has post 0.
        NewStep(lobjDesignationFlow.ID, 1, 8, 0)
        AddPerson(12, "Ravi$Kumar", 8, 112)
        AddOpenFile(301, 20, 11, 111)

        ' A post flow finds the holder of the step's post.
        Dim lobjNext As DataTable = lobjPostFlow.GetNextWorkflowlevel(301, 1, 2, clsWorkFlowTemplate.enWorkType.Scrutiny).Tables(0)
        ' The name comes back with its "$" exactly as stored.
        Assert.Equal("Ravi$Kumar", lobjNext.Rows(0)("Name"))
        Assert.Equal("Post 112", lobjNext.Rows(0)("PostName"))
        ' Passing the enumeration's Post value finds the same post as passing 2.
        Assert.Equal("Post 112", lobjPostFlow.GetNextWorkflowlevel(301, 1, clsWorkFlowTemplate.enFlowType.Post, clsWorkFlowTemplate.enWorkType.Scrutiny).Tables(0).Rows(0)("PostName"))
        ' Level 2 has no step, so no row is found.
        Assert.Equal(0, lobjPostFlow.GetNextWorkflowlevel(301, 2, 2, clsWorkFlowTemplate.enWorkType.Scrutiny).Tables(0).Rows.Count)
        ' A designation flow finds the persons of the designation, with no post.
        lobjNext = lobjPostFlow.GetNextWorkflowlevel(1, clsWorkFlowTemplate.enWorkType.IOD, 10, 20, 30, 0, 250, 1, clsWorkFlowTemplate.enFlowType.Designation).Tables(0)
        ' Person 12 is found through designation 8 alone.
        Assert.Equal(12, CInt(lobjNext.Rows(0)("PersonID")))
        Assert.Equal("", lobjNext.Rows(0)("PostName"))
        ' Every step here is a Reviewer step, and the Scrutiny post flow's step has designation 8.
        Assert.Equal(8, lobjPostFlow.GetNextDesignationBySysRole(1, clsWorkFlowTemplate.enWorkType.Scrutiny, 10, 20, 30, 0, 250, 1,
                                                                  clsEnums.enWorkFlowActor.Reviewer, 2))
    End Sub

    <Fact>
    Public Sub FlowTransferMovesOpenFilesToTheNewPost()
        AddPerson(11, "Old$Officer", 7, 111)
        AddPerson(12, "New$Officer", 8, 112)
        AddOpenFile(301, 20, 11, 111)
        ' Both files sit at person 11 on post 111. Only proposal 301 lies in ward 20.
        AddOpenFile(302, 21, 11, 111)            ' another ward: stays
        Dim lobjInbox As New clsConfiguration

        ' Read against the rows above, the arguments are type 3, subtype 17, 10 and ward 20, the
        ' old post 111, then person 12, post 112 and designation 8.
        Call New clsWorkFlowTemplate().FlowTransfer(3, 17, 10, 20, 111, 12, 112, 8)

        Dim lobjFiles As DataTable = lobjInbox.GetPendingDocuments(0, psTargetPostId:="112").Tables(0)
        Assert.Equal(1, lobjFiles.Rows.Count)
        Assert.Equal(301, CInt(lobjFiles.Rows(0)("ProposalID")))
        ' The moved file now targets person 12 as well as post 112.
        Assert.Equal(12, CInt(lobjFiles.Rows(0)("TargetID")))
        lobjFiles = lobjInbox.GetPendingDocuments(0, psTargetPostId:="111").Tables(0)
        ' The file of ward 21 stays at the old post.
        Assert.Equal(302, CInt(lobjFiles.Rows(0)("ProposalID")))
        Assert.Equal(1, lobjFiles.Rows.Count)
        ' A plot area other than the file's moves nothing.
        Call New clsWorkFlowTemplate().FlowTransfer(3, 17, 10, 21, 111, 12, 112, 8, mdArea:=300)
        ' One file still at post 111 means a plot area of 300 does not match the file's 250.
        Assert.Equal(1, lobjInbox.GetPendingDocuments(0, psTargetPostId:="111").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub ScrutinyFlowGivesTheCurrentAndNextStageOfAnOffice()
        ' The two stages are BP_Misc rows of type 50 whose generated IDs serve as stage values.
        Dim liStage1 As Integer = Run("INSERT INTO BP_Misc (Type, Code) VALUES (50, '1') RETURNING ID")
        Dim liStage2 As Integer = Run("INSERT INTO BP_Misc (Type, Code) VALUES (50, '2') RETURNING ID")
        AddPerson(11, "Asha$Rao", 7, 111)
        AddPerson(12, "Ravi$Kumar", 8, 112)
        Dim liStatus As Integer = BP_Proposal_Status.enDrawingState.Scrutiny_Done
        ' Both templates share the scrutiny status and office category 2 and differ by stage,
        ' designation, person and post.
        Dim lobjFirst As New Mst_ScrutinyFlowTemplate With {.ScrutinyStatus = liStatus, .Stages = liStage1, .DesignationId = 7, .PersonId = 11, .PostId = 111, .OfficeCategory = 2}
        lobjFirst.Save()
        Dim lobjSecond As New Mst_ScrutinyFlowTemplate With {.ScrutinyStatus = liStatus, .Stages = liStage2, .DesignationId = 8, .PersonId = 12, .PostId = 112, .OfficeCategory = 2}
        lobjSecond.Save()
        For Each liFlow As Integer In {lobjFirst.ID, lobjSecond.ID}
            Dim lobjMapping As New Mst_ScrutinyFlowMapping With {.OfficeId = 40, .ScrutinyFlowId = liFlow}
            ' Both templates are mapped to office 40 only.
            lobjMapping.Save()
        Next

        Assert.Equal(liStage1, lobjFirst.GetCurrentStage(7, 11, 111, liStatus, 40))
        ' Office 41 has no mapping, so the current stage is 0.
        Assert.Equal(0, lobjFirst.GetCurrentStage(7, 11, 111, liStatus, 41))
        Dim lobjNext As New Mst_ScrutinyFlowTemplate
        ' Called with stage 2, the lookup fills the object with that stage's template, whose
        ' person is 12.
        lobjNext.GetNextTemplateStage(0, liStage2, liStatus, 40)
        Assert.Equal(12, lobjNext.PersonId)
        ' The stored "$" in the name comes back as a space in this list.
        Assert.Equal("Ravi Kumar", lobjFirst.GetScrutinyFlowList(piStages:=liStage2).Tables(0).Rows(0)("Name"))
        ' The step after stage 1 exists for designation 8; none follows stage 2; stage 1 precedes stage 2 for designation 7.
        Assert.True(lobjFirst.CheckExistingTemplate(8, liStatus, 2, liStage1, Mst_ScrutinyFlowTemplate.enSteps.NextStep))
        Assert.False(lobjFirst.CheckExistingTemplate(8, liStatus, 2, liStage2, Mst_ScrutinyFlowTemplate.enSteps.NextStep))
        Assert.True(lobjFirst.CheckExistingTemplate(7, liStatus, 2, liStage2, Mst_ScrutinyFlowTemplate.enSteps.PreviousStep))

        lobjSecond.PersonId = 11
        lobjSecond.Update()
        lobjNext.GetMyDetail(lobjSecond.ID)
        ' The reload shows Update wrote the new person.
        Assert.Equal(11, lobjNext.PersonId)
        ' Deleting a template drops its office mappings too.
        lobjFirst.Delete(lobjFirst.ID)
        ' With its template deleted, office 40 no longer yields stage 1.
        Assert.Equal(0, lobjFirst.GetCurrentStage(7, 11, 111, liStatus, 40))
        Assert.Equal(0, New Mst_ScrutinyFlowMapping().GetScrutinyMappingList(lobjFirst.ID).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub ScrutinyInboxListsTheFilesOpenAtAPost()
        AddOpenFile(301, 20, 11, 111)
        AddOpenFile(302, 20, 11, 111)
        For Each liMsgID As Integer In {501, 502}
            ' Messages 501 and 502 belong to proposals 301 and 302 through the plus-200 rule.
            Run("UPDATE Message SET MsgClsId = 6, MsgSubClsId = 1 WHERE MsgID = @p0", liMsgID)
            Run("INSERT INTO Message$Document (DocId) VALUES (@p0)", liMsgID)
            Dim liFlowID As Integer = Run("INSERT INTO Record_Flow (RecId, FlowType, FlowStatus) VALUES (@p0, 2, 1) RETURNING FlowId", liMsgID)
            ' Message 501's record flow targets post 111 with responder state "1". Message 502's
            ' targets post 112 with state "4".
            Run("INSERT INTO Record_Flow_Target (FlowId, TargetId, TargetPostID, ResponderActive) VALUES (@p0, 11, @p1, @p2)",
                liFlowID, If(liMsgID = 501, 111, 112), If(liMsgID = 501, "1", "4"))
        Next
        ' psResponderActive is a comma-separated list of states. Only the file at post 111 has
        ' state "1".
        Dim lobjFiles As DataTable = Mst_ScrutinyFlowTemplate.GetScrutinyFlow_Process(3, 17, psTargetPostID:="111", psResponderActive:="1,2")
        Assert.Equal(1, lobjFiles.Rows.Count)
        ' FileNo is the TempNo written when the open file was added.
        Assert.Equal("T-301", lobjFiles.Rows(0)("FileNo"))
        ' State "4" is not in the list, so the file at post 112 is left out.
        Assert.Equal(0, Mst_ScrutinyFlowTemplate.GetScrutinyFlow_Process(3, 17, psTargetPostID:="112", psResponderActive:="1,2").Rows.Count)
        ' Filtering only by flow type 2 returns both files, whatever their post and state.
        Assert.Equal(2, Mst_ScrutinyFlowTemplate.GetScrutinyFlow_Process(3, 17, psFlowType:="2").Rows.Count)
    End Sub

    <Fact>
    Public Sub OfficeMappingIsSavedListedUpdatedAndDeleted()
        Dim lobjMapping As New Mst_ScrutinyFlowMapping With {.OfficeId = 40, .ScrutinyFlowId = 9}
        lobjMapping.Save()
        Dim lobjOther As New Mst_ScrutinyFlowMapping With {.OfficeId = 41, .ScrutinyFlowId = 9}
        lobjOther.Save()
        ' Both mappings belong to scrutiny flow 9.
        Assert.Equal(2, lobjMapping.GetScrutinyMappingList(9).Tables(0).Rows.Count)
        lobjOther.OfficeId = 42
        lobjOther.Update()
        Dim lobjLoaded As New Mst_ScrutinyFlowMapping
        lobjLoaded.GetMyDetail(lobjOther.ID)
        Assert.Equal(42, lobjLoaded.OfficeId)
        ' Delete(9) removes both mappings, so it deletes by scrutiny flow ID rather than by
        ' mapping ID.
        lobjLoaded.Delete(9)
        Assert.Equal(0, lobjMapping.GetScrutinyMappingList(9).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub PostConditionRuleIsSavedFilteredUpdatedAndDeleted()
        ' The condition is stored as text and filtered as text.
        Dim lobjRule As New Post_Condition_Mapping With {.OrgID = 5, .DeptID = 1, .DesignID = 7, .PostID = 111, .Condition = "PlotArea>500"}
        lobjRule.Save()
        Dim lobjOther As New Post_Condition_Mapping With {.OrgID = 5, .DeptID = 1, .DesignID = 8, .PostID = 112, .Condition = "PlotArea<=500"}
        lobjOther.Save()
        Assert.Equal(2, lobjRule.GetList(5, 1).Tables(0).Rows.Count)
        ' The condition filter picks the rule for post 111.
        Assert.Equal(111, CInt(lobjRule.GetList(5, psCondition:="PlotArea>500").Tables(0).Rows(0)("PostID")))
        ' Org 6 has no rules.
        Assert.Equal(0, lobjRule.GetList(6).Tables(0).Rows.Count)
        lobjOther.PostID = 113
        lobjOther.Update()
        Dim lobjLoaded As New Post_Condition_Mapping
        lobjLoaded.GetMyDetail(lobjOther.ID)
        Assert.Equal(113, lobjLoaded.PostID)
        ' Here Delete takes the rule's own ID, unlike the office mapping's Delete, and only the
        ' other rule is left.
        lobjLoaded.Delete(lobjRule.ID)
        Assert.Equal(1, lobjRule.GetList(5).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub DeletingTemplatesRejectsAnIdListThatIsNotNumbers()
        Dim lobjTemplate As clsWorkFlowTemplate = NewTemplate(0, 200, 2)
        ' The ID list "3;x" is not all numbers, so Delete throws ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() lobjTemplate.Delete("3;x"))
        ' With only the department given, CheckDuplicate returns False even though the helper's
        ' template is stored.
        Assert.False(lobjTemplate.CheckDuplicate(piDepartmentID:=1))
    End Sub

End Class
