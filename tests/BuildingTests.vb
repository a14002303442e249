Imports Xunit

''' <summary>
''' Proposed buildings, their floors and units, and the services each building needs, run through the
''' library's classes against the database stand-in.
''' </summary>
Public Class BuildingTests

    ''' <summary>
    ''' Runs before each test, because xUnit makes a new instance for every test. All ten tables
    ''' used below are listed, so row counts start from zero.
    ''' </summary>
    Public Sub New()
        Empty("B_ProjectBuildings", "B_ProjectBuildingFloors", "B_FloorWiseBuildDetails", "BP_FlatDetails",
              "BP_MahadaDetails", "BPTMC_BuildingHead", "BPTMC_BuildingDetails", "B_PowerReqBuilding",
              "B_DcsReqBuilding", "B_UtilityStatementBuilding")
    End Sub

    ''' <summary>
    ''' Every building made here is Residential, and its detail name is derived from its name. Save
    ''' returns the new BuildingId, which serves as a ParentId for child buildings.
    ''' </summary>
    Private Shared Function SaveBuilding(ByVal piProposalId As Integer, ByVal psName As String, ByVal pdHeight As Double,
                                         ByVal plFloors As Long, Optional ByVal piParentId As Integer = 0) As Integer
        Return New B_ProjectBuildings With {.ProposalId = piProposalId, .BuildingName = psName, .BuildingDetailName = psName & " detail",
            .BuildingUse = clsEnums.enBuildingUse.Residential, .BuildingHeight = pdHeight, .NoofFloors = plFloors, .ParentId = piParentId}.Save()
    End Function

    ''' <summary>
    ''' Every floor made here is Residential with ResiGrdNo "2". Save returns the new FloorId.
    ''' </summary>
    Private Shared Function SaveFloor(ByVal piBuildingId As Integer, ByVal psName As String, ByVal pdSlabArea As Double) As Integer
        Return New B_ProjectBuildingFloors With {.BuildingId = piBuildingId, .FloorName = psName, .TotalSlabArea = pdSlabArea,
            .FloorUse = clsEnums.enBuildingUse.Residential, .ResiGrdNo = "2"}.Save()
    End Function

    <Fact>
    Public Sub ProjectBuildingIsSavedListedUpdatedAndDeleted()
        ' Heights are 15.5, 9 and 6. "Tower A wing" is the child of "Tower A" through ParentId.
        Dim liTower As Integer = SaveBuilding(701, "Tower A", 15.5, 5)
        Dim liWing As Integer = SaveBuilding(701, "Tower A wing", 9, 3, liTower)
        SaveBuilding(701, "Club House", 6, 1)
        Assert.True(liTower > 0)

        Dim lobjRead As New B_ProjectBuildings
        lobjRead.GetProjectBuildingsById(liTower)
        Assert.Equal("Tower A", lobjRead.BuildingName)
        ' PlotId was never set, so it loads as 0. The filter at the next comment reuses that 0.
        Assert.Equal(0, lobjRead.PlotId)
        Assert.Equal(15.5, lobjRead.BuildingHeight)
        Assert.Equal(clsEnums.enBuildingUse.Residential, lobjRead.BuildingUse)

        ' Sorting on BuildingHeight descending gives 15.5, 9, 6, which is why the expected order
        ' is Tower A, Tower A wing, Club House.
        Dim lobjList As DataTable = lobjRead.GetAllProjectBuildings(miProposalID:=701, psSortBy:="BuildingHeight", psOrderBy:="desc").Tables(0)
        Assert.Equal({"Tower A", "Tower A wing", "Club House"}, lobjList.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("BuildingName"))).ToArray())
        ' pbAllBuildings True narrows this proposal's three buildings to two.
        Assert.Equal(2, lobjRead.GetAllProjectBuildings(miProposalID:=701, pbAllBuildings:=True).Tables(0).Rows.Count)
        ' The name filter matches "tower" inside "Tower A" and "Tower A wing", ignoring case. Club
        ' House is left out.
        Assert.Equal(2, lobjRead.GetAllProjectBuildings(miProposalID:=701, msBuildingName:="tower").Tables(0).Rows.Count)
        ' Buildings saved without a plot load PlotId 0, and filtering by that 0 finds them.
        Assert.Equal(3, lobjRead.GetAllProjectBuildings(miPlotId:=lobjRead.PlotId, miProposalID:=701).Tables(0).Rows.Count)

        ' Two assignments on one line. NoOfWCs is never set at creation, so the reload shows the
        ' update wrote it.
        lobjRead.BuildingHeight = 18 : lobjRead.NoOfWCs = 4
        lobjRead.UpdateProjectBuildings()
        lobjRead.GetProjectBuildingsById(liTower)
        Assert.Equal(18.0, lobjRead.BuildingHeight)
        Assert.Equal(4, lobjRead.NoOfWCs)

        ' Deleting a building takes the buildings under it along.
        lobjRead.DeleteByID(liTower)
        ' Loading an ID that no longer exists resets BuildingId to 0. That is how the removal of
        ' the wing is detected.
        lobjRead.GetProjectBuildingsById(liWing)
        Assert.Equal(0, lobjRead.BuildingId)
        ' Only Club House is left. DeleteByProposalID then clears everything under proposal 701.
        Assert.Equal(1, lobjRead.GetAllProjectBuildings(miProposalID:=701).Tables(0).Rows.Count)
        lobjRead.DeleteByProposalID(701)
        Assert.Equal(0, lobjRead.GetAllProjectBuildings(miProposalID:=701).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub BuildingFloorIsSavedListedUpdatedAndDeleted()
        Dim liBuilding As Integer = SaveBuilding(702, "Tower B", 12, 4)
        Dim liGround As Integer = SaveFloor(liBuilding, "GROUND FLOOR", 200)
        SaveFloor(liBuilding, "FIRST FLOOR", 180)

        Dim lobjFloor As New B_ProjectBuildingFloors
        ' GetDetailByFloorId fills the object's properties from the stored floor.
        lobjFloor.GetDetailByFloorId(liGround)
        Assert.Equal(liBuilding, lobjFloor.BuildingId)
        Assert.Equal("GROUND FLOOR", lobjFloor.FloorName)
        Assert.Equal("2", lobjFloor.ResiGrdNo)
        ' Lists the floors of one building. Both floors saved above belong to it.
        Assert.Equal(2, lobjFloor.GetBuildingFloorsByBuildingId(liBuilding).Tables(0).Rows.Count)

        ' CommGrdNo was never set by SaveFloor, so the reload proves the update wrote a new
        ' column, not only changed one.
        lobjFloor.TotalSlabArea = 210 : lobjFloor.CommGrdNo = "1"
        lobjFloor.Update()
        lobjFloor.GetDetailByFloorId(liGround)
        Assert.Equal(210.0, lobjFloor.TotalSlabArea)
        Assert.Equal("1", lobjFloor.CommGrdNo)

        ' Deleting by floor ID leaves the other floor. Reloading the deleted ID resets FloorId to
        ' 0.
        lobjFloor.DeleteByFloorID(liGround)
        lobjFloor.GetDetailByFloorId(liGround)
        Assert.Equal(0, lobjFloor.FloorId)
        Assert.Equal(1, lobjFloor.GetBuildingFloorsByBuildingId(liBuilding).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub FloorWiseBuildDetailIsSavedListedAndDeleted()
        ' Two floors of one building under proposal 703, with fractional FSI values.
        Dim lobjFirst As New B_FloorWiseBuildDetails With {.ProposalId = 703, .BuildingName = "Tower C", .FloorName = "GROUND FLOOR", .FloorBUArea = 150, .FloorFSI = 0.5}
        lobjFirst.Save()
        Dim lobjSecond As New B_FloorWiseBuildDetails With {.ProposalId = 703, .BuildingName = "Tower C", .FloorName = "FIRST FLOOR", .FloorBUArea = 140, .FloorFSI = 0.45}
        lobjSecond.Save()
        Assert.True(lobjFirst.Id > 0)

        Dim lobjRead As New B_FloorWiseBuildDetails
        lobjRead.GetMyDetail(lobjFirst.Id)
        Assert.Equal("GROUND FLOOR", lobjRead.FloorName)
        ' The 0.5 FSI must come back exact.
        Assert.Equal(0.5, lobjRead.FloorFSI)
        Dim lobjList As DataTable = lobjRead.GetDetailByProposalId(703).Tables(0)
        ' The default list order puts the second saved row first.
        Assert.Equal(lobjSecond.Id, CLng(lobjList.Rows(0)("Id")))
        ' Passing "FloorName" reverses that order for these two rows, leaving "FIRST FLOOR"
        ' second.
        Assert.Equal("FIRST FLOOR", lobjRead.GetDetailByProposalId(703, "FloorName").Tables(0).Rows(1)("FloorName"))

        ' Delete takes the proposal ID and removes every row of that proposal.
        lobjRead.Delete(703)
        Assert.Equal(0, lobjRead.GetDetailByProposalId(703).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub FlatDetailsAreCreatedListedUpdatedAndDeleted()
        ' A flat and a shop in the same building on different floors, so the distinct-floor count
        ' at 314 is 2.
        Dim lobjFlat As New BP_FlatDetails With {.ProposalID = 704, .BuildingName = "Tower D", .FloorName = "First Floor", .FlatNo = "101",
            .BuildUpArea = 60, .CarpetArea = 50, .FlatType = BP_FlatDetails.FlatTypeEnum.FLAT}
        ' Create returns the new ID as a Long.
        Dim llFlat As Long = lobjFlat.Create()
        Dim lobjShop As New BP_FlatDetails With {.ProposalID = 704, .BuildingName = "Tower D", .FloorName = "Ground Floor", .FlatNo = "G1",
            .BuildUpArea = 40, .FlatType = BP_FlatDetails.FlatTypeEnum.SHOP}
        lobjShop.Create()
        Assert.True(llFlat > 0)

        ' The DataTable listing is filtered by proposal and unit ID. UnitID starts at 0 before
        ' UpdateUnitID assigns one.
        Dim lobjList As DataTable = lobjFlat.GetListOfFlatDetails(704, llFlat)
        Assert.Equal("101", lobjList.Rows(0)("FlatNo"))
        Assert.Equal(0, CInt(lobjList.Rows(0)("UnitID")))

        ' Giving the flat CertificateID 9 means later listings must pass that certificate to see
        ' it, as the certificate rule at 498 shows.
        lobjFlat.FlatNo = "102" : lobjFlat.CertificateID = 9
        lobjFlat.Update()
        Assert.Equal("102", lobjFlat.GetListOfFlatDetails(704, llFlat, plCertificateID:=9).Rows(0)("FlatNo"))

        ' UpdateUnitID matches building and floor names ignoring case. Only the First Floor unit
        ' gets UnitID 3, which is why 312 finds one row.
        lobjFlat.UpdateUnitID(704, "tower d", "first floor", 3)
        ' The building name is given in upper case here, so this lookup also ignores case.
        Dim lobjUnit As DataTable = lobjFlat.GetFlatDetails(704, "TOWER D", piUnitID:=3).Tables(0)
        Assert.Equal(1, lobjUnit.Rows.Count)
        Assert.Equal(9, CInt(lobjUnit.Rows(0)("CertificateID")))
        Assert.Equal(2, lobjFlat.GetDistinctFloorDetails(704, "Tower D").Tables(0).Rows.Count)

        ' Delete takes no arguments, yet afterwards proposal 704 has no rows at all, the shop
        ' included.
        lobjFlat.Delete()
        Assert.Equal(0, lobjFlat.GetFlatDetails(704).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub MahadaDetailsAreAddedListedUpdatedAndDeleted()
        ' The class is BP_Mahada_Details, while its table is BP_MahadaDetails.
        Dim lobjRoom As New BP_Mahada_Details With {.ProposalID = 705, .FloorNo = 1, .RoomNo = "R-11", .NameofTenants = "A. Kale",
            .NameofOccupants = "B. Kale", .UserType = 1, .CarpetArea = 25.5, .TotalBUA = 30}
        lobjRoom.Add()
        Assert.True(lobjRoom.ID > 0)

        Dim lobjRead As New BP_Mahada_Details
        ' Loading needs both the row ID and the proposal ID.
        lobjRead.GetMyDetail(lobjRoom.ID, 705)
        Assert.Equal("R-11", lobjRead.RoomNo)
        Assert.Equal(25.5, lobjRead.CarpetArea)
        lobjRead.NameofOccupants = "C. Kale"
        lobjRead.Update()
        Dim lobjList As DataTable = lobjRead.GetListOfMahada(705).Tables(0)
        Assert.Equal("C. Kale", lobjList.Rows(0)("NameofOccupants"))

        ' Delete takes the proposal ID and clears all rooms under it.
        lobjRead.Delete(705)
        Assert.Equal(0, lobjRead.GetListOfMahada(705).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub BuildingHeadIsSavedWithItsBuildingsAndReadBack()
        ' The head and its building lines in objBuildingDetails are saved together by one Save
        ' call, which sets BuildingHeadID.
        Dim lobjHead As New CALRERABuildingHead With {.ProposalID = 706, .AreaZone = "Zone 2", .NoOfBuldings = 2, .DistanceFromAerodromes = 4.5}
        lobjHead.objBuildingDetails.Add(New CALRERABuildingDetails With {.BuildingName = "Wing 1", .BuildingUse = "Residential", .BuildingHeight = 21, .BuildingFloors = 7})
        lobjHead.objBuildingDetails.Add(New CALRERABuildingDetails With {.BuildingName = "Wing 2", .BuildingUse = "Commercial", .BuildingHeight = 9, .BuildingFloors = 3})
        lobjHead.Save()
        Assert.True(lobjHead.BuildingHeadID > 0)

        Dim lobjRead As New CALRERABuildingHead
        lobjRead.GetBuildingHead(706)
        Assert.Equal(lobjHead.BuildingHeadID, lobjRead.BuildingHeadID)
        Assert.Equal("Zone 2", lobjRead.AreaZone)
        ' CreatedOn is compared with Today, so the saved value reads back as a date with no time
        ' part.
        Assert.Equal(Today, lobjRead.CreatedOn)
        ' The names are sorted before comparing, so the check does not depend on the order the
        ' lines load in.
        Assert.Equal({"Wing 1", "Wing 2"}, lobjRead.objBuildingDetails.Cast(Of CALRERABuildingDetails).Select(Function(d) d.BuildingName).OrderBy(Function(n) n).ToArray())

        ' Saving again updates the head and replaces its building lines with the list it is given.
        lobjRead.NoOfBuldings = 1
        ' Assigning a new ArrayList with one line is what the save replaces the stored lines with.
        lobjRead.objBuildingDetails = New ArrayList From {New CALRERABuildingDetails With {.BuildingName = "Wing 1", .BuildingHeight = 21, .BuildingFloors = 7}}
        lobjRead.Save()
        ' GetAllBuildingHead returns one row per building line. Here it gives 1 row, and 2 at 380
        ' where two lines are kept.
        Dim lobjAll As DataTable = lobjRead.GetAllBuildingHead(706).Tables(0)
        Assert.Equal(1, lobjAll.Rows.Count)
        Assert.Equal(1, CInt(lobjAll.Rows(0)("NoOfBuldings")))

        Dim lobjDetail As New CALRERABuildingDetails
        ' Loads the building line by its head's ID.
        lobjDetail.GetBuildingDetails(lobjRead.BuildingHeadID)
        Assert.Equal("Wing 1", lobjDetail.BuildingName)
        Assert.Equal(21.0, lobjDetail.BuildingHeight)
        ' Once its only line is deleted, the head no longer appears in GetAllBuildingHead for the
        ' proposal.
        lobjDetail.DeleteByBuildingID(lobjDetail.BuildingID)
        Assert.Equal(0, lobjRead.GetAllBuildingHead(706).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub LoadedBuildingHeadIsSavedAgainWithAllItsLines()
        Dim lobjHead As New CALRERABuildingHead With {.ProposalID = 709}
        lobjHead.objBuildingDetails.Add(New CALRERABuildingDetails With {.BuildingName = "Wing 1"})
        lobjHead.objBuildingDetails.Add(New CALRERABuildingDetails With {.BuildingName = "Wing 2"})
        lobjHead.Save()
        Dim lobjRead As New CALRERABuildingHead
        lobjRead.GetBuildingHead(709)
        ' Saving a loaded head as it stands keeps its two lines rather than doubling them.
        lobjRead.Save()
        Assert.Equal(2, lobjRead.GetAllBuildingHead(709).Tables(0).Rows.Count)

        ' A head saved with no building lines is still loaded, so saving it again updates it.
        Dim lobjBare As New CALRERABuildingHead With {.ProposalID = 710, .AreaZone = "Zone 3"}
        ' Saved with no building lines at all.
        lobjBare.Save()
        Dim lobjBareRead As New CALRERABuildingHead
        lobjBareRead.GetBuildingHead(710)
        Assert.Equal(lobjBare.BuildingHeadID, lobjBareRead.BuildingHeadID)
        Assert.Equal(0, lobjBareRead.objBuildingDetails.Count)
    End Sub

    <Fact>
    Public Sub PowerRequirementIsSavedReadUpdatedAndDeleted()
        Dim lobjPower As New B_PowerReqBuilding With {.ProposalID = 707, .LightLoad = 12, .PowerLoad = 30, .TotalpowerReq = 42, .BuiltUpArea = 900, .CarpetArea = 750}
        ' SavePowerReqBuilding returns the new ID as a Long, used for the load and the deletes.
        Dim llId As Long = lobjPower.SavePowerReqBuilding()
        Dim lobjRead As New B_PowerReqBuilding
        lobjRead.GetPowerReqBuildingById(llId)
        Assert.Equal(900.0, lobjRead.BuiltUpArea)
        Assert.Equal(750.0, lobjRead.CarpetArea)
        lobjRead.TotalpowerReq = 45
        lobjRead.UpdatePowerReqBuilding()
        ' The listing is by proposal. The stored total is read as a Double.
        Assert.Equal(45, CDbl(lobjRead.GetAllPowerReqBuilding(707).Tables(0).Rows(0)("TotalpowerReq")))
        lobjRead.DeleteById(llId)
        Assert.Equal(0, lobjRead.GetAllPowerReqBuilding(707).Tables(0).Rows.Count)
        ' Fractional loads saved and updated under a comma-decimal culture keep their values.
        Dim lobjCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            lobjPower.LightLoad = 12.5
            lobjRead.GetPowerReqBuildingById(lobjPower.SavePowerReqBuilding())
            lobjRead.PowerLoad = 30.25
            lobjRead.UpdatePowerReqBuilding()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = lobjCulture
        End Try
        ' The asserts run after the culture is restored, so they compare the stored values
        ' themselves.
        Assert.Equal(12.5, lobjRead.LightLoad)
        Assert.Equal(30.25, CDbl(lobjRead.GetAllPowerReqBuilding(707).Tables(0).Rows(0)("PowerLoad")))
        ' DeleteByProposalID clears the row saved under de-DE.
        lobjRead.DeleteByProposalID(707)
        Assert.Equal(0, lobjRead.GetAllPowerReqBuilding(707).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub DrainageRequirementIsSavedReadUpdatedAndDeleted()
        Dim lobjDcs As New B_DcsReqBuilding With {.ProposalID = 708, .BuArea = 900, .CoolingArea = 600, .TotlRequirement = 80}
        ' Returns the new ID, used for the load and DeleteByID below.
        Dim llId As Long = lobjDcs.SaveDcsRequirementBuilding()
        Dim lobjRead As New B_DcsReqBuilding
        lobjRead.GetDcsRequiementById(llId)
        Assert.Equal(600.0, lobjRead.CoolingArea)
        lobjRead.TotlRequirement = 85
        lobjRead.UpdateDcsReqBuilding()
        Assert.Equal(85, CDbl(lobjRead.GetAllDcsRequiement(708).Tables(0).Rows(0)("TotlRequirement")))
        lobjRead.DeleteByID(llId)
        Assert.Equal(0, lobjRead.GetAllDcsRequiement(708).Tables(0).Rows.Count)
        ' The original object is saved once more, giving DeleteByProposalID a row to remove.
        lobjDcs.SaveDcsRequirementBuilding()
        lobjRead.DeleteByProposalID(708)
        Assert.Equal(0, lobjRead.GetAllDcsRequiement(708).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub UtilityStatementIsSavedReadUpdatedAndDeleted()
        ' Proposal 709 is also used by the building-head test, but that data lives in a different
        ' table.
        Dim lobjUtility As New B_UtilityStatementBuilding With {.ProposalID = 709, .BuArea = 900, .PotableWater = 45, .RecyclableWast = 3}
        Dim llId As Long = lobjUtility.SaveUtilityStatementBuilding()
        Dim lobjRead As New B_UtilityStatementBuilding
        lobjRead.GetUtilityStatementBuildingById(llId)
        Assert.Equal(llId, lobjRead.Id)
        Assert.Equal(45.0, lobjRead.PotableWater)
        Assert.Equal(3.0, lobjRead.RecyclableWast)
        lobjRead.Ewaste = 2
        lobjRead.UpdateUtilityStatementBuilding()
        Assert.Equal(2, CDbl(lobjRead.GetAllUtilityStatementBuilding(709).Tables(0).Rows(0)("Ewaste")))
        lobjRead.DeleteById(llId)
        Assert.Equal(0, lobjRead.GetAllUtilityStatementBuilding(709).Tables(0).Rows.Count)
        ' Saved again so that DeleteByProposalID has a row to clear.
        lobjUtility.SaveUtilityStatementBuilding()
        lobjRead.DeleteByProposalID(709)
        Assert.Equal(0, lobjRead.GetAllUtilityStatementBuilding(709).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub TotalsAddUpFloorsHeightsAndUnitAreas()
        ' Proposal 710 has two buildings. "Elsewhere" under 711 is taller and has more floors, so
        ' the maxima at 473 and 474 show the proposal filter.
        Dim liTower As Integer = SaveBuilding(710, "Tower E", 24, 8)
        Dim liAnnexe As Integer = SaveBuilding(710, "Annexe", 9.5, 3)
        SaveBuilding(711, "Elsewhere", 40, 12)
        ' Floor names decide the floor type. Ground type: GROUND 300 plus BASEMENT FIRST 250 gives
        ' 550. Upper type: FIRST 280 plus SECOND 120 gives 400. All four floors total 950.
        SaveFloor(liTower, "GROUND FLOOR", 300)
        SaveFloor(liTower, "BASEMENT FIRST FLOOR", 250)
        SaveFloor(liTower, "FIRST FLOOR", 280)
        SaveFloor(liAnnexe, "SECOND FLOOR", 120)
        Dim lobjFloors As New B_ProjectBuildingFloors
        Assert.Equal(550.0, lobjFloors.GetTotalFloorArea(710, B_ProjectBuildingFloors.FloorTypes.GroundFloor))
        Assert.Equal(400.0, lobjFloors.GetTotalFloorArea(710, B_ProjectBuildingFloors.FloorTypes.UpperFloor))
        Assert.Equal(950.0, lobjFloors.GetTotalFloorAreaByProposlaId(710))
        ' A proposal with no floors totals 0.0, not an error.
        Assert.Equal(0.0, lobjFloors.GetTotalFloorAreaByProposlaId(799))

        Dim lobjBuildings As New B_ProjectBuildings
        Assert.Equal(24.0, lobjBuildings.GetMaxBuildingHeight(710))
        Assert.Equal(8.0, lobjBuildings.GetMaxFloor(710))
        ' A proposal with no buildings gives a maximum height of 0.0.
        Assert.Equal(0.0, lobjBuildings.GetMaxBuildingHeight(799))

        For Each lobjUnit As BP_FlatDetails In {New BP_FlatDetails With {.ProposalID = 710, .FlatNo = "1", .BuildUpArea = 55, .FlatType = BP_FlatDetails.FlatTypeEnum.FLAT},
                                               New BP_FlatDetails With {.ProposalID = 710, .FlatNo = "2", .BuildUpArea = 65, .FlatType = BP_FlatDetails.FlatTypeEnum.FLAT},
                                               New BP_FlatDetails With {.ProposalID = 710, .FlatNo = "S1", .BuildUpArea = 30, .FlatType = BP_FlatDetails.FlatTypeEnum.SHOP}}
            lobjUnit.Create()
        Next
        Dim lobjFlats As New BP_FlatDetails
        ' Built-up areas 55 plus 65 plus 30 give 150. Limited to FLAT, 55 plus 65 gives 120.
        Assert.Equal(150.0, CDbl(lobjFlats.GetBuiltupArea(710)))
        Assert.Equal(120.0, CDbl(lobjFlats.GetBuiltupArea(710, BP_FlatDetails.FlatTypeEnum.FLAT)))
        ' With no units the sum comes back as DBNull, not 0, so a caller must check before
        ' converting with CDbl.
        Assert.True(IsDBNull(lobjFlats.GetBuiltupArea(799)))
    End Sub

    <Fact>
    Public Sub FlatListFiltersOnCertificateAndUnitType()
        ' Three units of different types. Only unit "3" gets certificate 5.
        For Each lobjUnit As BP_FlatDetails In {New BP_FlatDetails With {.ProposalID = 712, .FlatNo = "1", .FlatType = BP_FlatDetails.FlatTypeEnum.FLAT},
                                               New BP_FlatDetails With {.ProposalID = 712, .FlatNo = "2", .FlatType = BP_FlatDetails.FlatTypeEnum.OFFICE},
                                               New BP_FlatDetails With {.ProposalID = 712, .FlatNo = "3", .FlatType = BP_FlatDetails.FlatTypeEnum.GODOWN}}
            lobjUnit.Create()
            ' Create runs first so the unit has an ID, then Update stores the certificate.
            If lobjUnit.FlatNo = "3" Then lobjUnit.CertificateID = 5 : lobjUnit.Update()
        Next
        Dim lobjFlats As New BP_FlatDetails
        ' Without a certificate only unassigned units come back; with one, those of that certificate too.
        Assert.Equal(2, lobjFlats.GetListOfFlatDetails(712).Rows.Count)
        ' With certificate 5 all three count. With certificate 6 only the two unassigned ones do.
        Assert.Equal(3, lobjFlats.GetListOfFlatDetails(712, plCertificateID:=5).Rows.Count)
        Assert.Equal(2, lobjFlats.GetListOfFlatDetails(712, plCertificateID:=6).Rows.Count)
        ' The type list keeps digits and commas only.
        Assert.Equal(2, lobjFlats.GetListOfFlatDetails(712, plCertificateID:=5, psFlatType:="1, 5);").Rows.Count)
    End Sub

    <Fact>
    Public Sub FailedSaveAnswersMinusOneAndFailedUpdateThrows()
        ' A 600-character name makes the insert fail. Save answers -1 and writes no row.
        Dim lobjBuilding As New B_ProjectBuildings With {.ProposalId = 713, .BuildingName = New String("x"c, 600)}
        Assert.Equal(-1, lobjBuilding.Save())
        Assert.Equal(0, lobjBuilding.GetAllProjectBuildings(miProposalID:=713).Tables(0).Rows.Count)

        lobjBuilding.BuildingName = "Tower F"
        ' Save's return value is stored as BuildingId so the update below targets this row.
        lobjBuilding.BuildingId = lobjBuilding.Save()
        lobjBuilding.BuildingName = New String("x"c, 600)
        ' An update that fails throws, unlike Save, and leaves the stored name as "Tower F", as
        ' the reload shows.
        Assert.ThrowsAny(Of Exception)(Sub() lobjBuilding.UpdateProjectBuildings())
        lobjBuilding.GetProjectBuildingsById(lobjBuilding.BuildingId)
        Assert.Equal("Tower F", lobjBuilding.BuildingName)
    End Sub

End Class
