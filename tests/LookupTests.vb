Imports Xunit

''' <summary>
''' Lookup masters (BP_Misc, proposal masters, circulars, survey numbers), organisation enum
''' configuration and location mappings, run through the library's classes against the database stand-in.
''' </summary>
Public Class LookupTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so this runs before every test. It
    ''' names each table the tests below write, whether through a library Save or straight through
    ''' Run, so each test starts from the tables as Empty leaves them.
    ''' </summary>
    Public Sub New()
        Empty("BP_Misc", "BP_ProposalMaster", "Mst_ProposalMaster", "Mst_Circular", "Mst_SurveyMaster",
              "Config_OrgEnumConfig", "LocationEnumMapping", "LocationMapping")
    End Sub

    ''' <summary>
    ''' Every entry gets OrgID 3 and EnumConfigValue 7. ShortName and ExtAppCode are built from the
    ''' code, so code "R1" gives ShortName "R1-S" and ExtAppCode "X-R1", the values the tests look
    ''' up later. Save runs before the object is returned, so the caller can read the ID it
    ''' assigned.
    ''' </summary>
    Private Shared Function AddMisc(ByVal penType As BP_Misc.enUseType, ByVal piParentID As Integer, ByVal psCode As String, ByVal psDescription As String) As BP_Misc
        Dim lobjMisc As New BP_Misc With {.Type = penType, .ParentID = piParentID, .Code = psCode, .Description = psDescription,
            .ShortName = psCode & "-S", .OrgID = 3, .EnumConfigValue = 7, .ExtAppCode = "X-" & psCode}
        lobjMisc.Save()
        Return lobjMisc
    End Function

    ''' <summary>
    ''' Every row goes under base enum ProposalType for org 3 and is active. ShortDesc is the first
    ''' three characters of the description, so "Shop line" gives "Sho". ExtAppCode is "E" plus the
    ''' member value, so member 2 is found later as "E2".
    ''' </summary>
    Private Shared Function AddConfig(ByVal piMemberValue As Integer, ByVal psDescription As String) As clsOrgEnumConfig
        Dim lobjConfig As New clsOrgEnumConfig With {.BaseEnum = clsEnums.enOrgEnumConfig.ProposalType, .MemberValue = piMemberValue,
            .Description = psDescription, .ShortDesc = Left(psDescription, 3), .ActiveForOrg = True, .OrgID = 3, .ExtAppCode = "E" & piMemberValue}
        lobjConfig.SaveData()
        Return lobjConfig
    End Function

    ''' <summary>
    ''' Reads the Code column of the first table in row order. Callers compare against fixed arrays,
    ''' so row order is part of each assertion unless the caller sorts, as the code-list test does.
    ''' </summary>
    Private Shared Function Codes(ByVal pobjData As DataSet) As String()
        Return pobjData.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Code"))).ToArray()
    End Function

    <Fact>
    Public Sub MiscEntryIsSavedListedUpdatedAndMarkedDeleted()
        ' The parent has ParentID 0 and the child takes the parent's saved ID, giving the
        ' parent-based lookups below one level to find.
        Dim lobjParent As BP_Misc = AddMisc(BP_Misc.enUseType.LandUse, 0, "R", "Residential")
        Dim lobjChild As BP_Misc = AddMisc(BP_Misc.enUseType.SubUse, lobjParent.ID, "R1", "Bungalow")
        ' Saving assigns rising IDs, so the child, saved second, has the larger one.
        Assert.True(lobjChild.ID > lobjParent.ID)
        ' With an empty code list and org 3, GetLandUse returns the LandUse parent alone; the
        ' SubUse child is left out by its type.
        Assert.Equal({"R"}, Codes(lobjParent.GetLandUse(BP_Misc.enUseType.LandUse, "", 3)))
        Assert.Equal({"R1"}, Codes(lobjParent.GetMyDetailByParentId(lobjParent.ID, , 3, , , 0)))

        Dim lobjRead As New BP_Misc
        lobjRead.GetMyDetail(lobjChild.ID)
        Assert.Equal("Bungalow", lobjRead.Description)
        Assert.Equal(BP_Misc.enUseType.SubUse, lobjRead.Type)
        Assert.Equal("R1-S", lobjRead.ShortName)
        ' Update writes the changed description back to the row loaded by GetMyDetail, and a fresh
        ' object looked up by type, code and parent ID then sees "Row house".
        lobjRead.Description = "Row house"
        lobjRead.Update()
        Dim lobjByCode As New BP_Misc
        lobjByCode.GetMyDetailByCode(BP_Misc.enUseType.SubUse, "R1", lobjParent.ID)
        Assert.Equal("Row house", lobjByCode.Description)

        ' MarkAsDelete returns True and the child drops out of the parent listing, yet the row
        ' stays: the lookup by ExtAppCode "X-R1" still finds it, with IsDeleted 1.
        Assert.True(lobjRead.MarkAsDelete(lobjChild.ID))
        Assert.Empty(Codes(lobjParent.GetMyDetailByParentId(lobjParent.ID, , , , , 0)))
        Dim lobjByExt As New BP_Misc
        lobjByExt.GetDetailByExtAppCode("X-R1", 3)
        Assert.Equal(1, lobjByExt.IsDeleted)
        ' Both entries carry EnumConfigValue 7 from AddMisc, so the count of two includes the
        ' child marked as deleted.
        Assert.Equal(2, lobjByExt.GetDetailByEnumConfigValue(7, , 3).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub MiscFiltersTakeCodeListsAndSkipUnsetValues()
        AddMisc(BP_Misc.enUseType.LandUse, 0, "R", "Residential")
        AddMisc(BP_Misc.enUseType.LandUse, 0, "C", "Commercial")
        AddMisc(BP_Misc.enUseType.LandUse, 0, "I", "Industrial")
        Dim lobjMisc As New BP_Misc
        ' The code list is written with the quote-comma-quote separators between codes, so "R' ,
        ' 'C" selects R and C but not I. The result is sorted because only the set of codes is
        ' asserted.
        Assert.Equal({"C", "R"}, Codes(lobjMisc.GetLandUse(BP_Misc.enUseType.LandUse, "R' , 'C")).OrderBy(Function(s) s).ToArray())
        ' An org argument of 0 still finds I, which was saved under org 3, so 0 does not narrow
        ' the result to any org.
        Assert.Equal({"I"}, Codes(lobjMisc.GetLandUse(BP_Misc.enUseType.LandUse, "I", 0)))
        ' A fourth argument of 1 gives nothing for code R here.
        Assert.Empty(Codes(lobjMisc.GetLandUse(BP_Misc.enUseType.LandUse, "R", , 1)))
        ' Only LandUse entries exist in this test, so asking for SubUse gives an empty list.
        Assert.Empty(Codes(lobjMisc.GetLandUse(BP_Misc.enUseType.SubUse)))
    End Sub

    <Fact>
    Public Sub ProposalMasterIsSavedListedInSortOrderAndDeleted()
        ' The caller sets ID itself; 10 and 11 are the keys GetMyDetail and Delete use below.
        Dim lobjGround As New BP_ProposalMaster With {.ID = 10, .Type = "Floor", .Description = "Ground", .Remarks = "", .Width = 2.5, .SortId = 2}
        lobjGround.Save()
        Dim lobjBasement As New BP_ProposalMaster With {.ID = 11, .Type = "Floor", .Description = "Basement", .Remarks = "", .SortId = 1}
        lobjBasement.Save()
        ' The type is given as "floor" against the stored "Floor", and both rows still come back.
        ' They are ordered by SortId, Basement (1) before Ground (2), hence IDs 11 then 10.
        Dim lobjList As DataTable = lobjGround.GetListOfProposalMaster("floor").Tables(0)
        Assert.Equal({11, 10}, lobjList.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ID"))).ToArray())
        ' CheckForUniqueName returns False for a name already held, matched here without regard to
        ' case, and True for a new one.
        Assert.False(lobjGround.CheckForUniqueName("ground"))
        Assert.True(lobjGround.CheckForUniqueName("Terrace"))

        Dim lobjRead As New BP_ProposalMaster
        lobjRead.GetMyDetail(10)
        Assert.Equal("Ground", lobjRead.Description)
        Assert.Equal(2.5, lobjRead.Width)
        lobjRead.Description = "Stilt"
        lobjRead.Update()
        ' After Delete(11) only the Ground row remains, carrying the description set by Update.
        lobjRead.Delete(11)
        lobjList = lobjRead.GetListOfProposalMaster("Floor").Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("Stilt", lobjList.Rows(0)("Description"))

        ' A culture with a decimal comma must not reach the SQL of Save or Update.
        Dim lobjCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Under de-DE the number 1.25 prints as "1,25". Both a Save and an Update run under this
        ' culture.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("de-DE")
        Dim lobjTerrace As New BP_ProposalMaster With {.ID = 12, .Type = "Floor", .Description = "Terrace", .Remarks = "", .Width = 1.25, .SortId = 3}
        lobjTerrace.Save()
        lobjRead.Width = 3.75
        lobjRead.Update()
        ' The original culture is put back before the read, so the final check compares the stored
        ' numbers.
        System.Threading.Thread.CurrentThread.CurrentCulture = lobjCulture
        lobjList = lobjRead.GetListOfProposalMaster("Floor").Tables(0)
        ' Rows are ordered by SortId, so the updated Ground row (SortId 2, now 3.75) precedes
        ' Terrace (SortId 3, 1.25).
        Assert.Equal({3.75, 1.25}, lobjList.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("Width"))).ToArray())
    End Sub

    <Fact>
    Public Sub ProposalMasterValuesAreReadByTypeAndKey()
        ' Rows are put straight in by SQL. EnumType 2 holds two entries, and EnumType 3 holds one
        ' with the same EnumId 5 as Industrial.
        Run("INSERT INTO Mst_ProposalMaster (EnumId, EnumType, Name) VALUES (@p0, 2, @p1)", 5, "Industrial")
        Run("INSERT INTO Mst_ProposalMaster (EnumId, EnumType, Name) VALUES (@p0, 2, @p1)", 1, "Residential")
        Run("INSERT INTO Mst_ProposalMaster (EnumId, EnumType, Name) VALUES (@p0, 3, @p1)", 5, "Other list")
        Dim lobjMaster As New Mst_ProposalMaster
        ' Only the two EnumType 2 rows come back; the type 3 row is left out.
        Dim lobjRows As DataTable = lobjMaster.GetDetailByType(2).Tables(0)
        Assert.Equal({"Industrial", "Residential"}, lobjRows.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).ToArray())
        ' The key is the type plus the EnumId as text, so "5" under type 2 picks Industrial and
        ' not the type 3 row that shares EnumId 5.
        lobjMaster.GetMyDetail(2, "5")
        Assert.Equal("Industrial", lobjMaster.Name)
        Assert.Equal("5", lobjMaster.EnumId)
    End Sub

    <Fact>
    Public Sub CircularsAreListedByTypeThenNewestFirst()
        ' VB date literals are month/day/year, so these are 5 January 2023, 5 June 2024 and 1
        ' January 2020.
        Run("INSERT INTO Mst_Circular (CircularDesc, CircularDate, FileName, PhysicalPath, Type) VALUES (@p0, @p1, 'a.pdf', '/c', 3)", "Old circular", #1/5/2023#)
        Run("INSERT INTO Mst_Circular (CircularDesc, CircularDate, FileName, PhysicalPath, Type) VALUES (@p0, @p1, 'b.pdf', '/c', 3)", "New circular", #6/5/2024#)
        Run("INSERT INTO Mst_Circular (CircularDesc, CircularDate, FileName, PhysicalPath, Type) VALUES (@p0, @p1, 'd.pdf', '/c', 1)", "DCR", #1/1/2020#)
        ' The type 1 circular comes first although it is the oldest, and within type 3 the 2024
        ' circular precedes the 2023 one.
        Dim lobjRows As DataTable = New Mst_Circular().GetCircular().Tables(0)
        Assert.Equal({"DCR", "New circular", "Old circular"}, lobjRows.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CircularDesc"))).ToArray())
    End Sub

    <Fact>
    Public Sub SurveyNumberIsCreatedFoundListedAndRenamed()
        Dim lobjSurvey As New Mst_SurveyMaster With {.VillageId = 4, .CategoryType = Mst_SurveyMaster.enCategoryType.CTS_No, .Name = "12A", .Flag = 1}
        ' Create returns the new ID, which the later read uses.
        Dim liId As Integer = lobjSurvey.Create()
        Assert.True(liId > 0)
        ' The search matches "12a" against the stored "12A", and finds the entry with 2 as its
        ' second argument but not with 1.
        Assert.True(lobjSurvey.SearchSurveyNo(4, 2, "12a"))
        Assert.False(lobjSurvey.SearchSurveyNo(4, 1, "12A"))
        Assert.Equal(1, lobjSurvey.GetList(4, 2, 1).Rows.Count)
        ' GetList given the lower-case name as its fourth argument returns no rows, unlike
        ' SearchSurveyNo above.
        Assert.Equal(0, lobjSurvey.GetList(4, , , "12a").Rows.Count)

        lobjSurvey.Name = "12B" : lobjSurvey.Flag = 0
        ' Update writes the new name and flag to the row Create made. The read by that ID shows
        ' both, with the category unchanged.
        lobjSurvey.Update()
        Dim lobjRead As New Mst_SurveyMaster
        lobjRead.GetMyDetail(liId)
        Assert.Equal("12B", lobjRead.Name)
        Assert.Equal(0S, lobjRead.Flag)
        Assert.Equal(Mst_SurveyMaster.enCategoryType.CTS_No, lobjRead.CategoryType)
    End Sub

    <Fact>
    Public Sub OrgEnumValueIsSavedLoadedUpdatedAndDeleted()
        Dim lobjSaved As clsOrgEnumConfig = AddConfig(2, "Shop line")
        ' A positive ID shows that SaveData inserted a row for a new object.
        Assert.True(lobjSaved.ID > 0)

        Dim lobjRead As New clsOrgEnumConfig
        ' The lookup is by org, enum Type and member value, though the row was saved under the
        ' base-enum value ProposalType. Finding the same ID shows the Type leads to that base
        ' enum.
        lobjRead.GetMyDetail(3, GetType(clsEnums.enProposalType), 2)
        Assert.Equal(lobjSaved.ID, lobjRead.ID)
        Assert.Equal("Shop line", lobjRead.Description)
        Assert.True(lobjRead.ActiveForOrg)
        lobjRead.Description = "Shops"
        ' SaveData on an object that already holds an ID changes that row. The lookups below see
        ' "Shops", and the member list "1, 2" yields a single row, so no second row was added.
        lobjRead.SaveData()

        Dim lobjByCode As New clsOrgEnumConfig
        lobjByCode.GetMyDetailByExtAppCode(3, clsEnums.enOrgEnumConfig.ProposalType, "E2")
        Assert.Equal("Shops", lobjByCode.Description)
        Dim lobjByType As New clsOrgEnumConfig
        ' Here the org is 0 and the member list comes already quoted; the saved org-3 row is still
        ' the one found.
        lobjByType.GetOrgEnumByTyp(0, GetType(clsEnums.enProposalType), "'2'")
        Assert.Equal(lobjSaved.ID, lobjByType.ID)
        Assert.Equal(1, CType(lobjByType.GetOrgEnumByBaseEnumValue(3, GetType(clsEnums.enProposalType), "1, 2"), DataTable).Rows.Count)

        ' MarkAsDelete keeps the row. The base-enum lookup with a fifth argument of 0 leaves ID at
        ' 0, while loading by ID alone still finds the row with IsDeleted 1.
        Assert.True(lobjRead.MarkAsDelete(lobjSaved.ID))
        lobjRead.GetMyDetail(3, clsEnums.enOrgEnumConfig.ProposalType, 2, , 0)
        Assert.Equal(0, lobjRead.ID)
        lobjRead.GetMyDetail(lobjSaved.ID)
        Assert.Equal(1S, lobjRead.IsDeleted)
        ' Delete removes the row, so a fresh object loaded by that ID keeps ID 0.
        lobjRead.Delete(lobjSaved.ID)
        Dim lobjGone As New clsOrgEnumConfig
        lobjGone.GetMyDetail(lobjSaved.ID)
        Assert.Equal(0, lobjGone.ID)
    End Sub

    <Fact>
    Public Sub OrgEnumsListStoredValuesForTheOrganisation()
        AddConfig(2, "Shops")
        AddConfig(1, "Homes")
        Dim lobjList As New clsOrgEnumConfigs
        ' The members were saved as 2 then 1, and ordering by "MemberValue" gives Homes before
        ' Shops.
        lobjList.GetOrgEnums(3, GetType(clsEnums.enProposalType), "MemberValue")
        Assert.Equal({"Homes", "Shops"}, lobjList.Cast(Of clsOrgEnumConfig).Select(Function(c) c.Description).ToArray())
        lobjList.Clear()
        lobjList.GetActiveforOrgEnums(3, clsEnums.enOrgEnumConfig.ProposalType)
        ' Both rows were saved with ActiveForOrg True, so the active list holds both.
        Assert.Equal(2, lobjList.Count)
    End Sub

    <Fact>
    Public Sub EnumTypesMapBothWaysAndFillDefaults()
        ' GetEnumType maps a base-enum value to its enum type even where the names differ, as
        ' NOCType to enFormType, and gives Nothing for BuildingSubUse. GetEnumValue goes the other
        ' way and gives None for a type it has no entry for.
        Assert.Same(GetType(clsEnums.enFormType), clsOrgEnumConfigs.GetEnumType(clsEnums.enOrgEnumConfig.NOCType))
        Assert.Same(GetType(clsEnums.enIdProof), clsOrgEnumConfigs.GetEnumType(clsEnums.enOrgEnumConfig.enIdProof))
        Assert.Null(clsOrgEnumConfigs.GetEnumType(clsEnums.enOrgEnumConfig.BuildingSubUse))
        Assert.Equal(clsEnums.enOrgEnumConfig.FlatType, clsOrgEnumConfigs.GetEnumValue(GetType(clsEnums.FlatTypeEnum)))
        Assert.Equal(clsEnums.enOrgEnumConfig.None, clsOrgEnumConfigs.GetEnumValue(GetType(BP_Misc.enUseType)))

        ' No stored rows (or an unmapped type): one default per member, named from the member.
        Dim lobjList As New clsOrgEnumConfigs
        ' Org 3 has no stored month rows, so all twelve members come back as defaults, JANUARY
        ' first.
        lobjList.GetOrgEnums(3, GetType(clsEnums.enMonthList))
        Assert.Equal(12, lobjList.Count)
        Assert.Equal("JANUARY", lobjList(0).Description)
        ' Index 3 holds a use-type member, so the twelve month entries from the previous call are
        ' not kept ahead of the new ones.
        lobjList.GetOrgEnums(3, GetType(BP_Misc.enUseType))
        Assert.Equal("DCRCell Level", lobjList(3).MemberDescription)

        ' GetEnums lays a stored row over the default of its member.
        AddConfig(3, "Mixed use")
        lobjList.Clear()
        ' The list holds one entry per member of enProposalType. The stored member 3 sits at index
        ' 2, where its Description replaces the default while MemberDescription keeps the member's
        ' own text; index 0 keeps its default.
        lobjList.GetEnums(3, clsEnums.enOrgEnumConfig.ProposalType)
        Assert.Equal([Enum].GetValues(GetType(clsEnums.enProposalType)).Length, lobjList.Count)
        Assert.Equal("Residential", lobjList(0).Description)
        Assert.Equal("Mixed use", lobjList(2).Description)
        Assert.Equal("Residential Commercial", lobjList(2).MemberDescription)
    End Sub

    <Fact>
    Public Sub OrgEnumsRejectAnUnsafeMemberList()
        AddConfig(2, "Shops")
        Dim lobjList As New clsOrgEnumConfigs
        ' The fifth argument carries member values. When it holds a statement after the value, the
        ' call gives no rows, and the stored row survives, since the plain list "2" still finds
        ' it.
        lobjList.GetOrgEnums(3, GetType(clsEnums.enProposalType), "", -1, "2); DELETE FROM Config_OrgEnumConfig --")
        Assert.Equal(0, lobjList.Count)
        lobjList.GetOrgEnums(3, GetType(clsEnums.enProposalType), "", -1, "2")
        Assert.Equal(1, lobjList.Count)
    End Sub

    <Fact>
    Public Sub LocationEnumMappingIsSavedListedUpdatedAndDeleted()
        Dim lobjMap As New LocationEnumMapping With {.OrgID = 3, .LocationID = 5, .FlagType = 1, .FlagValue = 40}
        ' Save returns True and sets ID, which is kept for the reads and the delete below.
        Assert.True(lobjMap.Save())
        Dim llId As Long = lobjMap.ID
        ' Two more rows are added at location 5: one with no OrgID and one belonging to org 4.
        Run("INSERT INTO LocationEnumMapping (LocationID, FlagType, FlagValue) VALUES (5, 1, @p0)", 41)
        Run("INSERT INTO LocationEnumMapping (OrgID, LocationID, FlagType, FlagValue) VALUES (4, 5, 1, @p0)", 42)
        ' Two of the three rows at location 5 come back for org 3. The saved row is one of them,
        ' as one row remains after it is deleted.
        Assert.Equal(2, lobjMap.GetList(5, 3).Tables(0).Rows.Count)

        lobjMap.FlagValue = 45
        Assert.True(lobjMap.Update())
        Dim lobjRead As New LocationEnumMapping
        lobjRead.GetMyDetail(llId)
        Assert.Equal(45, lobjRead.FlagValue)
        ' Delete takes the IDs as text; the non-numeric entry after the real ID does not stop that
        ' ID being removed.
        lobjRead.Delete(llId & ", x")
        Assert.Equal(1, lobjRead.GetList(5, 3).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub LocationEnumMappingKeepsItsRowAcrossUpdates()
        Dim lobjMap As New LocationEnumMapping With {.OrgID = 3, .LocationID = 6, .FlagType = 1, .FlagValue = 40}
        lobjMap.Save()
        Dim llId As Long = lobjMap.ID
        lobjMap.FlagValue = 45
        ' Two updates in a row must both land on the row Save created, and the read by the saved
        ' ID sees the last value, 46.
        lobjMap.Update()
        lobjMap.FlagValue = 46
        lobjMap.Update()
        Dim lobjRead As New LocationEnumMapping
        lobjRead.GetMyDetail(llId)
        Assert.Equal(46, lobjRead.FlagValue)
    End Sub

    <Fact>
    Public Sub LocationEnumMappingForEveryOrganisationIsLoaded()
        ' Run hands back the value of RETURNING ID for a row that has no OrgID.
        Dim llId As Long = Run("INSERT INTO LocationEnumMapping (LocationID, FlagType, FlagValue) VALUES (7, 1, @p0) RETURNING ID", 47)
        Dim lobjRead As New LocationEnumMapping
        lobjRead.GetMyDetail(llId)
        ' A row with no OrgID loads with OrgID 0.
        Assert.Equal(0, lobjRead.OrgID)
        Assert.Equal(47, lobjRead.FlagValue)
    End Sub

    <Fact>
    Public Sub MiscEntryWithSemicolonInTextGetsItsId()
        ' The description holds a semicolon; the ID that Save sets still reads back this row with
        ' its text whole.
        Dim lobjMisc As BP_Misc = AddMisc(BP_Misc.enUseType.LandUse, 0, "M", "Mixed; use")
        Dim lobjRead As New BP_Misc
        lobjRead.GetMyDetail(lobjMisc.ID)
        Assert.Equal("Mixed; use", lobjRead.Description)
    End Sub

    <Fact>
    Public Sub LocationMappingIsSavedListedJoinedAndDeleted()
        ' The misc entry is of type LocationType, and the enum mapping at location 8 has its
        ' FlagValue set to that entry's ID.
        Dim lobjMisc As BP_Misc = AddMisc(BP_Misc.enUseType.LocationType, 0, "W", "Ward")
        Dim lobjEnumMap As New LocationEnumMapping With {.OrgID = 3, .LocationID = 8, .FlagType = 6, .FlagValue = lobjMisc.ID}
        lobjEnumMap.Save()
        ' The location mapping uses the same misc ID as its category, so GetMiscList can reach the
        ' "Ward" description from location 8.
        Dim lobjMap As New LocationMapping With {.CategoryId = lobjMisc.ID, .LocationId = 8, .LocMapId = 20}
        lobjMap.Save()
        Assert.True(lobjMap.Id > 0)
        Assert.Equal(20, CInt(lobjMap.GetLocMapList(8, lobjMisc.ID).Tables(0).Rows(0)("LocMapId")))
        Assert.Equal("Ward", lobjMap.GetMiscList(8).Tables(0).Rows(0)("Description"))
        ' DeleteByLocID, given the location and the category, removes the mapping and leaves none
        ' at location 8.
        lobjMap.DeleteByLocID(8, lobjMisc.ID)
        Assert.Equal(0, lobjMap.GetLocMapList(8).Tables(0).Rows.Count)
    End Sub

End Class
