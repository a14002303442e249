Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' The master list of approval conditions, the conditions attached to a proposal, and the
''' discretions (groups, conditions, concessions, rule status) run through the library's classes
''' against the database stand-in.
''' </summary>
Public Class ConditionTests

    ''' <summary>
    ''' xUnit creates a new instance per fact, so these tables are emptied before each test; counts
    ''' such as "exactly one proposal row" depend on that.
    ''' </summary>
    Public Sub New()
        Empty("BPMST_Conditions", "BP_ProposalConditions", "BP_DiscretionConditions", "BP_DiscretionGroup", "ELLANO_Discretion",
              "BPTMC_DescretionDetails", "BPTMC_Discr_RuleStatus", "BPTMC_DiscretionMaster", "ELLANO_TemplateProposals", "Message")
    End Sub

    ''' <summary>
    ''' Returns the new ConditionID from CreateConditions. A ParentID of 0 makes a head condition,
    ''' and any other value files the row under that head.
    ''' </summary>
    Private Shared Function NewCondition(ByVal penCategory As MSTConditions.CategoryTypeEnum, ByVal penSub As MSTConditions.CategorySubTypeEnum,
                                         ByVal psDescription As String, ByVal plParent As Long, ByVal piSrNo As Integer) As Long
        Return New MSTConditions With {.CategoryType = penCategory, .CategorySubType = penSub, .Description = psDescription, .ParentID = plParent,
            .CONDITIONS_SR_No = piSrNo, .CreatedbyPostID = 70, .ModifiedOnDate = #1/2/2024#, .DocumentId = "D1"}.CreateConditions()
    End Function

    ''' <summary>Attaches a master condition to proposal 901 with the next serial number.</summary>
    Private Shared Function Attach(ByVal plCondition As Long, ByVal psRemarks As String) As ProposalConditions
        ' Every attachment goes to proposal 901 with message 21, version 1, as an uncomplied
        ' objection raised by an officer. The filtered lists below select on exactly these values.
        Dim lobjCondition As New ProposalConditions With {.ProposalId = 901, .ConditionId = plCondition, .Remarks = psRemarks, .MessageID = 21,
            .ObjectionType = ProposalConditions.ObjectionTypeEnum.Objection, .IsComplied = 0, .CreatedOnDate = #2/1/2024#, .Version = 1, .PageNo = "3",
            .Initiator = ProposalConditions.enInitiatorType.ByOfficer}
        ' The serial number is the current highest plus one: the first attachment gets 1 and the
        ' second gets 2, as the assertion on lobjTrees shows.
        lobjCondition.Pro_COND_SR_No = lobjCondition.GetMaxSerialNo(901) + 1
        lobjCondition.CreateProposalConditions()
        Return lobjCondition
    End Function

    <Fact>
    Public Sub MasterConditionsAreKeptAsHeadsAndSubConditions()
        Dim llHead As Long = NewCondition(MSTConditions.CategoryTypeEnum.IODCondition, MSTConditions.CategorySubTypeEnum.Commencement, "Before commencement", 0, 1)
        Dim llFirst As Long = NewCondition(MSTConditions.CategoryTypeEnum.IODCondition, MSTConditions.CategorySubTypeEnum.Commencement, "Fence the site", llHead, 1)
        Dim llSecond As Long = NewCondition(MSTConditions.CategoryTypeEnum.IODCondition, MSTConditions.CategorySubTypeEnum.Plinth, "Plinth check", llHead, 2)
        NewCondition(MSTConditions.CategoryTypeEnum.PermissionLetter, MSTConditions.CategorySubTypeEnum.Others, "Letter copy", 0, 1)
        Assert.True(llHead > 0)

        Dim lobjMaster As New MSTConditions
        ' With default arguments only the sub-conditions come back, in the order first then
        ' second, and the head is left out. With pBOnlyParent True all three IOD rows, head
        ' included, are returned.
        Dim lobjSubs As DataTable = lobjMaster.GetLstOfConditions(MSTConditions.CategoryTypeEnum.IODCondition)
        Assert.Equal({llFirst, llSecond}, lobjSubs.Rows.Cast(Of DataRow).Select(Function(r) CLng(r("ConditionID"))).ToArray())
        Assert.Equal(3, lobjMaster.GetLstOfConditions(MSTConditions.CategoryTypeEnum.IODCondition, pBOnlyParent:=True).Rows.Count)
        ' The second argument "2" together with a description filter of "Plinth" narrows the list
        ' to the second sub-condition.
        Assert.Equal(llSecond, CLng(lobjMaster.GetLstOfConditions(MSTConditions.CategoryTypeEnum.IODCondition, "2", psDescription:="Plinth").Rows(0)("ConditionID")))
        Assert.Equal("Plinth check", lobjMaster.GetLstOfConditions(MSTConditions.CategoryTypeEnum.IODCondition, psSortOnColumn:="CONDITIONS_SR_No", SortBy:=System.Windows.Forms.SortOrder.Descending).Rows(0)("Description"))
        ' A last sort column that carries its own direction keeps it.
        Assert.Equal("Plinth check", lobjMaster.GetLstOfConditions(MSTConditions.CategoryTypeEnum.IODCondition, psSortOnColumn:="CONDITIONS_SR_No DESC").Rows(0)("Description"))
        ' The category list "1, 4" may contain spaces, and here it returns all four master rows,
        ' the three IOD ones and the permission letter.
        Assert.Equal(4, lobjMaster.GetLstOfHeadConditions("1, 4", pBOnlyParent:=True).Rows.Count)
        ' Both the head and "Fence the site" are Commencement, so the main-condition lookup
        ' returns two rows.
        Assert.Equal(2, lobjMaster.GetMainCondition(MSTConditions.CategorySubTypeEnum.Commencement).Rows.Count)
        Dim lobjById As DataTable = lobjMaster.GetLstOfConditionsByConditionId(llFirst & "," & llSecond).Tables(0)
        ' CategoryName in this result is the description of the parent head, "Before
        ' commencement".
        Assert.Equal("Before commencement", lobjById.Rows(0)("CategoryName"))

        Dim lobjEdit As New MSTConditions With {.ConditionId = llFirst, .CategoryType = MSTConditions.CategoryTypeEnum.IODCondition,
            .CategorySubType = MSTConditions.CategorySubTypeEnum.Commencement, .Description = "Fence and board the site", .ParentID = llHead,
            .CONDITIONS_SR_No = 1, .CreatedbyPostID = 71, .ModifiedOnDate = #1/3/2024#, .DocumentId = "D2"}
        lobjEdit.UpdateConditions()
        Assert.Equal("Fence and board the site", lobjMaster.GetLstOfConditions(1, plConditionId:=llFirst).Rows(0)("Description"))

        Attach(llFirst, "fence")
        ' With the second argument True, deleting the master condition also removes its attachment
        ' to proposal 901. One IOD sub-condition remains and the proposal has none.
        lobjMaster.DeleteByConditionId(llFirst, True)
        Assert.Equal(1, lobjMaster.GetLstOfConditions(MSTConditions.CategoryTypeEnum.IODCondition).Rows.Count)
        Assert.Equal(0, New ProposalConditions().GetListOfProposalConditions(901).Rows.Count)
    End Sub

    <Fact>
    Public Sub ProposalConditionsAreAttachedListedUpdatedAndDeleted()
        Dim llHead As Long = NewCondition(MSTConditions.CategoryTypeEnum.IODCondition, MSTConditions.CategorySubTypeEnum.Commencement, "Before commencement", 0, 1)
        Dim llFence As Long = NewCondition(MSTConditions.CategoryTypeEnum.IODCondition, MSTConditions.CategorySubTypeEnum.Commencement, "Fence the site", llHead, 1)
        Dim llTrees As Long = NewCondition(MSTConditions.CategoryTypeEnum.IODCondition, MSTConditions.CategorySubTypeEnum.Plinth, "Plant trees", llHead, 2)
        Dim lobjFence As ProposalConditions = Attach(llFence, "fence")
        Dim lobjTrees As ProposalConditions = Attach(llTrees, "trees")
        Assert.True(lobjFence.CondId > 0)
        Assert.Equal(2, lobjTrees.Pro_COND_SR_No)

        Dim lobjList As DataTable = lobjFence.GetListOfProposalConditions(901, 21)
        Assert.Equal({"Fence the site", "Plant trees"}, lobjList.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("DESCRIPTION"))).ToArray())
        ' Each filter narrows the set: of the two attached IDs only "Plant trees" is both in
        ' category "1" and in subcategory 2, so one row remains.
        Dim lobjApp As DataTable = lobjFence.GetListOfAppPropConditions(901, piSubCategoryType:=2, plIsComplied:=ProposalConditions.IsCompliedEnum.No,
            plObjectionType:=ProposalConditions.ObjectionTypeEnum.Objection, piVersion:=1, psCategoryType:="1", psConditionId:=llFence & "," & llTrees)
        Assert.Equal(llTrees, CLng(lobjApp.Rows(0)("ConditionID")))
        Assert.Equal(1, lobjApp.Rows.Count)

        lobjFence.IsComplied = 1
        lobjFence.EERemarks = "seen"
        lobjFence.Update()
        ' UpdateCategoryName copies the head's description into the attachment, which
        ' GetDetailByID then reads back as CategoryName.
        lobjFence.UpdateCategoryName(901, llFence)
        Dim lobjRead As New ProposalConditions
        lobjRead.GetDetailByID(lobjFence.CondId)
        Assert.Equal("seen", lobjRead.EERemarks)
        Assert.Equal("Before commencement", lobjRead.CategoryName)
        Assert.Equal(ProposalConditions.enInitiatorType.ByOfficer, lobjRead.Initiator)
        ' GetIsCompliedValue is Shared and returns a Short, so the expected value is written 1S.
        Assert.Equal(1S, ProposalConditions.GetIsCompliedValue(901, llFence, 1, 1))
        Assert.Equal(1, lobjFence.GetListOfAppPropConditions(901, plIsComplied:=ProposalConditions.IsCompliedEnum.Yes, psCATEGORYNAME:="Before commencement").Rows.Count)
        Assert.Equal(2, lobjFence.GetSubCategory(1).Rows.Count)

        Dim lobjDiscretion As New BP_DiscretionCondition With {.ProposalID = 901, .DiscretionID = 5, .ConditionId = llFence, .Remarks = "Side margin relaxed"}
        lobjDiscretion.CreateProposalConditions()
        lobjDiscretion.CompliedRemarks = "margin kept"
        lobjDiscretion.Update()
        ' Discretion conditions are merged into the list: two attached conditions plus one
        ' discretion row make three. The discretion's Remarks appears as DESCRIPTION, next to its
        ' CompliedRemarks.
        Dim lobjWithDiscretion As DataTable = lobjFence.GetListOfAppPropDiscretionConditions(901, 21)
        Assert.Equal(3, lobjWithDiscretion.Rows.Count)
        Assert.Equal(1, lobjWithDiscretion.Select("DESCRIPTION = 'Side margin relaxed'").Length)
        Assert.Equal("margin kept", lobjWithDiscretion.Select("DESCRIPTION = 'Side margin relaxed'")(0)("CompliedRemarks"))

        ' Delete removes one attachment, and DeleteByProposalId then clears the objections that
        ' remain on the proposal.
        lobjTrees.Delete()
        Assert.Equal(1, lobjFence.GetListOfProposalConditions(901).Rows.Count)
        lobjFence.DeleteByProposalId(901, ProposalConditions.ObjectionTypeEnum.Objection)
        Assert.Equal(0, lobjFence.GetListOfProposalConditions(901).Rows.Count)
    End Sub

    <Fact>
    Public Sub SerialNumbersFollowTheHighestOfTheProposal()
        Dim llHead As Long = NewCondition(MSTConditions.CategoryTypeEnum.IODCondition, MSTConditions.CategorySubTypeEnum.Commencement, "Head", 0, 1)
        Dim llFence As Long = NewCondition(MSTConditions.CategoryTypeEnum.IODCondition, MSTConditions.CategorySubTypeEnum.Commencement, "Fence", llHead, 1)
        Dim llLetter As Long = NewCondition(MSTConditions.CategoryTypeEnum.PermissionLetter, MSTConditions.CategorySubTypeEnum.Others, "Letter", 0, 1)
        Dim lobjCondition As New ProposalConditions
        Assert.Equal(0, lobjCondition.GetMaxSerialNo(901))
        Attach(llFence, "a")
        Attach(llLetter, "b")
        ' Condition 9999 has no master row. It still receives serial 3 because the highest number
        ' was 2 when it was attached.
        Dim lobjOrphan As ProposalConditions = Attach(9999, "no master")
        Assert.Equal(3, lobjOrphan.Pro_COND_SR_No)

        ' The row without a master entry is left out of the next number.
        Assert.Equal(2, lobjCondition.GetMaxSerialNo(901))
        ' Trace: the fence row has serial 1 and the letter row 2. Filtering by the fence ID gives
        ' 1, and the category list " 4 ,2" gives 2.
        Assert.Equal(1, lobjCondition.GetMaxSerialNo(901, llFence))
        Assert.Equal(2, lobjCondition.GetMaxSerialNo(901, piCategoryType:=" 4 ,2"))
        Assert.Equal(1, lobjCondition.GetMaxSerialNo(901, piCategoryType:="1", piSubCategoryType:="1"))
        ' A proposal with no rows gives 0. A malformed category list such as "1;2" also gives 0
        ' rather than Nothing.
        Assert.Equal(0, lobjCondition.GetMaxSerialNo(902))
        Assert.Equal(0, lobjCondition.GetMaxSerialNo(901, piCategoryType:="1;2"))
    End Sub

    <Fact>
    Public Sub DiscretionConditionsAreCreatedListedUpdatedAndDeleted()
        ' ConditionId is filled with a ConditionTypeEnum value rather than a master key, and
        ' ConditionSubType is set to 2 for the filtered lookup below.
        Dim lobjCondition As New BP_DiscretionCondition With {.ProposalID = 903, .DiscretionID = 6, .ConditionId = BP_DiscretionCondition.ConditionTypeEnum.CCCondition,
            .ConditionSubType = 2, .Remarks = "Margin relaxed", .CreatedOnDate = #3/1/2024#, .AERemarks = "ae", .UserRemarks = "owner's note"}
        lobjCondition.CreateProposalConditions()
        Call New BP_DiscretionCondition With {.ProposalID = 903, .DiscretionID = 6, .ConditionId = BP_DiscretionCondition.ConditionTypeEnum.IODCondition,
            .CreatedOnDate = #3/2/2024#}.CreateProposalConditions()
        Assert.True(lobjCondition.ID > 0)

        lobjCondition.IsComplied = 1
        lobjCondition.CompliedRemarks = "complied"
        lobjCondition.Update()
        ' Filtering by proposal, discretion, condition type and subtype returns only the updated
        ' row. The proposal alone returns both rows.
        Dim lobjList As DataTable = lobjCondition.GetListOfDiscretionConditions(903, 6, BP_DiscretionCondition.ConditionTypeEnum.CCCondition, 2)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("complied", lobjList.Rows(0)("CompliedRemarks"))
        Assert.Equal("owner's note", lobjList.Rows(0)("UserRemarks"))
        Assert.Equal(2, lobjCondition.GetListOfDiscretionConditions(903).Rows.Count)

        lobjCondition.Delete()
        Assert.Equal(1, lobjCondition.GetListOfDiscretionConditions(903).Rows.Count)
    End Sub

    <Fact>
    Public Sub DiscretionGroupHoldsTheLatestVersionAndItsOpenDiscretions()
        Dim lobjGroup As New BP_DiscretionGroup With {.ProposalId = 904, .Version = 1, .DiscretionDate = #4/1/2024#}
        lobjGroup.Save()
        Dim lobjLatest As New BP_DiscretionGroup With {.ProposalId = 904, .Version = 2, .DiscretionDate = #4/5/2024#}
        lobjLatest.Save()
        ' With no discretions stored yet, the check for proposal 904 returns True.
        Assert.True(lobjLatest.ChkDiscretions(904))

        Dim lobjRead As New BP_DiscretionGroup
        ' Of the two groups, GetByProposalId loads version 2, dated the fifth, while GetMyDetail
        ' loads the exact group asked for.
        lobjRead.GetByProposalId(904)
        Assert.Equal(lobjLatest.ID, lobjRead.ID)
        Assert.Equal(#4/5/2024#, lobjRead.DiscretionDate)
        lobjRead.GetMyDetail(lobjGroup.ID)
        Assert.Equal(1, lobjRead.Version)

        ' An open discretion with Flag 0 makes the check return False. Once its Flag is set to 1
        ' the check returns True again.
        Dim lobjOpen As New LORRETORDiscretion With {.ProposalID = 904, .DiscretionName = "Side margin", .ParentId = lobjLatest.ID, .Flag = 0}
        lobjOpen.CreateDiscretion()
        Assert.False(lobjLatest.ChkDiscretions(904))
        lobjOpen.Flag = 1
        lobjOpen.UpdateDiscretion()
        Assert.True(lobjLatest.ChkDiscretions(904))
    End Sub

    <Fact>
    Public Sub DiscretionConcessionsAreCreatedListedUpdatedAndDeleted()
        Run("INSERT INTO BP_DiscretionGroup (ProposalId, Version, DiscretionDate) VALUES (905, 1, @p0)", #5/1/2024#)
        ' The table holds only the one group inserted above, so a query without a filter returns
        ' its ID.
        Dim liGroup As Integer = clsDataAccessFunctions.GetValue("SELECT ID FROM BP_DiscretionGroup", "TCDataSource")
        Dim lobjDiscretion As New LORRETORDiscretion With {.ProposalID = 905, .DiscretionName = "Side margin", .RemarkName = "Margin", .Description = "3 m side margin",
            .Required = "3.0", .Proposed = "2.5", .Remarks = "corner plot", .Concessionby = 31, .Status = 1, .ApprovedBy = 32, .AutoDCRID = "A7", .Flag = 0,
            .Version = 2, .ParentId = liGroup}
        Assert.True(lobjDiscretion.CreateDiscretion() > 0)
        ' This discretion has no ParentId, and its DiscretionDate reads back as 1/1/1900. The
        ' first discretion takes its date from the group.
        Call New LORRETORDiscretion With {.ProposalID = 905, .DiscretionName = "Height", .Version = 1, .Flag = 1}.CreateDiscretion()

        Dim lobjAll As DataTable = lobjDiscretion.getDiscretionAll(905).Tables(0)
        Assert.Equal({"Side margin", "Height"}, lobjAll.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("DiscretionName"))).ToArray())
        Assert.Equal(#5/1/2024#, lobjAll.Rows(0)("DiscretionDate"))
        Assert.Equal(#1/1/1900#, lobjAll.Rows(1)("DiscretionDate"))
        ' With these extra filter arguments only one of the proposal's two discretions is
        ' returned.
        Assert.Equal(1, lobjDiscretion.getDiscretionAll(905, 0, 2, 0, 1).Tables(0).Rows.Count)

        lobjDiscretion.Proposed = "2.8"
        lobjDiscretion.UpdateDiscretion()
        Dim lobjRead As New LORRETORDiscretion
        lobjRead.GetLORRETORDiscretionRecord(905, lobjDiscretion.DiscretionID)
        Assert.Equal("2.8", lobjRead.Proposed)
        Assert.Equal(31, lobjRead.Concessionby)
        Assert.Equal(32, lobjRead.ApprovedBy)

        ' The rows are listed as "Side margin" then "Height". Reading back 1 and 2 shows that the
        ' proposal-wide update did not overwrite the row already marked by ID.
        lobjRead.UpdateDiscretionById(lobjDiscretion.DiscretionID, 1)
        lobjRead.UpdateDiscretionByProposalID(905, 2)
        Assert.Equal({1, 2}, lobjRead.getDiscretionAll(905).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("DeleteStatus"))).ToArray())
        ' With an ID, DeleteDiscretion removes one row; without one, it removes every row of the
        ' proposal.
        lobjRead.DeleteDiscretion(905, lobjDiscretion.DiscretionID)
        Assert.Equal(1, lobjRead.getDiscretionAll(905).Tables(0).Rows.Count)
        lobjRead.DeleteDiscretion(905)
        Assert.Equal(0, lobjRead.getDiscretionAll(905).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub DiscretionRuleDetailsAndStatusAreKeptPerRule()
        Run("INSERT INTO BPTMC_DiscretionMaster (RuleID, RuleDescription, Type) VALUES (1, @p0, 'FSI'), (2, @p1, 'MARGIN')", "Extra FSI", "Side margin")
        Dim lobjDetails As New CALRERADiscretionDetails With {.ProposalID = 906, .DesignationID = 3, .RuleID = 2, .PersonID = 41, .CreatedOn = #6/1/2024#,
            .LastModified = #6/1/2024#, .DiscretionRemarks = "allowed", .ApprovalStatus = True}
        ' Both create calls return the proposal ID, 906. Approval True reads back as "Y" and False
        ' as "N".
        Assert.Equal(906L, lobjDetails.CreateDiscretionDetails())
        Assert.Equal(906L, lobjDetails.CreateDiscretionStatus())
        Assert.Equal("Y", lobjDetails.GetDiscretionStatus(906, 2))
        lobjDetails.ApprovalStatus = False
        lobjDetails.CreateDiscretionStatus()
        Assert.Equal("N", lobjDetails.GetDiscretionStatus(906, 2))
        ' The second status call replaced the rule's status row instead of adding one, so only one
        ' row exists.
        Assert.Equal(1, CInt(clsDataAccessFunctions.GetValue("SELECT COUNT(*) FROM BPTMC_Discr_RuleStatus", "TCDataSource")))

        lobjDetails.PersonID = 42
        lobjDetails.DiscretionRemarks = "allowed with fee"
        ' The update takes proposal, rule, designation, while the read takes proposal,
        ' designation, rule, so 2 and 3 swap places between the two calls.
        lobjDetails.UpdateDiscretionDetails(906, 2, 3)
        Dim lobjRow As DataRow = lobjDetails.GetDiscretionDetails(906, 3, 2).Tables(0).Rows(0)
        Assert.Equal("allowed with fee", lobjRow("DiscretionRemarks"))
        Assert.Equal(42, lobjRow("PersonID"))
        Assert.Equal("Side margin", lobjDetails.GetDiscretionMaster(psType:="MARGIN").Tables(0).Rows(0)("RuleDescription"))
        Assert.Equal(2, lobjDetails.GetDiscretionMaster().Tables(0).Rows.Count)

        ' Message 61 has type 3 and subtype 0. The proposal's inward date of the third falls
        ' inside the June range, so it is found by BCP number and type list "3, 4". A July range
        ' finds nothing.
        Run("INSERT INTO Message (MsgID, MsgTypID, MsgSubTypID) VALUES (61, 3, 0)")
        Run("INSERT INTO ELLANO_TemplateProposals (ProposalID, DocID, BCPNO, InwardDate, ApplicantName) VALUES (906, 61, 'BCP/9', @p0, @p1)", #6/3/2024#, "S. Patil")
        Dim lobjProposals As DataTable = lobjDetails.GetProposalDiscretion(#6/1/2024#, #6/30/2024#, "BCP/9", "3, 4", "0").Tables(0)
        Assert.Equal("S. Patil", lobjProposals.Rows(0)("ApplicantName"))
        Assert.Equal(0, lobjDetails.GetProposalDiscretion(#7/1/2024#, #7/30/2024#).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub MessageTypeListsMustBeValueLists()
        Run("INSERT INTO Message (MsgID, MsgTypID, MsgSubTypID) VALUES (62, 3, 0)")
        Run("INSERT INTO ELLANO_TemplateProposals (ProposalID, DocID, InwardDate) VALUES (907, 62, @p0)", #6/3/2024#)
        Call New CALRERADiscretionDetails With {.ProposalID = 907, .DiscretionRemarks = "allowed"}.CreateDiscretionDetails()
        Dim lobjDetails As New CALRERADiscretionDetails

        ' Type lists may contain spaces, negatives and decimals; "3.0" still matches type 3. Type
        ' 4 does not match.
        Assert.Equal(1, lobjDetails.GetProposalDiscretion(#6/1/2024#, #6/30/2024#, msMsgTypId:=" 3 , -2.5,3.0").Tables(0).Rows.Count)
        Assert.Equal(0, lobjDetails.GetProposalDiscretion(#6/1/2024#, #6/30/2024#, msMsgTypId:="4").Tables(0).Rows.Count)
        ' Lists with empty items, a trailing comma, exponents, parentheses, quoted text or an open
        ' quote all make the call return Nothing. So does a subtype list that carries a comment
        ' marker.
        For Each lsList As String In {"1,,2", "3,", "1e5", "3) OR (1=1", "'a' 'b'", "'open"}
            Assert.Null(lobjDetails.GetProposalDiscretion(#6/1/2024#, #6/30/2024#, msMsgTypId:=lsList))
        Next
        Assert.Null(lobjDetails.GetProposalDiscretion(#6/1/2024#, #6/30/2024#, msMsgSubTypId:="0 --"))
    End Sub

End Class
