Imports Xunit

''' <summary>
''' The colony / layout register, the plots inside colonies with their history, and colony rates,
''' run through the library's classes against the database stand-in.
''' </summary>
Public Class ColonyTests

    ''' <summary>
    ''' xUnit builds a new instance for every fact, so this runs before each one; the exact row
    ''' counts asserted below assume these tables start with no rows from earlier tests.
    ''' </summary>
    Public Sub New()
        Empty("BP_ColonyMaster", "BP_Colony_Plots", "BP_Colony_PlotsHistory", "BP_ColonyRateMaster", "Person", "Record$Location")
    End Sub

    ''' <summary>
    ''' Derives several fields from the ward number: for ward 7 the office code is "W7", and OrgID
    ''' and CreatedBy are both 7. The filter tests rely on this when they look colonies up by office
    ''' code, organisation or creator.
    ''' </summary>
    Private Shared Function AddColony(ByVal psName As String, ByVal piWardId As Integer, Optional ByVal penType As BP_ColonyMaster.enColonyType = BP_ColonyMaster.enColonyType.Approved_Layout,
                                      Optional ByVal penSubType As BP_ColonyMaster.enColonySubType = BP_ColonyMaster.enColonySubType.Gramkanta) As BP_ColonyMaster
        ' NoOfPlots starts at 12 so that reading 15 after Update proves the edit was saved.
        Dim lobjColony As New BP_ColonyMaster With {.ColonyName = psName, .NoOfPlots = 12, .ColonyType = penType, .CreatedOn = #1/10/2024#,
            .WardId = piWardId, .IsApproved = 1, .OfficeCode = "W" & piWardId, .OrgID = piWardId, .ColonySubType = penSubType, .CreatedBy = piWardId}
        lobjColony.AddColony()
        Return lobjColony
    End Function

    ''' <summary>
    ''' Every plot gets LP number "LP-1", area 240.5 and the remark "corner plot". Only the block
    ''' and survey numbers vary, and the number lookups count on exactly that.
    ''' </summary>
    Private Shared Function AddPlot(ByVal piColonyId As Integer, ByVal psName As String, Optional ByVal piVerifiedBy As Integer = 0,
                                    Optional ByVal psBlockNo As String = "B1", Optional ByVal psRSNo As String = "RS-9") As BP_ColonyPlots
        Dim lobjPlot As New BP_ColonyPlots With {.ColonyId = piColonyId, .PlotName = psName, .NetPlotArea = 240.5, .LandUse = 1,
            .LPNO = "LP-1", .RSNO = psRSNo, .BlockNo = psBlockNo, .Remarks = "corner plot", .VerifiedByID = piVerifiedBy}
        lobjPlot.AddPlot()
        Return lobjPlot
    End Function

    <Fact>
    Public Sub ColonyIsAddedCheckedUpdatedListedAndDeleted()
        Dim lobjColony As New BP_ColonyMaster
        ' Before any colony exists the name is free. After the insert, the same name in upper case
        ' is reported as taken for ward 7 but free for ward 8, so the check ignores case and
        ' depends on the third argument.
        Assert.True(lobjColony.CheckForUniqueColonyName("green park", True, 7))
        lobjColony = AddColony("Green Park", 7)
        Assert.True(lobjColony.ColonyID > 0)
        Assert.False(lobjColony.CheckForUniqueColonyName("GREEN PARK", True, 7, 7))
        Assert.True(lobjColony.CheckForUniqueColonyName("GREEN PARK", True, 8))

        Dim lobjRead As New BP_ColonyMaster
        lobjRead.GetMyDetail(lobjColony.ColonyID)
        Assert.Equal("Green Park", lobjRead.ColonyName)
        Assert.Equal(BP_ColonyMaster.enColonySubType.Gramkanta, lobjRead.ColonySubType)
        lobjRead.NoOfPlots = 15
        lobjRead.ModifiedByName = "Clerk"
        lobjRead.Update()
        ' Listing by ward 7 after Update returns the single colony with NoOfPlots changed from 12
        ' to 15.
        Dim lobjList As DataTable = lobjRead.GetListOfColonyByWard(7).Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal(15, lobjList.Rows(0)("NoOfPlots"))

        lobjRead.Delete()
        Assert.Equal(0, lobjRead.GetListOfColonyByWard(7).Tables(0).Rows.Count)
        ' After Delete the ward list is empty, yet the colony list with status 1 still returns one
        ' row, so Delete keeps the row instead of removing it.
        Assert.Equal(1, lobjRead.GetListOfColony(BP_ColonyMaster.enColonyType.All, miColonyStatus:=1).Tables(0).Rows.Count)
        ' A deleted colony's name may be taken again; CheckColonyName looks at deleted ones too.
        Assert.True(lobjRead.CheckForUniqueColonyName("Green Park", True, 7))
        Assert.False(lobjRead.CheckColonyName("Green Park"))
    End Sub

    <Fact>
    Public Sub PlotIsAddedRatedUpdatedAndKeptInHistory()
        Dim liColony As Integer = AddColony("Green Park", 7).ColonyID
        ' Run inserts a person and returns the new key. That key becomes VerifiedByID, which is
        ' how the plot list and the history rows can show the name "R. Shah".
        Dim liClerk As Integer = CInt(Run("INSERT INTO Person (Name) VALUES (@p0) RETURNING PersonId", "R. Shah"))
        Dim lobjPlot As New BP_ColonyPlots
        Assert.True(lobjPlot.CheckForUniquePlotName("a-1", True, liColony))
        lobjPlot = AddPlot(liColony, "A-1", liClerk)
        Assert.True(lobjPlot.PlotID > 0)
        ' Plot names are compared without case within a colony. Passing the plot's own ID as the
        ' last argument makes "a-1" count as unique again, so the row being edited is left out of
        ' the check.
        Assert.False(lobjPlot.CheckForUniquePlotName("a-1", True, liColony))
        Assert.True(lobjPlot.CheckForUniquePlotName("a-1", True, liColony, lobjPlot.PlotID))
        ' The history snapshot is taken while the name is still "A-1". The rename below does not
        ' touch it, which is why the history row later reads "A-1" while the live list reads
        ' "A-1A".
        Assert.True(lobjPlot.SavePlotHistory(lobjPlot.PlotID, liClerk) > 0)

        ' UpdateRate writes the value that GetMyDetail later loads into NarmadaRate.
        lobjPlot.UpdateRate(lobjPlot.PlotID, 350.75)
        Dim lobjRead As New BP_ColonyPlots
        lobjRead.GetMyDetail(lobjPlot.PlotID)
        Assert.Equal(350.75, lobjRead.NarmadaRate)
        Assert.Equal("corner plot", lobjRead.Remarks)
        lobjRead.PlotName = "A-1A"
        lobjRead.Update()

        Dim lobjList As DataTable = lobjRead.GetListOfPlots(liColony).Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("A-1A", lobjList.Rows(0)("PlotName"))
        Assert.Equal("R. Shah", lobjList.Rows(0)("Name"))
        ' psSortBy is passed through as a sort clause; with one plot, descending order still
        ' returns "A-1A".
        Assert.Equal("A-1A", lobjRead.GetListOfPlots(liColony, psSortBy:="PlotName DESC").Tables(0).Rows(0)("PlotName"))
        Dim lobjHistory As DataTable = lobjRead.GetPlotHistory(lobjPlot.PlotID).Tables(0)
        Assert.Equal(1, lobjHistory.Rows.Count)
        Assert.Equal("A-1", lobjHistory.Rows(0)("PlotName"))
        Assert.Equal("R. Shah", lobjHistory.Rows(0)("Name"))

        lobjRead.Delete()
        ' Once the plot is deleted, its colony lists no plots and the name "A-1A" is free again.
        Assert.Equal(0, lobjRead.GetListOfPlots(liColony).Tables(0).Rows.Count)
        Assert.True(lobjRead.CheckForUniquePlotName("A-1A", True, liColony))
    End Sub

    <Fact>
    Public Sub RateIsInsertedThenUpdatedAndPlotRateReadForNarmadaOnly()
        Dim liColony As Integer = AddColony("Green Park", 7).ColonyID
        Dim lobjRate As New BP_ColonyRateMaster With {.ColonyID = liColony, .Rate = 120}
        ' The first call for this colony, land use and challan type inserts a row and sets
        ' ColonyRateID. A land use with no row, such as Commercial here, reads back as 0.0.
        lobjRate.MixedInsertUpdate(liColony, BP_ColonyRateMaster.enLandUse.Residencial, BP_ColonyRateMaster.enChallanType.Narmada)
        Assert.True(lobjRate.ColonyRateID > 0)
        Assert.Equal(120.0, lobjRate.GetListOfColonyRate(liColony, BP_ColonyRateMaster.enLandUse.Residencial, BP_ColonyRateMaster.enChallanType.Narmada))
        Assert.Equal(0.0, lobjRate.GetListOfColonyRate(liColony, BP_ColonyRateMaster.enLandUse.Commercial))

        ' The colony has a rate row now, so the same call updates it.
        lobjRate.Rate = 150
        lobjRate.MixedInsertUpdate(liColony, BP_ColonyRateMaster.enLandUse.Residencial, BP_ColonyRateMaster.enChallanType.Narmada)
        Dim lobjList As DataTable = lobjRate.GetListOfColonyWithRate(liColony).Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal(150.0, CDbl(lobjList.Rows(0)("Rate")))
        Assert.Equal("Green Park", lobjList.Rows(0)("ColonyName"))
        ' A colony without rates is listed with rate 0.
        AddColony("Blue Hills", 8)
        Assert.Equal(0.0, CDbl(lobjRate.GetListOfColonyWithRate(menColonyName:="Blue").Tables(0).Rows(0)("Rate")))

        ' GetRateOfColonyPlot returns the plot's own rate of 99.5 for the Narmada challan type.
        ' For POF it returns 0.0 even though the plot has a rate.
        Dim lobjPlot As BP_ColonyPlots = AddPlot(liColony, "A-1")
        lobjPlot.UpdateRate(lobjPlot.PlotID, 99.5)
        Assert.Equal(99.5, lobjRate.GetRateOfColonyPlot(liColony, lobjPlot.PlotID, BP_ColonyRateMaster.enChallanType.Narmada))
        Assert.Equal(0.0, lobjRate.GetRateOfColonyPlot(liColony, lobjPlot.PlotID, BP_ColonyRateMaster.enChallanType.POF))
    End Sub

    <Fact>
    Public Sub ColonyListFiltersNarrowAndBadListsFail()
        Dim lobjA As BP_ColonyMaster = AddColony("Alpha Nagar", 7)
        AddColony("Beta Colony", 8, BP_ColonyMaster.enColonyType.LRS, BP_ColonyMaster.enColonySubType.Congested_Area)
        ' Ward location 8 is given parent 100, which puts colony "Beta Colony" (ward 8) inside
        ' zone 100 for the zone lookup below.
        Run("INSERT INTO Record$Location (LocationID, ParentLocationId, LocationType) VALUES (8, 100, 10) RETURNING LocationID")

        ' Sorting by ColonyName DESC puts "Beta Colony" ahead of "Alpha Nagar".
        Dim lobjList As DataTable = lobjA.GetListOfColony(BP_ColonyMaster.enColonyType.All, "ColonyName", "DESC").Tables(0)
        Assert.Equal("Beta Colony", lobjList.Rows(0)("ColonyName"))
        Assert.Equal(2, lobjList.Rows.Count)
        Assert.Equal(1, lobjA.GetListOfColony(BP_ColonyMaster.enColonyType.LRS).Tables(0).Rows.Count)
        ' The creator list may contain spaces. Creator 7 made "Alpha Nagar" and no colony has
        ' creator 9, so only that colony is returned.
        Assert.Equal("Alpha Nagar", lobjA.GetListOfColony(BP_ColonyMaster.enColonyType.All, msCreatedBy:=" 7, 9").Tables(0).Rows(0)("ColonyName"))
        ' Congested_Area is 0, still a filter; None is no filter.
        Assert.Equal("Beta Colony", lobjA.GetListOfColony(BP_ColonyMaster.enColonyType.All, penColonySubType:=BP_ColonyMaster.enColonySubType.Congested_Area).Tables(0).Rows(0)("ColonyName"))

        ' By default the name is matched as a prefix pattern, so "Al" finds "Alpha Nagar". With
        ' bColonyNameLike False it must match in full, and "Al" finds nothing.
        Assert.Equal(1, lobjA.GetListOfColonyByName("Al").Tables(0).Rows.Count)
        Assert.Equal(0, lobjA.GetListOfColonyByName("Al", bColonyNameLike:=False).Tables(0).Rows.Count)
        ' A zone lists the colonies of its wards; a ward given with it wins.
        Assert.Equal("Beta Colony", lobjA.GetListOfColonyByName("", piZoneId:=100).Tables(0).Rows(0)("ColonyName"))
        Assert.Equal("Alpha Nagar", lobjA.GetListOfColonyByName("", piZoneId:=100, piWardId:=7).Tables(0).Rows(0)("ColonyName"))
        ' Office codes are given as an inner quoted list, W7','W8, and both colonies match. OrgID
        ' 8 alone picks out only Beta Colony.
        Assert.Equal(2, lobjA.GetListOfColonyByWard(psOfficeCode:="W7','W8").Tables(0).Rows.Count)
        Assert.Equal(1, lobjA.GetListOfColonyByWard(piOrgID:=8).Tables(0).Rows.Count)

        ' A creator list that is not plain numbers, or a sort column carrying a semicolon, makes
        ' the call return Nothing instead of a data set. An empty plot-colony list does the same.
        Assert.Null(lobjA.GetListOfColony(BP_ColonyMaster.enColonyType.All, msCreatedBy:="7 OR 1=1"))
        Assert.Null(lobjA.GetListOfColony(BP_ColonyMaster.enColonyType.All, "ColonyName;", "ASC"))
        Assert.Null(New BP_ColonyPlots().GetListOfPlotswithColony(""))
    End Sub

    <Fact>
    Public Sub PlotNumberLookupsReadTheColonysPlots()
        Dim lobjColony As BP_ColonyMaster = AddColony("Green Park", 7)
        AddPlot(lobjColony.ColonyID, "A-1", psBlockNo:="B1", psRSNo:="RS-9")
        AddPlot(lobjColony.ColonyID, "A-2", psBlockNo:="B2", psRSNo:="RS-10")

        ' The two plots have blocks B1 and B2, so the block query returns two rows. Both share
        ' LP-1, so the LP query returns one: each distinct value once.
        Assert.Equal(2, lobjColony.GetBlockNo(lobjColony.ColonyID).Tables(0).Rows.Count)
        Assert.Equal(1, lobjColony.GetLPNo(lobjColony.ColonyID).Tables(0).Rows.Count)
        ' Block B2 leads to survey number RS-10. The LP number, or a block and survey pair, picks
        ' out the matching plots.
        Assert.Equal("RS-10", lobjColony.GetSurveyNo(lobjColony.ColonyID, "B2").Tables(0).Rows(0)("RSNo"))
        Assert.Equal(2, lobjColony.GetApprovedPlotDetails(lobjColony.ColonyID, "LP-1").Tables(0).Rows.Count)
        Assert.Equal("A-1", lobjColony.GetNotApprovedPlotDetails(lobjColony.ColonyID, "B1", "RS-9").Tables(0).Rows(0)("PlotName"))
        Assert.Equal("A-2", New BP_ColonyPlots().GetPlotList(lobjColony.ColonyID, psBlockNo:="B2").Tables(0).Rows(0)("PlotName"))
        ' "0" is accepted as a colony list, unlike the empty string, and returns both plots.
        Assert.Equal(2, New BP_ColonyPlots().GetListOfPlotswithColony("0").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub RateUpdateChangesOnlyTheRowOfItsLandUse()
        Dim liColony As Integer = AddColony("Green Park", 7).ColonyID
        Dim lobjRate As New BP_ColonyRateMaster With {.ColonyID = liColony, .Rate = 100}
        ' Trace: Residential 100 is inserted, then Commercial 200 is inserted, then Residential
        ' 150 updates the Residential row only. The reads give 150 and 200.
        lobjRate.MixedInsertUpdate(liColony, BP_ColonyRateMaster.enLandUse.Residencial)
        lobjRate.Rate = 200
        lobjRate.MixedInsertUpdate(liColony, BP_ColonyRateMaster.enLandUse.Commercial)
        lobjRate.Rate = 150
        lobjRate.MixedInsertUpdate(liColony, BP_ColonyRateMaster.enLandUse.Residencial)
        Assert.Equal(150.0, lobjRate.GetListOfColonyRate(liColony, BP_ColonyRateMaster.enLandUse.Residencial))
        Assert.Equal(200.0, lobjRate.GetListOfColonyRate(liColony, BP_ColonyRateMaster.enLandUse.Commercial))
    End Sub

    <Fact>
    Public Sub PlotHistoryRowLoadsEveryField()
        Dim liClerk As Integer = CInt(Run("INSERT INTO Person (Name) VALUES (@p0) RETURNING PersonId", "R. Shah"))
        Dim lobjPlot As BP_ColonyPlots = AddPlot(AddColony("Green Park", 7).ColonyID, "A-1", liClerk)
        lobjPlot.SavePlotHistory(lobjPlot.PlotID, liClerk)
        Dim lobjRead As New BP_ColonyPlots
        ' The history row's ID column is the key that GetPlotDetailsHistory loads, and it restores
        ' fields such as LPNO and BlockNo.
        lobjRead.GetPlotDetailsHistory(lobjPlot.GetPlotHistory(lobjPlot.PlotID).Tables(0).Rows(0)("ID"))
        Assert.Equal("LP-1", lobjRead.LPNO)
        Assert.Equal("B1", lobjRead.BlockNo)
    End Sub

End Class
