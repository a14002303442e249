Imports Xunit

''' <summary>
''' Sanctioned plot, building, use, floor, unit and room data and the GIFT/global sanction figures, run through
''' the library's classes against the database stand-in.
''' </summary>
Public Class SanctionTests

    ''' <summary>
    ''' Final is the check-by value used wherever a test does not name another.
    ''' </summary>
    Private Const Final As clsEnums.enPlotDetails = clsEnums.enPlotDetails.Final

    ''' <summary>
    ''' The constructor runs before every test. The sums and counts below assume these tables start
    ''' without rows.
    ''' </summary>
    Public Sub New()
        Empty("B_SanctionPlots", "B_SanctionBuildings", "B_SanctionBuildingUse", "B_SanctionFloors", "B_SanctionUnits",
              "B_SanctionUnitRooms", "B_SanctionPlottedArea", "B_SancUnitStruct", "B_SancUnitSerTrack",
              "B_GlobalSanctionData", "B_GIFTSanctionedParking", "B_GIFTSanctionedFloors", "BPTMC_PlotDetails",
              "B_Colony_Plots", "B_ProjectDetails", "ELLANO_TemplateProposals", "BP_Misc")
    End Sub

    ''' <summary>
    ''' SaveSanctionPlots fills PlotID, which callers pass down to their buildings.
    ''' </summary>
    Private Shared Function AddPlot(ByVal piProposalId As Integer, Optional ByVal penCheckBy As clsEnums.enPlotDetails = Final) As B_SanctionPlots
        Dim lobjPlot As New B_SanctionPlots With {.ProposalID = piProposalId, .PlotNo = "P-1", .PlotUse = clsEnums.enPlotUse.Residential,
            .GrossPlotArea = 1000.5, .TotalParkingArea = 100, .IsCheckBy = penCheckBy, .ScrutinyDate = #3/1/2024#}
        lobjPlot.SaveSanctionPlots()
        Return lobjPlot
    End Function

    ''' <summary>
    ''' Every building gets front margin 3.5 with required and approved 3 and remark "ok". The
    ''' setback table test reads these values back.
    ''' </summary>
    Private Shared Function AddBuilding(ByVal plPlotId As Long, ByVal psName As String, ByVal pdHeight As Double, Optional ByVal piStaircases As Integer = 1) As Long
        Dim lobjBuilding As New B_SanctionBuildings With {.PlotId = plPlotId, .Name = psName, .BuildingHeight = pdHeight, .NO_OF_Staircases = piStaircases,
            .FrontMargin = 3.5, .ReqFrontMargin = 3, .AppFrontMargin = 3, .FrontMarginRemarks = "ok"}
        Return lobjBuilding.SaveSanctionBuildings()
    End Function

    ''' <summary>
    ''' SaveSanctionBuildingUse fills BuildingUseId on the object, and that key is returned.
    ''' </summary>
    Private Shared Function AddUse(ByVal plBuildingId As Long, ByVal penUse As clsEnums.enBuildingUse, ByVal piSubUse As Integer,
                                   ByVal pdPaidPassage As Double, ByVal pdTenements As Double) As Long
        Dim lobjUse As New B_SanctionBuildingUse With {.BuildingId = plBuildingId, .BuildingUse = penUse, .BuildingSubUse = piSubUse,
            .Paid_Passage = pdPaidPassage, .No_Of_Tenements = pdTenements, .NO_OF_FLOORS = "2"}
        lobjUse.SaveSanctionBuildingUse()
        Return lobjUse.BuildingUseId
    End Function

    ''' <summary>
    ''' FLOORBUA is the slab less 10. So G has slab 100 and built-up 90, and floor 1 has slab 90 and
    ''' built-up 80. The totals asserted later follow from these numbers.
    ''' </summary>
    Private Shared Function AddFloor(ByVal plBuildingId As Long, ByVal plUseId As Long, ByVal psName As String, ByVal pdSlab As Double) As Long
        Dim lobjFloor As New B_SanctionFloors With {.BuildingId = plBuildingId, .BuildingUseId = plUseId, .FloorName = psName, .SlabArea = pdSlab,
            .FLOORBUA = pdSlab - 10, .FloorTypes = 1}
        Return lobjFloor.SaveSanctionFloors()
    End Function

    ''' <summary>
    ''' Units are created as flats of 55.25 carpet area. Only the floor, unit number and certificate
    ''' vary.
    ''' </summary>
    Private Shared Function AddUnit(ByVal plFloorId As Long, ByVal psUnitNo As String, ByVal piCertificateId As Integer) As Long
        Dim lobjUnit As New B_SanctionUnits With {.FloorId = plFloorId, .UnitNo = psUnitNo, .Name = "Flat " & psUnitNo, .Type = clsEnums.FlatTypeEnum.FLAT,
            .Carpet_Area = 55.25, .CertificateId = piCertificateId, .UnitDetails = "2BHK", .UnitType = clsEnums.enUnitTypes.FLAT}
        Return lobjUnit.SaveSanctionUnits()
    End Function

    ''' <summary>Proposal 501 (Final): building A (height 12, 2 staircases) with a residential use (sub-use 11, paid passage 5,
    ''' 4 tenements) holding floors G (units 1, 2 on certificate 7) and 1 (unit 3 on certificate 8), and a commercial use
    ''' (sub-use 12, paid passage 3, 2 tenements); building B (height 20) with nothing under it.</summary>
    Private Shared Function AddProposal501() As Long()
        ' Building A gets two uses, but both floors hang under the residential one. Building B
        ' gets no use and no floor.
        Dim llPlot As Long = AddPlot(501).PlotID
        Dim llA As Long = AddBuilding(llPlot, "A", 12, 2)
        Dim llResi As Long = AddUse(llA, clsEnums.enBuildingUse.Residential, 11, 5, 4)
        AddUse(llA, clsEnums.enBuildingUse.Commercial, 12, 3, 2)
        Dim llGround As Long = AddFloor(llA, llResi, "G", 100)
        Dim llFirst As Long = AddFloor(llA, llResi, "1", 90)
        AddUnit(llGround, "1", 7) : AddUnit(llGround, "2", 7)
        Dim llUnit3 As Long = AddUnit(llFirst, "3", 8)
        Dim llB As Long = AddBuilding(llPlot, "B", 20)
        ' The returned array holds the keys in this order: 0 plot, 1 building A, 2 building B, 3
        ' floor G, 4 unit 3.
        Return {llPlot, llA, llB, llGround, llUnit3}
    End Function

    <Fact>
    Public Sub PlotIsSavedLoadedListedCopiedAndDeleted()
        ' These rows supply CaseDept, the colony plot area and the use code "RES" that the plot
        ' list and summary join in.
        Run("INSERT INTO B_ProjectDetails (ProposalId, CaseType, CaseDept) VALUES (501, 2, @p0)", "Town planning")
        Run("INSERT INTO B_Colony_Plots (ProposalId, PlotArea, ReadyRecValue, PlotType) VALUES (501, 990, 1200, 1)")
        Run("INSERT INTO BP_Misc (ID, Description, Code) VALUES (1, @p0, @p1)", "Residential", "RES")
        Dim llIds As Long() = AddProposal501()
        Assert.True(llIds(0) > 0)

        Dim lobjPlot As New B_SanctionPlots
        lobjPlot.GetSanctionPlots(501)
        Assert.Equal(llIds(0), lobjPlot.PlotID)
        Assert.Equal("P-1", lobjPlot.PlotNo)
        Assert.Equal(1000.5, lobjPlot.GrossPlotArea)
        Assert.Equal(#3/1/2024#, lobjPlot.ScrutinyDate)

        lobjPlot.NetPlotArea = 950 : lobjPlot.ExtraFSI = 1.5 : lobjPlot.AdditionalFSI = 0.5 : lobjPlot.UpdatePlotData()
        ' Writes a hardship area of 12.5 onto this plot; it is read back below as Hardship_Area.
        lobjPlot.UpdateHardshipbyPlotId(CInt(llIds(0)), 12.5, 1)
        Dim lobjRow As DataRow = lobjPlot.GetSanctionPlotsByProposalId(501).Rows(0)
        Assert.Equal(950.0, CDbl(lobjRow("NetPlotArea")))
        Assert.Equal(1.5, CDbl(lobjRow("ExtraFSI")))
        Assert.Equal(0.5, CDbl(lobjRow("AdditionalFSI")))
        Assert.Equal(12.5, CDbl(lobjRow("Hardship_Area")))
        Assert.Equal("Town planning", lobjRow("CaseDept"))
        Assert.Equal(990.0, CDbl(lobjRow("ColonyPlotArea")))
        ' Paid_Passage adds over both uses of A: 5 + 3 = 8. SlabArea adds both floors: 100 + 90 =
        ' 190.
        Assert.Equal(8.0, CDbl(lobjRow("Paid_Passage")))
        Assert.Equal(190.0, CDbl(lobjRow("SlabArea")))
        ' With any template proposal the rates come from the template plot details instead.
        Run("INSERT INTO ELLANO_TemplateProposals (ProposalID, CaseDept) VALUES (501, @p0)", "Template")
        Run("INSERT INTO BPTMC_PlotDetails (ProposalID, ReadyRecknorRate, PossessionArea) VALUES (501, 2500, 900)")
        lobjRow = lobjPlot.GetSanctionPlotsByProposalId(501).Rows(0)
        Assert.Equal("Template", lobjRow("CaseDept"))
        Assert.Equal(2500.0, CDbl(lobjRow("RRRate")))

        ' The two floors of A; the first listed row belongs to the residential use.
        Dim lobjFloors As DataTable = lobjPlot.GetAllBuildingFloors(501, Final).Tables(0)
        Assert.Equal(2, lobjFloors.Rows.Count)
        Assert.Equal("Residential", lobjFloors.Rows(0)("BuildingUse"))
        ' Three rows for the Final plot. The same count comes back below for the authority copy.
        Assert.Equal(3, lobjPlot.GetPlotFloorDetails(501, Final).Tables(0).Rows.Count)
        ' The summary reads the AutoDCR plot only.
        Assert.Equal(0, lobjPlot.GetSanctionSummery(501).Rows.Count)
        ' Switching the plot to ByAutoDCR lets the summary find it. Building B, height 20 with no
        ' use rows, is left out, so the max height is 12 and the tenements are 4 + 2 = 6.
        lobjPlot.UpdateIscheckby(CInt(llIds(0)), clsEnums.enPlotDetails.ByAutoDCR)
        Dim lobjSummary As DataRow = lobjPlot.GetSanctionSummery(501).Rows(0)
        Assert.Equal("RES", lobjSummary("Code"))
        Assert.Equal(12.0, CDbl(lobjSummary("MaxBuildingHeight")))
        Assert.Equal(6.0, CDbl(lobjSummary("Total_No_Of_Tenements")))
        ' Switched back so that the later Final-based checks still find the plot.
        lobjPlot.UpdateIscheckby(CInt(llIds(0)), Final)

        ' The authority copy repeats the tree under a ByAuthority plot.
        lobjPlot.SaveAuhtorityData(501, llIds(0), clsEnums.enPlotDetails.ByAuthority)
        Assert.Equal(3, lobjPlot.GetPlotFloorDetails(501, clsEnums.enPlotDetails.ByAuthority).Tables(0).Rows.Count)
        ' The copied plot has buildings and floors, so all sanction data counts as available.
        Assert.Equal(B_SanctionPlots.enCheckSanctionData.All_Data_Available,
                     lobjPlot.CheckSanctionDataAvailability(501, clsEnums.enPlotDetails.ByAuthority))

        ' After deleting the proposal's plot data, no Final plot remains.
        lobjPlot.DeleteplotData(501)
        Assert.Equal(B_SanctionPlots.enCheckSanctionData.None, lobjPlot.CheckSanctionDataAvailability(501, Final))
    End Sub

    <Fact>
    Public Sub BuildingIsSavedLoadedUpdatedListedAndDeleted()
        ' The plot is ByAuthority because the setback table and the max-height query below read
        ' the authority plot.
        Dim llPlot As Long = AddPlot(601, clsEnums.enPlotDetails.ByAuthority).PlotID
        Dim llId As Long = AddBuilding(llPlot, "Tower", 30)
        Dim lobjBuilding As New B_SanctionBuildings
        lobjBuilding.GetBuildingById(llId)
        Assert.Equal("Tower", lobjBuilding.Name)
        Assert.Equal(30.0, lobjBuilding.BuildingHeight)

        lobjBuilding.NoOfBasement = 2 : lobjBuilding.UpdateBuildingDetails()
        ' Updating the basement count leaves the stored front margin remark "ok" untouched.
        Assert.Equal("ok", lobjBuilding.GetSantionBuildings(llPlot).Tables(0).Rows(0)("FrontMarginRemarks"))
        ' UpdateSetBack writes only the approved value and remarks. The proposed 3.5 from
        ' FrontMargin is still shown in the setback table below.
        lobjBuilding.UpdateSetBack(CInt(llId), 2.75, "Relaxed", B_SanctionBuildings.SetBackType.FrontSetBack)
        Assert.Equal(2, CInt(lobjBuilding.GetSantionBuildings(llPlot).Tables(0).Rows(0)("NoOfBasement")))
        ' The building is found by plot and name.
        Assert.Equal(CInt(llId), lobjBuilding.GetBuildingID(llPlot, "Tower"))
        Assert.Equal(30.0, lobjBuilding.GetMaxBuildHeight(601, clsEnums.enPlotDetails.ByAuthority))

        ' The setback table: four rows per building of the authority plot.
        Dim lobjSetBacks As DataTable = lobjBuilding.GetPivotBuildingDetails(601).Tables(0)
        Assert.Equal(4, lobjSetBacks.Rows.Count)
        Assert.Equal("Front Set Back", lobjSetBacks.Rows(0)("PName"))
        Assert.Equal(3.5, CDbl(lobjSetBacks.Rows(0)("Proposed")))
        Assert.Equal(2.75, CDbl(lobjSetBacks.Rows(0)("Approved")))
        Assert.Equal("Relaxed", lobjSetBacks.Rows(0)("Remarks"))

        ' Reading a deleted building leaves BuildingId at 0.
        lobjBuilding.DeleteBuilding(llId)
        lobjBuilding.GetBuildingById(llId)
        Assert.Equal(0L, lobjBuilding.BuildingId)
    End Sub

    <Fact>
    Public Sub BuildingUseIsSavedLoadedUpdatedCountedAndDeleted()
        Dim llIds As Long() = AddProposal501()
        Dim lobjUse As New B_SanctionBuildingUse
        ' The first use row of building A is the residential one, with 4 tenements.
        Dim llUseId As Long = CLng(lobjUse.GetSantionBuildingUse(llIds(1)).Tables(0).Rows(0)("BuildingUseId"))
        lobjUse.GetBuildingUseById(llUseId)
        Assert.Equal(clsEnums.enBuildingUse.Residential, lobjUse.BuildingUse)
        Assert.Equal(4.0, lobjUse.No_Of_Tenements)

        lobjUse.Balcony_Area = 14 : lobjUse.UpdateBuildingDetails()
        Dim lobjByPlot As DataTable = lobjUse.GetBuildingUseByPlotId(501).Tables(0)
        ' Building A's two use rows are listed for plot 501.
        Assert.Equal(2, lobjByPlot.Rows.Count)
        Assert.Equal(3, lobjUse.GetBuildingUseCount(501))
        ' With the filter "2" nothing is counted.
        Assert.Equal(0, lobjUse.GetBuildingUseCount(501, "2"))

        ' DeleteBuildingUse takes the building key, so both uses of A go.
        lobjUse.DeleteBuildingUse(llIds(1))
        Assert.Equal(0, lobjUse.GetSantionBuildingUse(llIds(1)).Tables(0).Rows.Count)
        ' Saving answers the key of the use row just stored.
        lobjUse.BuildingUseId = 0
        ' Save answers the stored key and also places it in BuildingUseId, so the two values
        ' agree.
        Assert.Equal(CLng(lobjUse.SaveSanctionBuildingUse()), lobjUse.BuildingUseId)
    End Sub

    <Fact>
    Public Sub FloorIsSavedLoadedUpdatedTotalledAndDeleted()
        Dim llIds As Long() = AddProposal501()
        Dim lobjFloor As New B_SanctionFloors
        lobjFloor.GetFloorDetailsById(llIds(3))
        Assert.Equal("G", lobjFloor.FloorName)
        Assert.Equal(100.0, lobjFloor.SlabArea)

        lobjFloor.FloorName = "GROUND FLOOR" : lobjFloor.UpdateBuildingFloor()
        ' UpdateFloorUnits counts the units on the floor. Ground has units 1 and 2, so NoOfUnits
        ' becomes 2.
        lobjFloor.UpdateFloorUnits(CInt(llIds(3)))
        Dim lobjRows As DataTable = lobjFloor.GetBuildingFloors(llIds(1)).Tables(0)
        Assert.Equal(2, lobjRows.Rows.Count)
        Assert.Equal("GROUND FLOOR", lobjRows.Rows(0)("FloorName"))
        Assert.Equal(2, CInt(lobjRows.Rows(0)("NoOfUnits")))
        Assert.Equal(2, lobjFloor.GetBuildingFloorCount(CInt(llIds(1))))
        ' Building A's two floors are the most any building of 501 has.
        Assert.Equal(2, lobjFloor.GetMaxFloorsOfBuilding(501))
        ' Both floor slabs added: 100 + 90 = 190.
        Assert.Equal(190.0, lobjFloor.GetTotalFloorSlabArea(501, Final))
        ' Built-up area of ground floor G only (100 − 10 = 90), then of upper floor 1 only (90 −
        ' 10 = 80).
        Assert.Equal(90.0, lobjFloor.GetTotalFloorBuiltUpArea(501, Final, B_SanctionFloors.FloorType.GroundFloor))
        Assert.Equal(80.0, lobjFloor.GetTotalFloorBuiltUpArea(501, Final, B_SanctionFloors.FloorType.UpperFloor))
        ' Both floors have FloorTypes 1. That gives two floors with built-up area 90 + 80 = 170.
        Dim lobjCounts As DataTable = New B_SanctionPlots().GetFloorCount(llIds(1), "1").Tables(0)
        Assert.Equal(2, CInt(lobjCounts.Rows(0)("FloorCount")))
        Assert.Equal(170.0, CDbl(lobjCounts.Rows(0)("Area")))

        ' After deleting G, building A keeps only floor 1.
        lobjFloor.DeleteFloors(llIds(3))
        Assert.Equal(1, lobjFloor.GetBuildingFloorCount(CInt(llIds(1))))
    End Sub

    <Fact>
    Public Sub UnitAndItsRoomsAreSavedLoadedUpdatedAndDeleted()
        Dim llIds As Long() = AddProposal501()
        Dim lobjUnit As New B_SanctionUnits
        ' Loads unit 3 on floor 1 by its key.
        lobjUnit.GetUnits(CInt(llIds(4)))
        Assert.Equal("3", lobjUnit.UnitNo)
        Assert.Equal(55.25, lobjUnit.Carpet_Area)
        Assert.Equal(clsEnums.enUnitTypes.FLAT, lobjUnit.UnitType)

        ' Moving unit 3 to certificate 7 puts units 1, 2 and 3 on it.
        lobjUnit.CertificateId = 7 : lobjUnit.UpdateUnits()
        Assert.Equal(3, lobjUnit.GetUnitsByCertificateId(7).Tables(0).Rows.Count)
        Assert.Equal(2, lobjUnit.GetUnitsOnFloor(CInt(llIds(3))).Tables(0).Rows.Count)
        ' The floor is found from the plot, building name and floor name, and resolves to G.
        Assert.Equal(CInt(llIds(3)), lobjUnit.GetFloorId(CInt(llIds(0)), "A", "G"))
        ' A unit saved inside the caller's transaction (as the authority copy saves units) goes with the caller's rollback.
        Dim lbOuter As Boolean = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")
        AddUnit(llIds(3), "9", 7)
        RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbOuter, "DataSource")
        ' Ground still holds only units 1 and 2, so unit 9 was rolled back with the outer
        ' transaction.
        Assert.Equal(2, lobjUnit.GetUnitsOnFloor(CInt(llIds(3))).Tables(0).Rows.Count)

        Dim lobjRoom As New B_SanctionUnitRooms With {.UnitID = CInt(llIds(4)), .RmGroup = clsEnums.enRoomGroupType.Kitchen, .RmName = "Kitchen",
            .RmArea = 9.5, .RmWidth = 2.5, .RmDepth = 3.8}
        ' Save answers the room's key, used to read the room back.
        Dim liRoomId As Integer = lobjRoom.Save()
        Dim lobjRead As New B_SanctionUnitRooms
        lobjRead.GetUnitRoomById(liRoomId)
        Assert.Equal("Kitchen", lobjRead.RmName)
        Assert.Equal(clsEnums.enRoomGroupType.Kitchen, lobjRead.RmGroup)
        lobjRead.RmArea = 10 : lobjRead.Update()
        Assert.Equal(10.0, CDbl(lobjRead.GetUnitRoomByUnitId(CInt(llIds(4))).Tables(0).Rows(0)("RmArea")))

        ' Reading a deleted unit leaves UnitId at 0.
        lobjUnit.DeleteUnits(llIds(4))
        lobjUnit.GetUnits(CInt(llIds(4)))
        Assert.Equal(0L, lobjUnit.UnitId)
    End Sub

    <Fact>
    Public Sub PlottedAreaIsSavedLoadedUpdatedListedAndDeleted()
        Dim lobjPlot As New B_SanctionPlottedArea With {.SancPlotID = 77, .INDPlotNo = 4, .Area = 250.5, .Width = 10, .Depth = 25, .AbutRoad = "12m",
            .Landuse = 1, .PworkName = "Layout", .BldgName = "-", .PlotCode = "L-4", .GrossPlotArea = 260, .NetPlotArea = 250.5}
        ' Save fills INDPlotID on the object.
        lobjPlot.Save()
        Assert.True(lobjPlot.INDPlotID > 0)
        Dim lobjRead As New B_SanctionPlottedArea
        lobjRead.GetMyDetail(lobjPlot.INDPlotID)
        Assert.Equal("L-4", lobjRead.PlotCode)
        Assert.Equal(250.5, lobjRead.Area)
        lobjRead.AbutRoad = "18m" : lobjRead.Update()
        ' The list goes by SancPlotID, here 77.
        Assert.Equal("18m", lobjRead.GetSanctionPlottedArea(77).Rows(0)("AbutRoad"))
        ' Delete works on the loaded object and needs no key argument.
        lobjRead.Delete()
        Assert.Equal(0, lobjRead.GetSanctionPlottedArea(77).Rows.Count)
    End Sub

    <Fact>
    Public Sub UnitStructureIsSavedLoadedUpdatedAndListed()
        Dim lobjParent As New B_SancUnitStruct With {.ProjectID = 9, .UnitCode = "B1", .UnitName = "Building 1",
            .UnitType = B_SancUnitStruct.enUnitType.Building, .Code = "X", .Status = 1}
        ' Save answers True on success and fills ID, which the child uses as ParentUnitID.
        Assert.True(lobjParent.Save())
        Dim lobjChild As New B_SancUnitStruct With {.ParentUnitID = lobjParent.ID, .ProjectID = 9, .UnitCode = "F1", .UnitName = "Floor 1",
            .UnitType = B_SancUnitStruct.enUnitType.Floor, .Code = "Y", .Status = 1}
        Assert.True(lobjChild.Save())
        Dim lobjRead As New B_SancUnitStruct
        lobjRead.GetMyDetail(lobjChild.ID)
        Assert.Equal(B_SancUnitStruct.enUnitType.Floor, lobjRead.UnitType)
        lobjRead.UnitName = "First floor"
        Assert.True(lobjRead.Update())
        ' Without a parent id, both units of project 9 are listed. With the parent's ID only the
        ' child is listed.
        Assert.Equal(2, lobjRead.GetList(9).Rows.Count)
        Dim lobjChildren As DataTable = lobjRead.GetList(9, lobjParent.ID)
        Assert.Equal(1, lobjChildren.Rows.Count)
        Assert.Equal("First floor", lobjChildren.Rows(0)("UnitName"))
    End Sub

    <Fact>
    Public Sub UnitServiceTrackIsSavedLoadedUpdatedAndListed()
        Dim lobjTrack As New B_SancUnitSerTrack With {.UnitID = 41, .SERClass = 2, .SRCType = 3, .SRCSubType = 4, .SerRefID = 500, .SerStatus = 0}
        ' Save answers True and fills ID.
        Assert.True(lobjTrack.Save())
        Dim lobjRead As New B_SancUnitSerTrack
        lobjRead.GetMyDetail(lobjTrack.ID)
        Assert.Equal(500, lobjRead.SerRefID)
        lobjRead.SerStatus = 1
        Assert.True(lobjRead.Update())
        Dim lobjList As DataTable = lobjRead.GetList(41)
        Assert.Equal(1, lobjList.Rows.Count)
        ' The list reflects the status written by Update.
        Assert.Equal(1, CInt(lobjList.Rows(0)("SerStatus")))
    End Sub

    <Fact>
    Public Sub GlobalSanctionDataIsCreatedLoadedUpdatedAndDeleted()
        Dim lobjData As New B_GlobalSanctionData With {.ProposalID = 801, .EWS_Area = 120.5, .LIG_Area = 80, .Plotted_Area = 4000, .Amenity_Area = 300}
        lobjData.Create()
        Assert.True(lobjData.Id > 0)
        Dim lobjRead As New B_GlobalSanctionData
        ' GetMyDetail looks up by proposal id, not by row key.
        lobjRead.GetMyDetail(801)
        Assert.Equal(120.5, lobjRead.EWS_Area)
        lobjRead.LIG_Area = 95 : lobjRead.Update()
        Dim lobjAgain As New B_GlobalSanctionData
        lobjAgain.GetMyDetail(801)
        Assert.Equal(95.0, lobjAgain.LIG_Area)
        ' Deletion also goes by proposal. A later read finds nothing and leaves Id at 0.
        lobjAgain.DeleteSanctionData(801)
        Dim lobjGone As New B_GlobalSanctionData
        lobjGone.GetMyDetail(801)
        Assert.Equal(0, lobjGone.Id)
    End Sub

    <Fact>
    Public Sub GiftParkingAndFloorsAreSavedLoadedUpdatedListedAndDeleted()
        Dim lobjParking As New B_GIFTSanctionedParking With {.BuildingId = 31, .TotalBUArea = 5000, .Park_ReqArea = 750.5, .Park_ReqNo = 30,
            .Car_Percent = 70, .TW_Percent = 30, .Basement_PropNo = 20, .MLP_PropNo = 10}
        ' Save fills ParkingId; the floor's Save below fills FloorID.
        lobjParking.Save()
        Dim lobjFloor As New B_GIFTSanctionedFloors With {.BuildingId = 31, .FloorName = "GF", .ComArea = 100, .ResiArea = 300.5, .InstArea = 0,
            .TotalBUArea = 400.5, .DeductArea = 20, .ServiceArea = 15}
        lobjFloor.Save()

        Dim lobjParkRead As New B_GIFTSanctionedParking
        lobjParkRead.GetParkingDetail(lobjParking.ParkingId)
        Assert.Equal(750.5, lobjParkRead.Park_ReqArea)
        lobjParkRead.Park_ReqNo = 32 : lobjParkRead.Update()
        ' The building list "31, x" still finds building 31, so the unreadable item is passed
        ' over.
        Assert.Equal(32, CInt(lobjParkRead.GetListOfParking("31, x").Tables(0).Rows(0)("Park_ReqNo")))

        Dim lobjFloorRead As New B_GIFTSanctionedFloors
        lobjFloorRead.GetFloorDetail(lobjFloor.FloorID)
        Assert.Equal("GF", lobjFloorRead.FloorName)
        lobjFloorRead.ResiArea = 310 : lobjFloorRead.Update()
        Assert.Equal(310.0, CDbl(lobjFloorRead.GetListOfFloors("31").Tables(0).Rows(0)("ResiArea")))

        ' Both deletes go by building id 31.
        lobjParkRead.Delete(31) : lobjFloorRead.Delete(31)
        Assert.Equal(0, lobjParkRead.GetListOfParking("31").Tables(0).Rows.Count)
        Assert.Equal(0, lobjFloorRead.GetListOfFloors("31").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub BuildingValuesAreAggregatedByValueCalcTypeAndFilter()
        Dim llIds As Long() = AddProposal501()
        Dim lobjBuilding As New B_SanctionBuildings
        ' Use-row values add up over every use; building-row values count each building once.
        Assert.Equal(8.0, CDbl(lobjBuilding.GetTotalBuildingvalue(501, B_SanctionBuildings.enBuldingValue.Paid_Passage, B_SanctionBuildings.enCalcType.Sum)))
        Assert.Equal(5.0, CDbl(lobjBuilding.GetTotalBuildingvalue(501, B_SanctionBuildings.enBuldingValue.Paid_Passage, B_SanctionBuildings.enCalcType.Max)))
        ' Height counts each building once: 12 + 20 = 32. Counting per use row would give 12 + 12
        ' + 20 = 44.
        Assert.Equal(32.0, CDbl(lobjBuilding.GetTotalBuildingvalue(501, B_SanctionBuildings.enBuldingValue.BuildingHeight, B_SanctionBuildings.enCalcType.Sum)))
        ' Staircases 2 + 1 = 3.
        Assert.Equal(3.0, CDbl(lobjBuilding.GetTotalBuildingvalue(501, B_SanctionBuildings.enBuldingValue.NO_OF_Staircases, B_SanctionBuildings.enCalcType.Sum, Final)))
        ' Restricted to building A, the tenements are 4 + 2 = 6.
        Assert.Equal(6.0, CDbl(lobjBuilding.GetTotalBuildingvalue(501, B_SanctionBuildings.enBuldingValue.No_OF_Tenements, B_SanctionBuildings.enCalcType.Sum, Final, CInt(llIds(1)))))
        ' Nothing matching gives the NULL cell: another check type, or a building with no uses.
        Assert.IsType(Of DBNull)(lobjBuilding.GetTotalBuildingvalue(501, B_SanctionBuildings.enBuldingValue.Paid_Passage, B_SanctionBuildings.enCalcType.Sum, clsEnums.enPlotDetails.ByAuthority))
        ' Building B has no use rows, so there is nothing to add.
        Assert.IsType(Of DBNull)(lobjBuilding.GetTotalBuildingvalue(501, B_SanctionBuildings.enBuldingValue.Paid_Passage, B_SanctionBuildings.enCalcType.Sum, Final, CInt(llIds(2))))

        ' By use: the use filters use-row values; All drops it; building-row values ignore it.
        Assert.Equal(3.0, CDbl(lobjBuilding.GetBuildingvalueByUse(501, B_SanctionBuildings.enBuldingValue.Paid_Passage, B_SanctionBuildings.enCalcType.Sum, clsEnums.enBuildingUse.Commercial)))
        Assert.Equal(8.0, CDbl(lobjBuilding.GetBuildingvalueByUse(501, B_SanctionBuildings.enBuldingValue.Paid_Passage, B_SanctionBuildings.enCalcType.Sum, clsEnums.enBuildingUse.All)))
        ' Height ignores the use filter, so B's 20 is the maximum even though B has no commercial
        ' use.
        Assert.Equal(20.0, CDbl(lobjBuilding.GetBuildingvalueByUse(501, B_SanctionBuildings.enBuldingValue.BuildingHeight, B_SanctionBuildings.enCalcType.Max, clsEnums.enBuildingUse.Commercial)))
        Assert.Equal(4.0, CDbl(lobjBuilding.GetBuildingvalueByUseLORRETOR(501, B_SanctionBuildings.enBuldingValue.No_OF_Tenements, B_SanctionBuildings.enCalcType.Sum, clsEnums.enBuildingUseLORRETOR.Residential)))
        ' For PremiumTerraceArea this method answers Nothing rather than a DBNull cell.
        Assert.Null(lobjBuilding.GetBuildingvalueByUseLORRETOR(501, B_SanctionBuildings.enBuldingValue.PremiumTerraceArea, B_SanctionBuildings.enCalcType.Sum, clsEnums.enBuildingUseLORRETOR.Residential))
        ' Sub-uses 11 and 12 together sum to 5 + 3 = 8. Sub-use 12 alone has a maximum of 3.
        Assert.Equal(8.0, CDbl(lobjBuilding.GetBuildingvalueBySubUseLORRETOR(501, B_SanctionBuildings.enBuldingValue.Paid_Passage, B_SanctionBuildings.enCalcType.Sum, "11, 12")))
        Assert.Equal(3.0, CDbl(lobjBuilding.GetBuildingvalueBySubUseLORRETOR(501, B_SanctionBuildings.enBuldingValue.Paid_Passage, B_SanctionBuildings.enCalcType.Max, "12")))

        ' All values at once, NULLs as 0.
        Dim lobjAll As DataRow = lobjBuilding.GetTotalBuildingAllvalue(501, B_SanctionBuildings.enCalcType.Sum, B_SanctionBuildings.enBuildTyp.Building_UseWise,
                                                                        Final, clsEnums.enBuildingUse.Residential).Tables(0).Rows(0)
        ' Building_UseWise with Residential takes only the residential passage, 5.
        Assert.Equal(5.0, CDbl(lobjAll("Paid_Passage")))
        ' No rate is stored for 501 in this test, so RRRate comes back as 0.
        Assert.Equal(0.0, CDbl(lobjAll("RRRate")))
    End Sub

    <Fact>
    Public Sub BuildingHeightByUseOrSubUseTakesOnlyBuildingsOfThatUse()
        AddProposal501()
        Dim lobjBuilding As New B_SanctionBuildings
        ' Unlike the plain by-use query, building B (20 high, no uses) is left out here. So the
        ' maximum is A's 12, and A also holds sub-use 12.
        Assert.Equal(12.0, CDbl(lobjBuilding.GetBuildingvalueByUseLORRETOR(501, B_SanctionBuildings.enBuldingValue.BuildingHeight, B_SanctionBuildings.enCalcType.Max, clsEnums.enBuildingUseLORRETOR.Residential)))
        Assert.Equal(12.0, CDbl(lobjBuilding.GetBuildingvalueBySubUseLORRETOR(501, B_SanctionBuildings.enBuldingValue.BuildingHeight, B_SanctionBuildings.enCalcType.Max, "12")))
    End Sub

    <Fact>
    Public Sub SanctionDataAvailabilityFollowsPlotBuildingsAndFloors()
        Dim lobjPlot As New B_SanctionPlots
        ' No plot at all gives None.
        Assert.Equal(B_SanctionPlots.enCheckSanctionData.None, lobjPlot.CheckSanctionDataAvailability(701, Final))
        Dim llPlot As Long = AddPlot(701).PlotID
        ' A plot without buildings.
        Assert.Equal(B_SanctionPlots.enCheckSanctionData.Bulding_Not_Available, lobjPlot.CheckSanctionDataAvailability(701, Final))
        AddBuilding(llPlot, "A", 10) : AddBuilding(llPlot, "B", 10)
        ' Buildings A and B exist, but neither has a floor.
        Assert.Equal(B_SanctionPlots.enCheckSanctionData.Floors_Not_Available, lobjPlot.CheckSanctionDataAvailability(701, Final))
        Dim llC As Long = AddBuilding(llPlot, "C", 10)
        ' The floor is attached to C with use id 0. One floor on any building is enough for
        ' All_Data_Available, even though A and B still have none.
        AddFloor(llC, 0, "G", 50)
        Assert.Equal(B_SanctionPlots.enCheckSanctionData.All_Data_Available, lobjPlot.CheckSanctionDataAvailability(701, Final))
    End Sub

    <Fact>
    Public Sub UnitsAreCheckedForPartOrAllOfACertificate()
        Dim llIds As Long() = AddProposal501()
        Dim lobjPlot As New B_SanctionPlots
        ' Units 1 and 2 are on certificate 7, so part of a certificate is present. Certificate 9
        ' has no units.
        Assert.True(lobjPlot.CheckUnitForCertificate(501, Final, 7, B_SanctionPlots.enCheckTyp.PartUnit))
        Assert.False(lobjPlot.CheckUnitForCertificate(501, Final, 9, B_SanctionPlots.enCheckTyp.PartUnit))
        ' Unit 3 is on certificate 8, so not all units are on 7 until it is moved below.
        Assert.False(lobjPlot.CheckUnitForCertificate(501, Final, 7, B_SanctionPlots.enCheckTyp.AllUnit))
        Dim lobjUnit As New B_SanctionUnits
        lobjUnit.GetUnits(CInt(llIds(4)))
        lobjUnit.CertificateId = 7 : lobjUnit.UpdateUnits()
        Assert.True(lobjPlot.CheckUnitForCertificate(501, Final, 7, B_SanctionPlots.enCheckTyp.AllUnit))
    End Sub

    <Fact>
    Public Sub BuildingFloorsStringListsSubUsesAndFloorsPerBuilding()
        ' These rows give the names shown for sub-uses 11 and 12.
        Run("INSERT INTO BP_Misc (ID, Description) VALUES (11, @p0), (12, @p1)", "Flats", "Shops")
        Dim lobjPlot As New B_SanctionPlots
        ' With no plot yet, the string is Nothing.
        Assert.Null(lobjPlot.GetAllBuildingFloorsString(501))
        AddProposal501()
        ' Each building is written in braces. A lists its sub-use names and then its floor names,
        ' each group after "->". B, with neither, shows only its name.
        Assert.Equal("{A->Flats,Shops->G,1},{B}", lobjPlot.GetAllBuildingFloorsString(501))
        Assert.Equal("Flats", lobjPlot.GetAllBuildingFloorsValues(501).Tables(0).Rows(0)("BuildingSubUse"))
        ' There is no ByAuthority plot, so again Nothing.
        Assert.Null(lobjPlot.GetAllBuildingFloorsString(501, clsEnums.enPlotDetails.ByAuthority))
    End Sub

    <Fact>
    Public Sub PlotThatCannotBeStoredGivesMinusOneAndLeavesNothing()
        ' A NaN gross area cannot be stored.
        Dim lobjPlot As New B_SanctionPlots With {.ProposalID = 901, .PlotNo = "P-9", .GrossPlotArea = Double.NaN, .IsCheckBy = Final}
        ' Save answers -1 and nothing is stored.
        Assert.Equal(-1, CInt(lobjPlot.SaveSanctionPlots()))
        Dim lobjRead As New B_SanctionPlots With {.ProposalID = 901}
        lobjRead.GetSanctionPlots(901)
        ' ProposalID was preset to 901, but the failed read resets it to 0.
        Assert.Equal(0L, lobjRead.ProposalID)
    End Sub

End Class
