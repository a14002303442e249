Imports System.Collections
Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' J16: sanctioned plot, building, use, floor, unit and room data and the GIFT/global sanction figures, run through
''' the library's classes against the database stand-in.
''' </summary>
Public Class SanctionTests

    Private Const Final As clsEnums.enPlotDetails = clsEnums.enPlotDetails.Final

    Public Sub New()
        For Each lsTable As String In {"B_SanctionPlots", "B_SanctionBuildings", "B_SanctionBuildingUse", "B_SanctionFloors", "B_SanctionUnits",
                                       "B_SanctionUnitRooms", "B_SanctionPlottedArea", "B_SancUnitStruct", "B_SancUnitSerTrack",
                                       "B_GlobalSanctionData", "B_GIFTSanctionedParking", "B_GIFTSanctionedFloors", "BPTMC_PlotDetails",
                                       "B_Colony_Plots", "B_ProjectDetails", "ELLANO_TemplateProposals", "BP_Misc"}
            clsDataAccessFunctions.DeleteData("DELETE FROM " & lsTable, "TCDataSource")
        Next
    End Sub

    ''' <summary>Runs a statement whose values are the parameters @p0, @p1, ...</summary>
    Private Shared Sub Run(ByVal psSQL As String, ParamArray ByVal pobjValues() As Object)
        Dim lobjParams As New SortedList
        For liIndex As Integer = 0 To pobjValues.Length - 1
            Dim lsName As String = "@p" & liIndex
            lobjParams.Add(lsName, New DBParameter(lsName, If(TypeOf pobjValues(liIndex) Is String, DbType.String, DbType.Int32), pobjValues(liIndex)))
        Next
        clsDataAccessFunctions.UpdateData(psSQL, "TCDataSource", lobjParams)
    End Sub

    Private Shared Function AddPlot(ByVal piProposalId As Integer, Optional ByVal penCheckBy As clsEnums.enPlotDetails = Final) As B_SanctionPlots
        Dim lobjPlot As New B_SanctionPlots With {.ProposalID = piProposalId, .PlotNo = "P-1", .PlotUse = clsEnums.enPlotUse.Residential,
            .GrossPlotArea = 1000.5, .TotalParkingArea = 100, .IsCheckBy = penCheckBy, .ScrutinyDate = #3/1/2024#}
        lobjPlot.SaveSanctionPlots()
        Return lobjPlot
    End Function

    Private Shared Function AddBuilding(ByVal plPlotId As Long, ByVal psName As String, ByVal pdHeight As Double, Optional ByVal piStaircases As Integer = 1) As Long
        Dim lobjBuilding As New B_SanctionBuildings With {.PlotId = plPlotId, .Name = psName, .BuildingHeight = pdHeight, .NO_OF_Staircases = piStaircases,
            .FrontMargin = 3.5, .ReqFrontMargin = 3, .AppFrontMargin = 3, .FrontMarginRemarks = "ok"}
        Return lobjBuilding.SaveSanctionBuildings()
    End Function

    Private Shared Function AddUse(ByVal plBuildingId As Long, ByVal penUse As clsEnums.enBuildingUse, ByVal piSubUse As Integer,
                                   ByVal pdPaidPassage As Double, ByVal pdTenements As Double) As Long
        Dim lobjUse As New B_SanctionBuildingUse With {.BuildingId = plBuildingId, .BuildingUse = penUse, .BuildingSubUse = piSubUse,
            .Paid_Passage = pdPaidPassage, .No_Of_Tenements = pdTenements, .NO_OF_FLOORS = "2"}
        lobjUse.SaveSanctionBuildingUse()
        Return lobjUse.BuildingUseId
    End Function

    Private Shared Function AddFloor(ByVal plBuildingId As Long, ByVal plUseId As Long, ByVal psName As String, ByVal pdSlab As Double) As Long
        Dim lobjFloor As New B_SanctionFloors With {.BuildingId = plBuildingId, .BuildingUseId = plUseId, .FloorName = psName, .SlabArea = pdSlab,
            .FLOORBUA = pdSlab - 10, .FloorTypes = 1}
        Return lobjFloor.SaveSanctionFloors()
    End Function

    Private Shared Function AddUnit(ByVal plFloorId As Long, ByVal psUnitNo As String, ByVal piCertificateId As Integer) As Long
        Dim lobjUnit As New B_SanctionUnits With {.FloorId = plFloorId, .UnitNo = psUnitNo, .Name = "Flat " & psUnitNo, .Type = clsEnums.FlatTypeEnum.FLAT,
            .Carpet_Area = 55.25, .CertificateId = piCertificateId, .UnitDetails = "2BHK", .UnitType = clsEnums.enUnitTypes.FLAT}
        Return lobjUnit.SaveSanctionUnits()
    End Function

    ''' <summary>Proposal 501 (Final): building A (height 12, 2 staircases) with a residential use (sub-use 11, paid passage 5,
    ''' 4 tenements) holding floors G (units 1, 2 on certificate 7) and 1 (unit 3 on certificate 8), and a commercial use
    ''' (sub-use 12, paid passage 3, 2 tenements); building B (height 20) with nothing under it.</summary>
    Private Shared Function AddProposal501() As Long()
        Dim llPlot As Long = AddPlot(501).PlotID
        Dim llA As Long = AddBuilding(llPlot, "A", 12, 2)
        Dim llResi As Long = AddUse(llA, clsEnums.enBuildingUse.Residential, 11, 5, 4)
        AddUse(llA, clsEnums.enBuildingUse.Commercial, 12, 3, 2)
        Dim llGround As Long = AddFloor(llA, llResi, "G", 100)
        Dim llFirst As Long = AddFloor(llA, llResi, "1", 90)
        AddUnit(llGround, "1", 7) : AddUnit(llGround, "2", 7)
        Dim llUnit3 As Long = AddUnit(llFirst, "3", 8)
        Dim llB As Long = AddBuilding(llPlot, "B", 20)
        Return {llPlot, llA, llB, llGround, llUnit3}
    End Function

    <Fact>
    Public Sub PlotIsSavedLoadedListedCopiedAndDeleted()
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

        lobjPlot.NetPlotArea = 950 : lobjPlot.UpdatePlotData()
        lobjPlot.UpdateHardshipbyPlotId(CInt(llIds(0)), 12.5, 1)
        Dim lobjRow As DataRow = lobjPlot.GetSanctionPlotsByProposalId(501).Rows(0)
        Assert.Equal(950.0, CDbl(lobjRow("NetPlotArea")))
        Assert.Equal(12.5, CDbl(lobjRow("Hardship_Area")))
        Assert.Equal("Town planning", lobjRow("CaseDept"))
        Assert.Equal(990.0, CDbl(lobjRow("ColonyPlotArea")))
        Assert.Equal(8.0, CDbl(lobjRow("Paid_Passage")))
        Assert.Equal(190.0, CDbl(lobjRow("SlabArea")))

        Dim lobjFloors As DataTable = lobjPlot.GetAllBuildingFloors(501, Final).Tables(0)
        Assert.Equal(4, lobjFloors.Rows.Count)
        Assert.Equal("Residential", lobjFloors.Rows(0)("BuildingUse"))
        Assert.Equal(3, lobjPlot.GetPlotFloorDetails(501, Final).Tables(0).Rows.Count)
        ' The summary reads the AutoDCR plot only.
        Assert.Equal(0, lobjPlot.GetSanctionSummery(501).Rows.Count)
        lobjPlot.UpdateIscheckby(CInt(llIds(0)), clsEnums.enPlotDetails.ByAutoDCR)
        Dim lobjSummary As DataRow = lobjPlot.GetSanctionSummery(501).Rows(0)
        Assert.Equal("RES", lobjSummary("Code"))
        Assert.Equal(12.0, CDbl(lobjSummary("MaxBuildingHeight")))
        Assert.Equal(6.0, CDbl(lobjSummary("Total_No_Of_Tenements")))
        lobjPlot.UpdateIscheckby(CInt(llIds(0)), Final)

        ' The authority copy repeats the tree under a ByAuthority plot.
        lobjPlot.SaveAuhtorityData(501, llIds(0), clsEnums.enPlotDetails.ByAuthority)
        Assert.Equal(3, lobjPlot.GetPlotFloorDetails(501, clsEnums.enPlotDetails.ByAuthority).Tables(0).Rows.Count)
        Assert.Equal(B_SanctionPlots.enCheckSanctionData.All_Data_Available,
                     lobjPlot.CheckSanctionDataAvailability(501, clsEnums.enPlotDetails.ByAuthority))

        lobjPlot.DeleteplotData(501)
        Assert.Equal(B_SanctionPlots.enCheckSanctionData.None, lobjPlot.CheckSanctionDataAvailability(501, Final))
    End Sub

End Class
