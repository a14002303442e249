Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' Site-inspection policies, their stages, and the inspections scheduled for a proposal, run through
''' the library's classes against the database stand-in.
''' </summary>
Public Class InspectionPolicyTests

    ''' <summary>
    ''' A fresh instance runs this before each test, so lookups by proposal, policy or designation
    ''' find only the rows that test wrote.
    ''' </summary>
    Public Sub New()
        Empty("B_SiteInspection_Policy", "B_SiteInspection_Policystages", "B_SiteInspection_PolicyAllocation",
              "BP_Misc", "Config_OrgEnumConfig", "Person")
    End Sub

    ''' <summary>Persons of a designation holding the posts given; the post flagged is the last one a visit went to.</summary>
    Private Shared Sub AddInspectors(ByVal piDesignation As Integer, ByVal piFlaggedPost As Integer, ParamArray ByVal piPosts() As Integer)
        For Each liPost As Integer In piPosts
            ' Only the post equal to piFlaggedPost gets SiteVisitLastAssignee 1; passing 0 flags
            ' no one, since every post used here is nonzero.
            Run("INSERT INTO Person (Name, DesignID, PostID, SiteVisitLastAssignee) VALUES (@p0, @p1, @p2, @p3)",
                "Inspector " & liPost, piDesignation, liPost, If(liPost = piFlaggedPost, 1, 0))
        Next
    End Sub

    ''' <summary>
    ''' The policies made here differ only in project and permission type, the two values
    ''' SavePolicyAllocation is given below to pick a policy.
    ''' </summary>
    Private Shared Function AddPolicy(ByVal piProjectType As Integer, ByVal piPermissionType As Integer) As B_SiteInspectionPolicy
        Dim lobjPolicy As New B_SiteInspectionPolicy With {.PolicyNumber = "SIP/1", .ProjectType = piProjectType, .PermissionType = piPermissionType,
            .IsInspectionRequired = "1", .NoOfInspections = 2, .CreatedDate = #1/10/2024#, .ValidityDate = #12/31/2024#, .CreatedBy = 5,
            .IsActive = 1, .OfficeID = 2, .OrgID = 3}
        lobjPolicy.Create()
        Return lobjPolicy
    End Function

    ''' <summary>
    ''' Every stage starts with TotalReceived 4 and the authority and post pair 21 and 31, the same
    ''' values AllocateMe is called with.
    ''' </summary>
    Private Shared Function AddStage(ByVal piPolicyId As Integer, ByVal piDesignation As Integer, ByVal piStage As Integer) As B_SiteInspection_Policystages
        Dim lobjStage As New B_SiteInspection_Policystages With {.PolicyId = piPolicyId, .DesignationId = piDesignation, .Stages = piStage,
            .Remark = "Stage " & piStage, .AuthorityID = 21, .AuthPostID = 31, .TotalReceived = 4, .IsActive = 1}
        lobjStage.SaveInspectionStages()
        Return lobjStage
    End Function

    ''' <summary>The allocation rows of a proposal, in stage order.</summary>
    Private Shared Function Allocations(ByVal piProposalId As Integer) As DataTable
        Return Table("SELECT * FROM B_SiteInspection_PolicyAllocation WHERE ProposalID = @p0 ORDER BY StageID", piProposalId)
    End Function

    <Fact>
    Public Sub PolicyIsCreatedReadListedAndUpdated()
        ' The lookup rows use keys 4 and 6 under OrgID 3, matching the policy's ProjectType,
        ' PermissionType and OrgID; the list is expected to show the key-4 description as
        ' PermissionType and the key-6 one as ProjectName.
        Run("INSERT INTO Config_OrgEnumConfig (BaseEnumValue, MemberValue, Description, OrgID) VALUES (3, 4, @p0, 3)", "Building permission")
        Run("INSERT INTO BP_Misc (ID, Description, OrgID) VALUES (6, @p0, 3)", "Residential")
        Dim liId As Integer = AddPolicy(4, 6).Id
        Assert.True(liId > 0)

        Dim lobjRead As New B_SiteInspectionPolicy
        lobjRead.GetDetailsById(liId)
        Assert.Equal("SIP/1", lobjRead.PolicyNumber)
        Assert.Equal(6, lobjRead.PermissionType)
        Assert.Equal(#1/10/2024#, lobjRead.CreatedDate)
        Assert.Equal(#12/31/2024#, lobjRead.ValidityDate)

        Dim lobjRow As DataRow = lobjRead.GetSiteInspectionList().Tables(0).Rows(0)
        Assert.Equal("Building permission", lobjRow("PermissionType"))
        Assert.Equal("Residential", lobjRow("ProjectName"))
        Assert.Equal(3, CInt(lobjRow("OrgID")))

        ' OfficeID and OrgID are set again before Update and checked afterwards together with
        ' ValidityDate, so the test shows that Update changes the inspection count without losing
        ' those fields.
        lobjRead.NoOfInspections = 3 : lobjRead.OfficeID = 2 : lobjRead.OrgID = 3
        lobjRead.Update()
        Dim lobjAgain As New B_SiteInspectionPolicy
        lobjAgain.GetDetailsById(liId)
        Assert.Equal(3, lobjAgain.NoOfInspections)
        Assert.Equal(#12/31/2024#, lobjAgain.ValidityDate)
        Assert.Equal(2, lobjAgain.OfficeID)
        Assert.Equal(3, lobjAgain.OrgID)
    End Sub

    <Fact>
    Public Sub StagesAreSavedUpdatedListedAndDeleted()
        ' No policy row with ID 7 exists, so saving and listing stages depends only on the
        ' PolicyId value.
        Dim lobjStage As B_SiteInspection_Policystages = AddStage(7, 40, clsEnums.enSiteInspectionStages.After_Seven_Days)
        AddStage(7, 41, clsEnums.enSiteInspectionStages.After_Two_Months)
        lobjStage.Stages = clsEnums.enSiteInspectionStages.After_Three_Days : lobjStage.Remark = "First visit"
        lobjStage.UpdateInspectionStages()

        Dim lobjPolicy As New B_SiteInspectionPolicy
        Dim lobjRows As DataRowCollection = lobjPolicy.GetSiteInspectionStagesList(7).Tables(0).Rows
        Assert.Equal(2, lobjRows.Count)
        Dim lobjRow As DataRow = lobjRows.Cast(Of DataRow).Single(Function(r) CInt(r("ID")) = lobjStage.Id)
        ' After_Three_Days is expected to be stored as 1 in the Stages column.
        Assert.Equal(1, CInt(lobjRow("Stages")))
        Assert.Equal("First visit", lobjRow("Remark"))

        lobjPolicy.DeleteInspectionStages(lobjStage.Id)
        Assert.Equal(1, lobjPolicy.GetSiteInspectionStagesList(7).Tables(0).Rows.Count)
    End Sub

    ''' <summary>AllocateMe reads the counter of the row with that policy, authority and post, and writes it plus one to its own row.</summary>
    <Fact>
    Public Sub AllocateMeCountsAndFlagsTheStage()
        Dim lobjStage As B_SiteInspection_Policystages = AddStage(7, 40, clsEnums.enSiteInspectionStages.After_Seven_Days)
        ' AddStage left TotalReceived at 4, so two calls give 5 and then 6, and IsAlotted ends at
        ' 1.
        lobjStage.AllocateMe(7, 21, 31)
        lobjStage.AllocateMe(7, 21, 31)
        Dim lobjRow As DataRow = clsDataAccessFunctions.GetData("SELECT TotalReceived, IsAlotted FROM B_SiteInspection_Policystages WHERE ID = " & lobjStage.Id,
                                                                 "", Nothing, "TCDataSource").Tables(0).Rows(0)
        Assert.Equal(6, CInt(lobjRow("TotalReceived")))
        Assert.Equal(1, CInt(lobjRow("IsAlotted")))
    End Sub

    <Fact>
    Public Sub AllocationSchedulesEachStageOfTheMatchingPolicy()
        AddInspectors(40, 0, 11, 12)
        ' A decoy policy with the same project type but permission type 7 goes in first, so the
        ' allocation has to pick the policy whose permission type is 6.
        AddPolicy(4, 7)
        Dim liPolicy As Integer = AddPolicy(4, 6).Id
        Dim liStage1 As Integer = AddStage(liPolicy, 40, clsEnums.enSiteInspectionStages.After_Seven_Days).Id
        Dim liStage2 As Integer = AddStage(liPolicy, 40, clsEnums.enSiteInspectionStages.After_Two_Months).Id

        Dim lobjAllocation As New B_SiteInspection_PolicyAllocation
        lobjAllocation.SavePolicyAllocation(900, #3/15/2024#, 4, 6)
        ' After the call the object holds the matched policy's ID and, as checked below, the ID of
        ' the allocation row for the later stage.
        Assert.Equal(liPolicy, lobjAllocation.PolicyId)

        Dim lobjRows As DataTable = Allocations(900)
        Assert.Equal(2, lobjRows.Rows.Count)
        Assert.Equal(lobjAllocation.Id, CInt(lobjRows.Rows(1)("ID")))
        Assert.Equal({liStage1, liStage2}, lobjRows.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("StageID"))).ToArray())
        ' The seven-day stage lands a week after the proposal date, and the two-month stage falls
        ' on the same day of the month two months later.
        Assert.Equal({#3/22/2024#, #5/15/2024#}, lobjRows.Rows.Cast(Of DataRow).Select(Function(r) CDate(r("InspectionDate"))).ToArray())
        Assert.All(lobjRows.Rows.Cast(Of DataRow), Sub(r)
                                                      Assert.Equal(liPolicy, CInt(r("PolicyID")))
                                                      Assert.Equal(#3/15/2024#, CDate(r("ProposalDate")))
                                                      ' Posts 11 and 12 both hold designation 40 and
                                                      ' neither is flagged, so both stages are expected to
                                                      ' go to post 11.
                                                      Assert.Equal(11, CInt(r("AuthorityID")))
                                                  End Sub)
    End Sub

    ''' <summary>Day stages add days, month stages add months (clamped to the month's end); an unknown stage keeps the proposal date.</summary>
    <Fact>
    Public Sub InspectionDateFollowsTheStageOffset()
        AddInspectors(40, 0, 11)
        Dim liPolicy As Integer = AddPolicy(4, 6).Id
        For Each liStage As Integer In {clsEnums.enSiteInspectionStages.After_Three_Days, clsEnums.enSiteInspectionStages.After_Fifteen_Days,
                                        clsEnums.enSiteInspectionStages.After_One_Months, clsEnums.enSiteInspectionStages.After_Twelve_Months, 99}
            ' Stage rows are inserted in list order and Allocations sorts by StageID, so the
            ' expected dates follow this list; 99 is not one of the listed stage values.
            AddStage(liPolicy, 40, liStage)
        Next
        Dim lobjAllocation As New B_SiteInspection_PolicyAllocation
        lobjAllocation.SavePolicyAllocation(901, #1/31/2024#, 4, 6)

        ' Worked through from the 31st of January: three and fifteen days give the 3rd and 15th of
        ' February; one month clamps to the 29th, February's last day in that leap year; twelve
        ' months give the 31st a year on; 99 keeps the proposal date.
        Assert.Equal({#2/3/2024#, #2/15/2024#, #2/29/2024#, #1/31/2025#, #1/31/2024#},
                     Allocations(901).Rows.Cast(Of DataRow).Select(Function(r) CDate(r("InspectionDate"))).ToArray())
    End Sub

    ''' <summary>The post after the last assignee is chosen, wrapping to the first; with no one flagged the first is chosen.</summary>
    <Fact>
    Public Sub AuthorityIsTheNextPostRoundRobin()
        ' Designation 40 takes posts in ascending order 11, 12, 13 and has 12 flagged, so 13
        ' follows; designation 41 has 13 flagged and wraps to 11; designation 42 was inserted as
        ' 12 then 11 with no flag, yet 11 is expected, so "first" means the lowest post.
        AddInspectors(40, 12, 13, 11, 12)
        AddInspectors(41, 13, 11, 12, 13)
        AddInspectors(42, 0, 12, 11)
        Dim liPolicy As Integer = AddPolicy(4, 6).Id
        For Each liDesignation As Integer In {40, 41, 42}
            ' All stages share one offset and differ only in designation, so the authority is the
            ' only value that changes from row to row.
            AddStage(liPolicy, liDesignation, clsEnums.enSiteInspectionStages.After_Three_Days)
        Next
        Dim lobjAllocation As New B_SiteInspection_PolicyAllocation
        lobjAllocation.SavePolicyAllocation(902, #1/31/2024#, 4, 6)

        Assert.Equal({13, 11, 11}, Allocations(902).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("AuthorityID"))).ToArray())
    End Sub

    ''' <summary>With no one holding the stage's designation the failure is logged and the stage is still scheduled, to authority 0.</summary>
    <Fact>
    Public Sub StageWithNoInspectorIsScheduledToNoAuthority()
        Dim liPolicy As Integer = AddPolicy(4, 6).Id
        ' No Person rows exist in this test, so nobody holds designation 40.
        AddStage(liPolicy, 40, clsEnums.enSiteInspectionStages.After_Three_Days)
        Dim lobjAllocation As New B_SiteInspection_PolicyAllocation
        lobjAllocation.SavePolicyAllocation(903, #1/31/2024#, 4, 6)

        Dim lobjRows As DataTable = Allocations(903)
        Assert.Equal(1, lobjRows.Rows.Count)
        Assert.Equal(0, CInt(lobjRows.Rows(0)("AuthorityID")))
    End Sub

End Class
