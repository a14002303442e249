Imports Xunit

''' <summary>
''' Plots of a proposal, their extension and site-verification records, plot areas by source document, roads and
''' geo-coordinates, run through the library's classes against the database stand-in.
''' </summary>
Public Class PlotTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so this runs before every test. The list covers
    ''' the plot tables and their detail tables: extract heads and details, area details,
    ''' geo-coordinates and distances.
    ''' </summary>
    Public Sub New()
        Empty("B_Colony_Plots", "B_Colony_Plots2", "B_ProjectPlotExtras", "B_PlotRoadDetails", "BPTMC_PlotDetails",
              "ELLANO_PlotDetails", "BPTMC_AreaDetails", "NT_PlotExtractHead", "NT_PlotExtractDetails",
              "ELLANO_PlotAreaDetails", "B_ProposalGEOCordinates", "B_ProposalGEODistance")
    End Sub

    ''' <summary>
    ''' Every helper plot has area 500, VerifiedOn 1/1/1900 and type Plot. A colony or proposal id
    ''' of 0 is how these tests build a plot that belongs to no colony or is linked to no proposal.
    ''' Save's answer is returned as the new plot's id, which the first test expects to be above 0.
    ''' </summary>
    Private Shared Function SavePlot(ByVal psName As String, Optional ByVal piColonyId As Integer = 0, Optional ByVal piProposalId As Integer = 0) As Integer
        Return New B_Colony_Plots With {.PlotName = psName, .ColonyID = piColonyId, .ProposalId = piProposalId, .PlotArea = 500,
            .VerifiedOn = #1/1/1900#, .PlotType = B_Colony_Plots.enPlotType.Plot}.Save()
    End Function

    ''' <summary>An extract head with one plot under it, made by the library's extract classes; answers the plot's id.</summary>
    Private Shared Function SaveExtractPlot(ByVal piProposalId As Integer, ByVal psDesc As String) As Long
        ' The plot is added to the head's collection before the head is saved, and its PlotID is
        ' read only afterwards. Saving the head is therefore expected to give its detail plots
        ' their keys.
        Dim lobjPlot As New NT_PlotExtractDetails With {.PlotDesc = psDesc}
        Dim lobjHead As New NT_PlotExtractHead With {.ProposalID = piProposalId, .ExtractType = NT_PlotExtractHead.enExtractType.A712Extract}
        lobjHead.objPlotExtractDetails.Add(lobjPlot)
        lobjHead.Save()
        Return lobjPlot.PlotID
    End Function

    <Fact>
    Public Sub ColonyPlotIsSavedLinkedUpdatedAndDeleted()
        ' The plot is saved with proposal 0, so the link to 801 comes only from
        ' UpdatePlotProposalId, and the load by proposal 801 finds it through that link.
        Dim liPlot As Integer = SavePlot("Plot 7")
        Assert.True(liPlot > 0)
        Dim lobjPlot As New B_Colony_Plots
        lobjPlot.UpdatePlotProposalId(liPlot, 801)
        lobjPlot.GetPlotDetailByProposalID(801)
        Assert.Equal(liPlot, lobjPlot.PlotID)
        Assert.Equal("Plot 7", lobjPlot.PlotName)
        Assert.Equal(0, lobjPlot.ColonyID)

        ' Update writes the changed area and North side. UpdateSetActivePlot then sets the active
        ' flag and status text by plot id, as a separate call.
        lobjPlot.PlotArea = 480.5 : lobjPlot.North = "Road"
        lobjPlot.Update()
        lobjPlot.UpdateSetActivePlot(liPlot, B_Colony_Plots.enActivePlot.Active, "Verified")
        Dim lobjRead As New B_Colony_Plots
        lobjRead.GetPlotDetails(liPlot, 801)
        Assert.Equal(480.5, lobjRead.PlotArea)
        Assert.Equal("Road", lobjRead.North)
        ' ActivePlot is converted to the enum so that it can be compared with enActivePlot.Active.
        Assert.Equal(B_Colony_Plots.enActivePlot.Active, CType(lobjRead.ActivePlot, B_Colony_Plots.enActivePlot))
        Assert.Equal("Verified", lobjRead.PlotStatus)

        ' The id given here is the plot id liPlot. The load by that id then finding PlotID 0 shows
        ' the row is gone.
        lobjRead.DeleteByProposalID(liPlot)
        lobjRead.GetPlotDetails(liPlot)
        Assert.Equal(0, lobjRead.PlotID)
    End Sub

    <Fact>
    Public Sub PlotsMoveBetweenProposalsAndDetachByColony()
        ' liFirst starts linked to proposal 802. The two colony-31 plots B-2 and B-3 start
        ' unlinked.
        Dim liFirst As Integer = SavePlot("A-1", 0, 802)
        Dim liColonyPlot As Integer = SavePlot("B-2", 31)
        SavePlot("B-3", 31)
        Dim lobjPlots As New B_Colony_Plots
        ' Linking a proposal to a plot unlinks it from the plot it had.
        lobjPlots.UpdatePlotProposalId(liColonyPlot, 802)
        ' Re-reading liFirst shows its link to 802 cleared. The read by 802 then finds the colony
        ' plot, so the proposal leads to exactly one plot.
        lobjPlots.GetPlotDetails(liFirst)
        Assert.Equal(0, lobjPlots.ProposalId)
        lobjPlots.GetPlotDetailByProposalID(802)
        Assert.Equal(liColonyPlot, lobjPlots.PlotID)

        ' A colony plot stays in its colony unlinked; a plot of no colony is deleted.
        Assert.True(lobjPlots.DetachPlotDetails(liColonyPlot, 802))
        lobjPlots.GetPlotDetails(liColonyPlot)
        Assert.Equal(0, lobjPlots.ProposalId)
        Assert.Equal(31, lobjPlots.ColonyID)
        ' liFirst is detached with proposal 0 because the relink above already cleared its link to
        ' 802.
        Assert.True(lobjPlots.DetachPlotDetails(liFirst, 0))
        lobjPlots.GetPlotDetails(liFirst)
        Assert.Equal(0, lobjPlots.PlotID)

        ' CheckForUniquePlotName answers False when the name is taken in that colony. "b-2"
        ' clashes with "B-2" in colony 31, so the comparison ignores case; the same name in colony
        ' 32 answers True, and so does a blank name with the second argument False.
        Assert.False(lobjPlots.CheckForUniquePlotName("b-2", True, 31))
        Assert.True(lobjPlots.CheckForUniquePlotName("b-2", True, 32))
        Assert.True(lobjPlots.CheckForUniquePlotName(" ", False, 31))
        ' Only B-2 and B-3 remain in colony 31, because liFirst had colony 0 and was deleted.
        ' Sorting by PlotName "desc" puts B-3 first, and the name filter "3" matches B-3 alone.
        Dim lobjList As DataTable = lobjPlots.GetListOfPlots(31, "PlotName", "desc").Tables(0)
        Assert.Equal({"B-3", "B-2"}, lobjList.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("PlotName"))).ToArray())
        Assert.Equal(1, lobjPlots.GetListOfPlots(31, psPlotName:="3").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub PlotExtensionIsSavedReadAndUpdated()
        Dim liPlot As Integer = SavePlot("Plot 9")
        ' The extension row is keyed on PlotID. Save answers that plot id, liPlot, while the
        ' extension's own new key goes into Plot2ID.
        Dim lobjExt As New B_Colony_Plots2 With {.PlotID = liPlot, .LayoutName = "Layout 4", .LayoutSanctionDate = #6/1/2020#, .PermFSIFactor = 1.1, .MarginFront = 4.5}
        Assert.Equal(liPlot, lobjExt.Save())
        Assert.True(lobjExt.Plot2ID > 0)

        Dim lobjRead As New B_Colony_Plots2
        lobjRead.GetPlot2DetailByPlotId(liPlot)
        Assert.Equal(lobjExt.Plot2ID, lobjRead.Plot2ID)
        Assert.Equal("Layout 4", lobjRead.LayoutName)
        Assert.Equal(#6/1/2020#, lobjRead.LayoutSanctionDate)
        ' Only PermFSIFactor changes, so MarginFront 4.5 from the create must still be there after
        ' Update.
        lobjRead.PermFSIFactor = 1.5
        lobjRead.Update()
        lobjRead.GetPlot2DetailByPlotId(liPlot)
        Assert.Equal(1.5, lobjRead.PermFSIFactor)
        Assert.Equal(4.5, lobjRead.MarginFront)
    End Sub

    <Fact>
    Public Sub PlotExtrasAreSavedUpdatedListedAndDeleted()
        ' The plot is put in colony 33 and linked to proposal 803, so its extras can be found by
        ' each of the three column kinds GetPlotExtras accepts.
        Dim liPlot As Integer = SavePlot("Plot 11", 33, 803)
        Dim lobjExtras As New B_ProjectPlotExtras With {.PlotID = liPlot, .IsPlotUnderReservation = 1, .NameofReservation = "Garden", .NoOfTreesOnSite = 4, .RearSide = 3}
        Assert.True(lobjExtras.Save() > 0)
        lobjExtras.NoOfTreesAffected = 2
        lobjExtras.Update()

        Dim lobjRead As New B_ProjectPlotExtras
        lobjRead.GetExtraPlotDetails(liPlot)
        Assert.Equal(liPlot, lobjRead.PlotID)
        Assert.Equal("Garden", lobjRead.NameofReservation)
        Assert.Equal(2, lobjRead.NoOfTreesAffected)
        Assert.Equal(3.0, lobjRead.RearSide)
        Assert.Equal(1, lobjRead.GetPlotExtras(B_ProjectPlotExtras.enColumnType.ProposalId, 803).Tables(0).Rows.Count)
        Assert.Equal(1, lobjRead.GetPlotExtras(B_ProjectPlotExtras.enColumnType.ColonyId, 33).Tables(0).Rows.Count)
        ' liPlot + 1 is an id that has no extras, so the PlotId lookup answers an empty table
        ' rather than Nothing.
        Assert.Equal(0, lobjRead.GetPlotExtras(B_ProjectPlotExtras.enColumnType.PlotId, liPlot + 1).Tables(0).Rows.Count)

        ' As with the colony plot, this delete is given the plot id. The PlotId lookup afterwards
        ' finding no row shows it is gone.
        lobjRead.DeleteByProposalID(liPlot)
        Assert.Equal(0, lobjRead.GetPlotExtras(B_ProjectPlotExtras.enColumnType.PlotId, liPlot).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub PlotRoadsAreSavedListedUpdatedAndDeleted()
        ' Both roads are in Ward 2, so the area filter below returns them both.
        Dim lobjMain As New B_PlotRoadDetails With {.RoadName = "Main Road", .RoadWidth = 18, .Area = "Ward 2", .RoadType = "DP", .RoadCode = "R1"}
        lobjMain.Save()
        Dim lobjLane As New B_PlotRoadDetails With {.RoadName = "Lane 3", .RoadWidth = 6, .Area = "Ward 2", .RoadType = "Internal", .RoadCode = "R2"}
        lobjLane.Save()
        Assert.True(lobjMain.Id > 0)

        Dim lobjRead As New B_PlotRoadDetails
        lobjRead.GetMyDetail(lobjMain.Id)
        Assert.Equal("Main Road", lobjRead.RoadName)
        lobjRead.RoadWidth = 24
        lobjRead.Update()
        lobjRead.GetMyDetail(lobjMain.Id)
        Assert.Equal(24.0, lobjRead.RoadWidth)

        ' The Ward 2 list comes back ordered by name, Lane 3 before Main Road. The positional
        ' filters "DP" and "Main" are each met only by the main road, so one row.
        Assert.Equal({"Lane 3", "Main Road"}, lobjRead.GetListOfRoads(msArea:="Ward 2").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("RoadName"))).ToArray())
        Assert.Equal(1, lobjRead.GetListOfRoads("DP", "Main").Rows.Count)
        ' Here True means a road of that name exists, and "main road" matches "Main Road" without
        ' regard to case. "Ring Road" was never saved and gives False.
        Assert.True(lobjRead.CheckForUniqueRoadName("main road"))
        Assert.False(lobjRead.CheckForUniqueRoadName("Ring Road"))
        lobjRead.Delete(lobjMain.Id)
        ' After the main road is deleted, the unfiltered list holds only Lane 3.
        Assert.Equal(1, lobjRead.GetListOfRoads().Rows.Count)
    End Sub

    <Fact>
    Public Sub PlotVerificationDetailsAreCreatedReadAndUpdated()
        ' SiteActionID 7 is set here so that the read below can pick this record by plActionID.
        Dim lobjPlot As New CALRERAPlotDetails With {.ProposalID = 804, .AreaZone = "Residential", .North = "Road", .SiteActionID = 7,
            .NoOfTreesOnSite = 3, .RoadWidth = 12, .ReadyRecknorRate = 2500}
        ' CreatePlotDetails answers the proposal id 804, not the new row's key. The key is read
        ' afterwards through PlotDetailID.
        Assert.Equal(804L, CLng(lobjPlot.CreatePlotDetails()))
        Dim lobjRead As New CALRERAPlotDetails
        lobjRead.GetPlotDetailsRecord(804, plActionID:=7)
        Assert.True(lobjRead.PlotDetailID > 0)
        Assert.Equal("Residential", lobjRead.AreaZone)
        Assert.Equal(12.0, lobjRead.RoadWidth)
        lobjRead.SurveyorNote = "Boundaries tally"
        ' UpdatePlotDetails takes the row key and, like the create, answers the proposal id.
        Assert.Equal(804L, CLng(lobjRead.UpdatePlotDetails(lobjRead.PlotDetailID)))
        Dim lobjAll As DataTable = lobjRead.GetAllPlotDetails(804).Tables(0)
        Assert.Equal(1, lobjAll.Rows.Count)
        Assert.Equal("Boundaries tally", lobjAll.Rows(0)("SurveyorNote"))
        ' A 101-character AreaZone makes the update fail. The failure comes back as -1 rather than
        ' as an exception.
        lobjRead.AreaZone = New String("x"c, 101)
        Assert.Equal(-1L, CLng(lobjRead.UpdatePlotDetails(lobjRead.PlotDetailID)))
        ' A row the details can't be read from is an error to the caller, not a half-loaded object.
        Run("INSERT INTO BPTMC_PlotDetails (ProposalID) VALUES (809)")
        ' The row is written directly and holds nothing but ProposalID 809.
        Assert.ThrowsAny(Of Exception)(Function() New CALRERAPlotDetails().GetPlotDetailsRecord(809))
    End Sub

    <Fact>
    Public Sub LegacyPlotDetailsAreCreatedReadAndUpdated()
        Dim lobjPlot As New LORRETORPlotDetails With {.ProposalID = 805, .AreaZone = "Commercial", .NoOfRccColumn = 12, .ReadyRecValue = 3100}
        Assert.Equal(805L, CLng(lobjPlot.CreatePlotDetails()))
        Dim lobjRead As New LORRETORPlotDetails
        ' The proposal id is the second argument, and the first stays 1 in every call here.
        lobjRead.GetPlotDetailsRecord(1, 805)
        Assert.Equal(805, lobjRead.ProposalID)
        Assert.Equal("Commercial", lobjRead.AreaZone)
        Assert.Equal(12, lobjRead.NoOfRccColumn)
        lobjRead.ReadyRecValue = 3300
        lobjRead.UpdatePlotDetails()
        lobjRead = New LORRETORPlotDetails
        lobjRead.GetPlotDetailsRecord(1, 805)
        Assert.Equal(3300.0, lobjRead.ReadyRecValue)
        ' Proposal 899 was never saved. This loader leaves ProposalID at 0 instead of throwing,
        ' unlike the CALRERA read of an unreadable row above.
        lobjRead.GetPlotDetailsRecord(1, 899)
        Assert.Equal(0, lobjRead.ProposalID)
    End Sub

    <Fact>
    Public Sub AreaDetailsArePutPerDocumentSummedAndDeleted()
        ' An extract plot is made first so that the area row can point at a real extract through
        ' PlotExtractID.
        Dim llExtract As Long = SaveExtractPlot(806, "S.No. 12")
        Dim lobjArea As New CALRERAAreaDetails With {.ProposalID = 806, .PlotExtractID = llExtract, .PlotName = "S.No. 12", .OwnerShipType = "Owner",
            .a7_12_ExtractArea = 600, .PopertyCardArea = 590, .Plot_Area = 580}
        lobjArea.CreateAreaDetails()
        ' No PlotID was given and the proposal had no area rows, so the new row gets plot number
        ' 1.
        Assert.Equal(1L, lobjArea.PlotID)
        Dim lobjRead As New CALRERAAreaDetails
        ' The row is read back by proposal, plot number and ownership type together.
        lobjRead.GetCALRERAAreaDetailsByID(806, 1, "Owner")
        Assert.Equal(600.0, lobjRead.a7_12_ExtractArea)
        ' The three update paths are each exercised in turn: by the loaded row, by Id, and by
        ' proposal, plot number and ownership type.
        lobjRead.Remarks = "checked" : lobjRead.Plot_Area = 585
        lobjRead.UpdateCALRERAAreaDetails()
        lobjRead.GetMyDetail(lobjRead.Id)
        Assert.Equal("checked", lobjRead.Remarks)
        lobjRead.ULC_Area = 10
        lobjRead.UpdateById()
        lobjRead.SketchArea = 5
        lobjRead.UpdateCALRERAAreaDetailByProposalId(806, 1, "Owner")

        Dim lobjGrouped As DataRow = lobjRead.GetCALRERAAreaDetails(806, True).Tables(0).Rows(0)
        Assert.Equal("S.No. 12", lobjGrouped("PlotName"))
        Assert.Equal(585.0, CDbl(lobjGrouped("Plot_Area")))
        ' SketchArea 5 was written only by the update by proposal, so finding it in the grouped
        ' read shows that path wrote the row.
        Assert.Equal(5.0, CDbl(lobjGrouped("SketchArea")))
        ' The per-extract total is 600 + 590 + 10 = 1200, from a7_12_ExtractArea, PopertyCardArea
        ' and ULC_Area. Plot_Area 585 and SketchArea 5 are not counted, or the result would
        ' differ.
        Assert.Equal(1200.0, lobjRead.GetMinimumPlotArea(806))
        ' An update that fails (remarks too long for their column) answers -1, as a failed create does.
        lobjRead.Remarks = New String("x"c, 1001)
        Assert.Equal(-1, CInt(lobjRead.UpdateCALRERAAreaDetails()))
        Assert.Equal(-1, CInt(lobjRead.UpdateById()))
        Assert.Equal(-1, CInt(lobjRead.UpdateCALRERAAreaDetailByProposalId(806, 1, "Owner")))

        ' Deleting by proposal and extract id removes the one area row of that extract.
        lobjRead.DeleteExtract_AreaDetailByPlotID(806, llExtract)
        Assert.Equal(0, lobjRead.GetCALRERAAreaDetails(806).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub AreaDetailsNumberPlotsAndTotalPerExtract()
        Dim llFirst As Long = SaveExtractPlot(807, "S.No. 1")
        Dim llSecond As Long = SaveExtractPlot(807, "S.No. 2")
        ' A new plot number is one past the highest of the proposal; a given one is kept.
        For Each lobjArea As CALRERAAreaDetails In {
                New CALRERAAreaDetails With {.ProposalID = 807, .PlotExtractID = llFirst, .PlotName = "S.No. 1", .a7_12_ExtractArea = 600, .PopertyCardArea = 400},
                New CALRERAAreaDetails With {.ProposalID = 807, .PlotExtractID = llSecond, .PlotName = "S.No. 2", .a7_12_ExtractArea = 500, .B_FormArea = 250},
                New CALRERAAreaDetails With {.ProposalID = 807, .PlotID = 2, .PlotExtractID = llSecond, .PlotName = "S.No. 2", .ULC_Area = 100, .Plot_Area = 40,
                                             .AreaType = CALRERAAreaDetails.enAreaType.Deduction}}
            ' Worked through: the first row gets 1, the second gets 2 (one past 1), and the third
            ' keeps its given 2.
            lobjArea.CreateAreaDetails()
        Next
        Dim lobjAreas As New CALRERAAreaDetails
        Assert.Equal({1L, 2L, 2L}, lobjAreas.GetCALRERAAreaDetails(807).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CLng(r("PlotID"))).OrderBy(Function(p) p).ToArray())

        ' The smallest per-extract total of the five document areas: 600+400 against 500+250+100.
        Assert.Equal(850.0, lobjAreas.GetMinimumPlotArea(807))
        ' A proposal with no area rows answers 0.0 rather than failing.
        Assert.Equal(0.0, lobjAreas.GetMinimumPlotArea(899))
        Dim lobjSums As DataTable = lobjAreas.GetSumOfAreaDetails(807).Tables(0)
        ' The sums are grouped by PlotName, so the S.No. 2 row carries the ULC_Area 100 of its
        ' deduction line.
        Assert.Equal(100.0, CDbl(lobjSums.Select("PlotName = 'S.No. 2'")(0)("ULC_Area")))
        Assert.Equal(1, lobjAreas.GetCALRERAAreaDetails(807, penAreaType:=CALRERAAreaDetails.enAreaType.Deduction).Tables(0).Rows.Count)
        ' The two rows saved without an AreaType are counted as Addition.
        Assert.Equal(2, lobjAreas.GetCALRERAAreaDetails(807, mbIsPlotNameRequired:=1, penAreaType:=CALRERAAreaDetails.enAreaType.Addition).Tables(0).Rows.Count)

        ' Both rows on llSecond go, leaving the first of three. Calling without an extract id then
        ' clears the proposal's remaining rows.
        lobjAreas.DeleteAreaDetailByPlotID(807, llSecond)
        Assert.Equal(1, lobjAreas.GetCALRERAAreaDetails(807).Tables(0).Rows.Count)
        lobjAreas.DeleteAreaDetailByPlotID(807)
        Assert.Equal(0, lobjAreas.GetCALRERAAreaDetails(807).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub PlotAreaBreakdownIsSavedReadUpdatedAndDeleted()
        ' AddFSIFactor is text and must come back as "0.2" exactly.
        Dim lobjArea As New ELLANO_PlotAreaDetails With {.ProposalId = 808, .IsRoadwidening = 1, .RoadWideningArea = 45, .AddFSIFactor = "0.2", .ItoR = 1}
        Assert.True(CInt(lobjArea.Save()) > 0)
        Dim lobjRead As New ELLANO_PlotAreaDetails
        lobjRead.GetPlotAreaByPropId(808)
        Assert.Equal(lobjArea.Id, lobjRead.Id)
        Assert.Equal(45.0, lobjRead.RoadWideningArea)
        Assert.Equal("0.2", lobjRead.AddFSIFactor)
        lobjRead.OpenSpaceArea = 60
        lobjRead.Update()
        lobjRead.GetPlotAreaByPropId(808)
        Assert.Equal(60.0, lobjRead.OpenSpaceArea)
        ' Delete is given the proposal id 808. The load by proposal afterwards answering Id 0
        ' shows the row is gone.
        lobjRead.Delete(808)
        lobjRead.GetPlotAreaByPropId(808)
        Assert.Equal(0, lobjRead.Id)
    End Sub

    <Fact>
    Public Sub GeoCoordinatesAreSavedListedUpdatedAndDeleted()
        Dim lobjIds As New List(Of Integer)
        For Each lsCorner As String In {"A", "B", "C"}
            ' Corners A and B sit on plot 1 and C on plot 2. All three are captured by 5, and the
            ' ids are kept for the per-id calls below.
            Dim lobjPoint As New B_ProposalGEOCordinates With {.ProposalId = 809, .PlotId = If(lsCorner = "C", 2, 1), .Corner = lsCorner,
                .Latitude = 19.07609, .Longitude = 72.877426, .CapturedBy = 5}
            lobjPoint.Save()
            lobjIds.Add(lobjPoint.Id)
        Next
        Dim lobjGeo As New B_ProposalGEOCordinates
        ' The corners come back in the order they were saved.
        Assert.Equal({"A", "B", "C"}, lobjGeo.GetProposalCordinates(809).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Corner"))).ToArray())
        ' With " 1 ", spaces included, the filter still matches the plot-1 corners A and B. Every
        ' corner has CapturedBy 5, so the answer is 2 rows.
        Assert.Equal(2, lobjGeo.GetProposalCordinates(809, " 1 ", "5").Rows.Count)

        lobjGeo.GetMyDetailId(lobjIds(1))
        Assert.Equal(19.07609, lobjGeo.Latitude)
        lobjGeo.Remarks = "gate"
        lobjGeo.Update()
        lobjGeo.GetMyDetailId(lobjIds(1))
        Assert.Equal("gate", lobjGeo.Remarks)

        ' DeleteBylIDs takes a comma-separated list, spaces allowed. Removing the first two
        ' corners leaves C.
        lobjGeo.DeleteBylIDs(lobjIds(0) & ", " & lobjIds(1))
        Assert.Equal(1, lobjGeo.GetProposalCordinates(809).Rows.Count)
        lobjGeo.DeleteBylID(lobjIds(2))
        Assert.Equal(0, lobjGeo.GetProposalCordinates(809).Rows.Count)
    End Sub

    <Fact>
    Public Sub GeoDistancesAreSavedListedAndDeleted()
        Dim lobjFirst As New B_ProposalGEODistance With {.ProposalID = 810, .StartId = 1, .EndId = 2, .DisplayText = "A-B", .Length = 12.5}
        Assert.True(lobjFirst.Save())
        Dim lobjSecond As New B_ProposalGEODistance With {.ProposalID = 810, .StartId = 2, .EndId = 3, .DisplayText = "B-C", .Length = 8}
        lobjSecond.Save()
        Dim lobjList As DataTable = lobjFirst.GetProposalGEODistance(810)
        Assert.Equal(2, lobjList.Rows.Count)
        ' Rows come back in saving order, so the first is A-B with length 12.5.
        Assert.Equal(12.5, CDbl(lobjList.Rows(0)("Length")))
        ' Deleting A-B by its ID leaves B-C as the only row, and the delete by proposal then
        ' clears it.
        lobjFirst.DeleteBylID(lobjFirst.ID)
        Assert.Equal("B-C", lobjFirst.GetProposalGEODistance(810).Rows(0)("DisplayText"))
        lobjFirst.DeleteByProposalID(810)
        Assert.Equal(0, lobjFirst.GetProposalGEODistance(810).Rows.Count)
    End Sub

    <Fact>
    Public Sub InvalidIdListIsRefusedAndNothingIsDeleted()
        Dim lobjPoint As New B_ProposalGEOCordinates With {.ProposalId = 811, .Corner = "A"}
        lobjPoint.Save()
        ' An id list carrying a semicolon and a statement answers Nothing instead of a table.
        Assert.Null(lobjPoint.GetProposalCordinates(811, "1;DELETE FROM B_ProposalGEOCordinates"))
        ' A list with empty entries after the comma is refused as a whole, so the one saved corner
        ' is still there.
        lobjPoint.DeleteBylIDs(lobjPoint.Id & ",,")
        Assert.Equal(1, lobjPoint.GetProposalCordinates(811).Rows.Count)
    End Sub

    <Fact>
    Public Sub PlotLoadOfAnUnknownIdClearsPlotID()
        Dim liPlot As Integer = SavePlot("Plot 12")
        Dim lobjExt As New B_Colony_Plots2 With {.PlotID = liPlot}
        lobjExt.Save()
        ' Loading an id that has no row resets PlotID from liPlot to 0, and the extras class below
        ' behaves the same way.
        lobjExt.GetPlot2DetailByPlotId(liPlot + 1)
        Assert.Equal(0, lobjExt.PlotID)
        Dim lobjExtras As New B_ProjectPlotExtras With {.PlotID = liPlot}
        lobjExtras.Save()
        lobjExtras.GetExtraPlotDetails(liPlot + 1)
        Assert.Equal(0, lobjExtras.PlotID)
    End Sub

    <Fact>
    Public Sub GeoDistanceSaveAnswersFalseWhenTheInsertFails()
        ' A 250-character DisplayText makes the insert fail. Save answers False and ID stays 0.
        Dim lobjDistance As New B_ProposalGEODistance With {.ProposalID = 812, .DisplayText = New String("x"c, 250)}
        Assert.False(lobjDistance.Save())
        Assert.Equal(0, lobjDistance.ID)
    End Sub

End Class
