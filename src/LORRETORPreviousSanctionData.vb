' Maps one ELLANO_PrevSanctionData row onto private fields and builds the SQL text that inserts,
' reads, updates and deletes that row through the shared data-access helpers imported above. A
' caller either fills the properties and calls CreatePreviousSanctionData, which stores the new id
' in PrevSanctionID, or calls GetPreviousSanctionData, which copies a stored row in through
' Ini_PreviousSanctionData. After either call, UpdatePreviousSanctionData can write changed values
' back, keyed on PrevSanctionID. DeletePreviousSanactionData removes ELLANO_SANCTIONBUILDINGFLR
' child rows before their sanction rows in one transaction. GetSanctionArea is a report query
' across proposals, with optional filters built by BuildInList and GetDateRangeFilteration.
Imports System.Text
Imports System.Collections.Generic
Imports System.Globalization
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

''' <summary>
''' Holds one row of ELLANO_PrevSanctionData, the figures of an earlier sanction for a proposal, plus
''' the methods that read and write it. The properties only store and return values and do no
''' checking.
''' </summary>
Public Class LORRETORPreviousSanctionData
#Region "Declaration"
    ''' <summary>
    ''' Key of the row. The insert does not set it; it is filled from the value AddData returns or
    ''' from a loaded row. UpdatePreviousSanctionData uses it as its only WHERE condition, so it
    ''' must hold a stored id before an update.
    ''' </summary>
    Private mlPrevSanctionID As Long
    ''' <summary>
    ''' Set to 0 by GetPreviousSanctionData when no row matches, so callers can test ProposalID
    ''' afterwards to see whether anything was loaded.
    ''' </summary>
    Private mlProposalID As Long
    ''' <summary>
    ''' Stored as given. getCurrentActive returns the highest value per proposal, and
    ''' GetPreviousSanctionData treats 0 as "no filter" rather than as a value to match.
    ''' </summary>
    Private miCurrentActive As Integer
    ''' <summary>
    ''' Both timestamps start at #1/1/1900# rather than DateTime.MinValue, so an object whose dates
    ''' are never set writes that value on insert.
    ''' </summary>
    Private mdtCreatedOn As DateTime = #1/1/1900#
    Private mdtLastModified As DateTime = #1/1/1900#
    Private mdConsideredMinAreaOfPlot As Double
    Private msBuildingStructure As String
    Private msBuildingUseGroup As String
    Private mdGrossPlotAreaMini As Double
    Private mdDeductionFromGrossPlotArea As Double
    Private mdRoadAcquisitionArea As Double
    Private mdExistingRoadArea As Double
    Private mdDPRoadArea As Double
    Private mdTransformerArea As Double
    Private mdReserveArea As Double
    Private mdNetGrossPlotArea As Double
    Private mdDeductionForNetGrossArea As Double
    Private mdProposedIntRoadArea As Double
    Private mdProposedAccessRoadArea As Double
    Private mdAmenitySpace As Double
    Private mdOpenSpaceArea As Double
    Private mdNetPlotArea As Double
    Private mdAdditionToNetPlotArea As Double
    Private mdRoadAcquisitionAreaNet As Double
    Private mdExistingRoadAreaNet As Double
    Private mdDPRoadAreaNet As Double
    Private mdTransformerAreaNet As Double
    Private mdReserveAreaNet As Double
    Private mdProposedIntRoadAreaNet As Double
    Private mdProposedAccRoadAreaNet As Double
    Private mdAmenitySpaceNet As Double
    Private mdOpenSpaceAreaNet As Double
    Private mdOtheLayoutIntArea As Double
    Private mdNetPAAdditions As Double
    Private mdPermissibleFSI As Double
    Private mdPermissibleFloorArea As Double
    Private mdProposedFloorArea As Double
    Private mdTDRArea As Double
    Private mdTotalPermissibleFloorArea As Double
    Private mdExcessBalcony As Double
    Private mdExistingFloorArea As Double
    Private mdSanctionArea As Double
    Private mdConsumedFSI As Double
    Private mdResidentailFSIArea As Double
    Private mdCommercialFSIArea As Double
    Private mdIndustrialFSIArea As Double
    Private mdSpecialUseFSIArea As Double
    Private mdExistingFSIArea As Double
    Private mdExcessBalconyFSIArea As Double
    Private mdPermissibleFSIArea As Double
    Private mdProposedFSIArea As Double
    Private msStatus As String
    Private msZoneName As String
    Private mdTotalBuildUpArea As Double
    ''' <summary>
    ''' Backs the TotalParkingArea property and the TOTALPARKING column; the three names differ, so
    ''' all three must be kept in step.
    ''' </summary>
    Private mdTotalParking As Double
    ''' <summary>
    ''' Backs the RechargingPit property and the RECHARGING_PIT column.
    ''' </summary>
    Private mdRECHARGING_PIT As Double
    Private mdRoadWidth As Double
    Private mdAveragePlotWidth As Double
    Private mdAveragePlotDepth As Double
    Private mdMeasuremap As Double
    Private mdFrontageArea As Double
    Private mdOpenParking As Double
    Private mdSetbackArea As Double
    Private mdPermCoverage As Double
    Private mdExistingCoverage As Double
    Private msPlotUseCode As String
    Private msPlotSubUseCode As String
    Private msPlotSubUse As String
    Private mdTotalConstructedArea As Double
    Private mdLengthOfBuildWall As Double
    Private mdHeightOfBuildWall As Double
#End Region

#Region "Properties"
    ''' <summary>
    ''' Holds the key that UpdatePreviousSanctionData targets; setting it by hand points a later
    ''' update at a different row.
    ''' </summary>
    Public Property PrevSanctionID() As Long
        Get
            PrevSanctionID = mlPrevSanctionID
        End Get
        Set(ByVal Value As Long)
            mlPrevSanctionID = Value
        End Set
    End Property

    ''' <summary>
    ''' On insert this is the value written to ProposalID. On update it is written back as well, so
    ''' changing it moves the row to another proposal.
    ''' </summary>
    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    ''' <summary>
    ''' CurrentActive is only read and written here; 0 gets special meaning only as the filter
    ''' argument of GetPreviousSanctionData.
    ''' </summary>
    Public Property CurrentActive() As Integer
        Get
            CurrentActive = miCurrentActive
        End Get
        Set(ByVal Value As Integer)
            miCurrentActive = Value
        End Set
    End Property

    Public Property CreatedOn() As DateTime
        Get
            CreatedOn = mdtCreatedOn
        End Get
        Set(ByVal Value As DateTime)
            mdtCreatedOn = Value
        End Set
    End Property

    Public Property LastModified() As DateTime
        Get
            LastModified = mdtLastModified
        End Get
        Set(ByVal Value As DateTime)
            mdtLastModified = Value
        End Set
    End Property

    Public Property ConsideredMinAreaOfPlot() As Double
        Get
            ConsideredMinAreaOfPlot = mdConsideredMinAreaOfPlot
        End Get
        Set(ByVal Value As [Double])
            mdConsideredMinAreaOfPlot = Value
        End Set
    End Property

    Public Property BuildingStructure() As String
        Get
            BuildingStructure = msBuildingStructure
        End Get
        Set(ByVal Value As String)
            msBuildingStructure = Value
        End Set
    End Property

    Public Property BuildingUseGroup() As String
        Get
            BuildingUseGroup = msBuildingUseGroup
        End Get
        Set(ByVal Value As String)
            msBuildingUseGroup = Value
        End Set
    End Property

    Public Property GrossPlotAreaMini() As Double
        Get
            GrossPlotAreaMini = mdGrossPlotAreaMini
        End Get
        Set(ByVal Value As Double)
            mdGrossPlotAreaMini = Value
        End Set
    End Property

    Public Property DeductionFromGrossPlotArea() As Double
        Get
            DeductionFromGrossPlotArea = mdDeductionFromGrossPlotArea
        End Get
        Set(ByVal Value As Double)
            mdDeductionFromGrossPlotArea = Value
        End Set
    End Property

    Public Property RoadAcquisitionArea() As Double
        Get
            RoadAcquisitionArea = mdRoadAcquisitionArea
        End Get
        Set(ByVal Value As Double)
            mdRoadAcquisitionArea = Value
        End Set
    End Property

    Public Property ExistingRoadArea() As Double
        Get
            ExistingRoadArea = mdExistingRoadArea
        End Get
        Set(ByVal Value As Double)
            mdExistingRoadArea = Value
        End Set
    End Property

    Public Property DPRoadArea() As Double
        Get
            DPRoadArea = mdDPRoadArea
        End Get
        Set(ByVal Value As Double)
            mdDPRoadArea = Value
        End Set
    End Property


    Public Property TransformerArea() As Double
        Get
            TransformerArea = mdTransformerArea
        End Get
        Set(ByVal Value As Double)
            mdTransformerArea = Value
        End Set
    End Property


    Public Property ReserveArea() As Double
        Get
            ReserveArea = mdReserveArea
        End Get
        Set(ByVal Value As Double)
            mdReserveArea = Value
        End Set
    End Property


    Public Property NetGrossPlotArea() As Double
        Get
            NetGrossPlotArea = mdNetGrossPlotArea
        End Get
        Set(ByVal Value As Double)
            mdNetGrossPlotArea = Value
        End Set
    End Property

    Public Property DeductionForNetGrossArea() As Double
        Get
            DeductionForNetGrossArea = mdDeductionForNetGrossArea
        End Get
        Set(ByVal Value As Double)
            mdDeductionForNetGrossArea = Value
        End Set
    End Property

    Public Property ProposedIntRoadArea() As Double
        Get
            ProposedIntRoadArea = mdProposedIntRoadArea
        End Get
        Set(ByVal Value As Double)
            mdProposedIntRoadArea = Value
        End Set
    End Property

    Public Property ProposedAccessRoadArea() As Double
        Get
            ProposedAccessRoadArea = mdProposedAccessRoadArea
        End Get
        Set(ByVal Value As Double)
            mdProposedAccessRoadArea = Value
        End Set
    End Property

    Public Property AmenitySpace() As Double
        Get
            AmenitySpace = mdAmenitySpace
        End Get
        Set(ByVal Value As Double)
            mdAmenitySpace = Value
        End Set
    End Property

    Public Property OpenSpaceArea() As Double
        Get
            OpenSpaceArea = mdOpenSpaceArea
        End Get
        Set(ByVal Value As Double)
            mdOpenSpaceArea = Value
        End Set
    End Property

    Public Property NetPlotArea() As Double
        Get
            NetPlotArea = mdNetPlotArea
        End Get
        Set(ByVal Value As Double)
            mdNetPlotArea = Value
        End Set
    End Property

    Public Property AdditionToNetPlotArea() As Double
        Get
            AdditionToNetPlotArea = mdAdditionToNetPlotArea
        End Get
        Set(ByVal Value As Double)
            mdAdditionToNetPlotArea = Value
        End Set
    End Property

    Public Property RoadAcquisitionAreaNet() As Double
        Get
            RoadAcquisitionAreaNet = mdRoadAcquisitionAreaNet
        End Get
        Set(ByVal Value As Double)
            mdRoadAcquisitionAreaNet = Value
        End Set
    End Property

    Public Property ExistingRoadAreaNet() As Double
        Get
            ExistingRoadAreaNet = mdExistingRoadAreaNet
        End Get
        Set(ByVal Value As Double)
            mdExistingRoadAreaNet = Value
        End Set
    End Property


    Public Property DPRoadAreaNet() As Double
        Get
            DPRoadAreaNet = mdDPRoadAreaNet
        End Get
        Set(ByVal Value As Double)
            mdDPRoadAreaNet = Value
        End Set
    End Property

    Public Property TransformerAreaNet() As Double
        Get
            TransformerAreaNet = mdTransformerAreaNet
        End Get
        Set(ByVal Value As Double)
            mdTransformerAreaNet = Value
        End Set
    End Property

    Public Property ReserveAreaNet() As Double
        Get
            ReserveAreaNet = mdReserveAreaNet
        End Get
        Set(ByVal Value As Double)
            mdReserveAreaNet = Value
        End Set
    End Property

    Public Property ProposedIntRoadAreaNet() As Double
        Get
            ProposedIntRoadAreaNet = mdProposedIntRoadAreaNet
        End Get
        Set(ByVal Value As Double)
            mdProposedIntRoadAreaNet = Value
        End Set
    End Property

    Public Property ProposedAccRoadAreaNet() As Double
        Get
            ProposedAccRoadAreaNet = mdProposedAccRoadAreaNet
        End Get
        Set(ByVal Value As Double)
            mdProposedAccRoadAreaNet = Value
        End Set
    End Property

    Public Property AmenitySpaceNet() As Double
        Get
            AmenitySpaceNet = mdAmenitySpaceNet
        End Get
        Set(ByVal Value As Double)
            mdAmenitySpaceNet = Value
        End Set
    End Property

    Public Property OpenSpaceAreaNet() As Double
        Get
            OpenSpaceAreaNet = mdOpenSpaceAreaNet
        End Get
        Set(ByVal Value As Double)
            mdOpenSpaceAreaNet = Value
        End Set
    End Property

    Public Property OtheLayoutIntArea() As Double
        Get
            OtheLayoutIntArea = mdOtheLayoutIntArea
        End Get
        Set(ByVal Value As Double)
            mdOtheLayoutIntArea = Value
        End Set
    End Property

    Public Property NetPAAdditions() As Double
        Get
            NetPAAdditions = mdNetPAAdditions
        End Get
        Set(ByVal Value As Double)
            mdNetPAAdditions = Value
        End Set
    End Property

    Public Property PermissibleFSI() As Double
        Get
            PermissibleFSI = mdPermissibleFSI
        End Get
        Set(ByVal Value As Double)
            mdPermissibleFSI = Value
        End Set
    End Property

    Public Property PermissibleFloorArea() As Double
        Get
            PermissibleFloorArea = mdPermissibleFloorArea
        End Get
        Set(ByVal Value As Double)
            mdPermissibleFloorArea = Value
        End Set
    End Property

    Public Property ProposedFloorArea() As Double
        Get
            ProposedFloorArea = mdProposedFloorArea
        End Get
        Set(ByVal Value As Double)
            mdProposedFloorArea = Value
        End Set
    End Property

    Public Property TDRArea() As Double
        Get
            TDRArea = mdTDRArea
        End Get
        Set(ByVal Value As Double)
            mdTDRArea = Value
        End Set
    End Property

    Public Property TotalPermissibleFloorArea() As Double
        Get
            TotalPermissibleFloorArea = mdTotalPermissibleFloorArea
        End Get
        Set(ByVal Value As Double)
            mdTotalPermissibleFloorArea = Value
        End Set
    End Property

    Public Property ExcessBalcony() As Double
        Get
            ExcessBalcony = mdExcessBalcony
        End Get
        Set(ByVal Value As Double)
            mdExcessBalcony = Value
        End Set
    End Property

    Public Property ExistingFloorArea() As Double
        Get
            ExistingFloorArea = mdExistingFloorArea
        End Get
        Set(ByVal Value As Double)
            mdExistingFloorArea = Value
        End Set
    End Property

    Public Property SanctionArea() As Double
        Get
            SanctionArea = mdSanctionArea
        End Get
        Set(ByVal Value As Double)
            mdSanctionArea = Value
        End Set
    End Property

    Public Property ConsumedFSI() As Double
        Get
            ConsumedFSI = mdConsumedFSI
        End Get
        Set(ByVal Value As Double)
            mdConsumedFSI = Value
        End Set
    End Property

    Public Property ResidentailFSIArea() As Double
        Get
            ResidentailFSIArea = mdResidentailFSIArea
        End Get
        Set(ByVal Value As Double)
            mdResidentailFSIArea = Value
        End Set
    End Property


    Public Property CommercialFSIArea() As Double
        Get
            CommercialFSIArea = mdCommercialFSIArea
        End Get
        Set(ByVal Value As Double)
            mdCommercialFSIArea = Value
        End Set
    End Property

    Public Property IndustrialFSIArea() As Double
        Get
            IndustrialFSIArea = mdIndustrialFSIArea
        End Get
        Set(ByVal Value As Double)
            mdIndustrialFSIArea = Value
        End Set
    End Property

    Public Property SpecialUseFSIArea() As Double
        Get
            SpecialUseFSIArea = mdSpecialUseFSIArea
        End Get
        Set(ByVal Value As Double)
            mdSpecialUseFSIArea = Value
        End Set
    End Property

    Public Property ExistingFSIArea() As Double
        Get
            ExistingFSIArea = mdExistingFSIArea
        End Get
        Set(ByVal Value As Double)
            mdExistingFSIArea = Value
        End Set
    End Property

    Public Property ExcessBalconyFSIArea() As Double
        Get
            ExcessBalconyFSIArea = mdExcessBalconyFSIArea
        End Get
        Set(ByVal Value As Double)
            mdExcessBalconyFSIArea = Value
        End Set
    End Property

    Public Property PermissibleFSIArea() As Double
        Get
            PermissibleFSIArea = mdPermissibleFSIArea
        End Get
        Set(ByVal Value As Double)
            mdPermissibleFSIArea = Value
        End Set
    End Property

    Public Property ProposedFSIArea() As Double
        Get
            ProposedFSIArea = mdProposedFSIArea
        End Get
        Set(ByVal Value As Double)
            mdProposedFSIArea = Value
        End Set
    End Property

    Public Property Status() As String
        Get
            Status = msStatus
        End Get
        Set(ByVal Value As String)
            msStatus = Value
        End Set
    End Property

    Public Property ZoneName() As String
        Get
            ZoneName = msZoneName
        End Get
        Set(ByVal Value As String)
            msZoneName = Value
        End Set
    End Property

    Public Property TotalBuildUpArea() As Double
        Get
            TotalBuildUpArea = mdTotalBuildUpArea
        End Get
        Set(ByVal Value As Double)
            mdTotalBuildUpArea = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes mdTotalParking under a different name; the SQL uses the column TOTALPARKING.
    ''' </summary>
    Public Property TotalParkingArea() As Double
        Get
            TotalParkingArea = mdTotalParking
        End Get
        Set(ByVal Value As Double)
            mdTotalParking = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes mdRECHARGING_PIT; the SQL uses the column RECHARGING_PIT.
    ''' </summary>
    Public Property RechargingPit() As Double
        Get
            RechargingPit = mdRECHARGING_PIT
        End Get
        Set(ByVal Value As Double)
            mdRECHARGING_PIT = Value
        End Set
    End Property

    Public Property RoadWidth() As Double
        Get
            RoadWidth = mdRoadWidth
        End Get
        Set(ByVal Value As Double)
            mdRoadWidth = Value
        End Set
    End Property

    Public Property AveragePlotWidth() As Double
        Get
            AveragePlotWidth = mdAveragePlotWidth
        End Get
        Set(ByVal Value As Double)
            mdAveragePlotWidth = Value
        End Set
    End Property

    Public Property AveragePlotDepth() As Double
        Get
            AveragePlotDepth = mdAveragePlotDepth
        End Get
        Set(ByVal Value As Double)
            mdAveragePlotDepth = Value
        End Set
    End Property

    Public Property Measuremap() As Double
        Get
            Measuremap = mdMeasuremap
        End Get
        Set(ByVal Value As Double)
            mdMeasuremap = Value
        End Set
    End Property

    Public Property FrontageArea() As Double
        Get
            FrontageArea = mdFrontageArea
        End Get
        Set(ByVal Value As Double)
            mdFrontageArea = Value
        End Set
    End Property

    Public Property OpenParking() As Double
        Get
            OpenParking = mdOpenParking
        End Get
        Set(ByVal Value As Double)
            mdOpenParking = Value
        End Set
    End Property

    Public Property SetbackArea() As Double
        Get
            SetbackArea = mdSetbackArea
        End Get
        Set(ByVal Value As Double)
            mdSetbackArea = Value
        End Set
    End Property

    Public Property PermCoverage() As Double
        Get
            PermCoverage = mdPermCoverage
        End Get
        Set(ByVal Value As Double)
            mdPermCoverage = Value
        End Set
    End Property

    Public Property ExistingCoverage() As Double
        Get
            ExistingCoverage = mdExistingCoverage
        End Get
        Set(ByVal Value As Double)
            mdExistingCoverage = Value
        End Set
    End Property

    Public Property PlotUseCode() As String
        Get
            PlotUseCode = msPlotUseCode
        End Get
        Set(ByVal Value As String)
            msPlotUseCode = Value
        End Set
    End Property


    Public Property PlotSubUseCode() As String
        Get
            PlotSubUseCode = msPlotSubUseCode
        End Get
        Set(ByVal Value As String)
            msPlotSubUseCode = Value
        End Set
    End Property
    Public Property PlotSubUse() As String
        Get
            PlotSubUse = msPlotSubUse
        End Get
        Set(ByVal Value As String)
            msPlotSubUse = Value
        End Set
    End Property

    Public Property TotalConstructedArea() As Double
        Get
            TotalConstructedArea = mdTotalConstructedArea
        End Get
        Set(ByVal Value As Double)
            mdTotalConstructedArea = Value
        End Set
    End Property

    Public Property LengthOfBuildWall() As Double
        Get
            LengthOfBuildWall = mdLengthOfBuildWall
        End Get
        Set(ByVal Value As Double)
            mdLengthOfBuildWall = Value
        End Set
    End Property

    Public Property HeightOfBuildWall() As Double
        Get
            HeightOfBuildWall = mdHeightOfBuildWall
        End Get
        Set(ByVal Value As Double)
            mdHeightOfBuildWall = Value
        End Set
    End Property
#End Region

#Region "AddNewPreviousSactionHeader"

    ''' <summary>
    ''' Inserts the current field values as one new ELLANO_PrevSanctionData row inside its own
    ''' transaction. Returns the new PrevSanctionID, or -1 on failure.
    ''' </summary>
    Public Function CreatePreviousSanctionData() As [Object]
        ' Flag returned by BeginTrans and handed back to CommitTrans or RollBackTrans, so both end
        ' the same transaction this call began.
        Dim mbTransOpen As Boolean
        Dim msbSQL As New StringBuilder
        Try
            ' The transaction is opened before the SQL is built, so any failure from here on
            ' reaches the rollback in the Catch block.
            mbTransOpen = BeginTrans()
            ' The column list and the value list are matched by position, not by name, so a column
            ' added or moved in one list must be added or moved at the same place in the other.
            ' Strings and dates pass through GetQuote. Numbers are appended as text directly.
            ' PrevSanctionID is absent from both lists because its value comes back from AddData.
            msbSQL.Append("Insert Into ELLANO_PrevSanctionData ") _
.Append(" (ProposalID, CurrentActive, CreatedOn,  LastModified, ") _
.Append(" ConsideredMinAreaOfPlot, BuildingStructure,  BuildingUseGroup,  ") _
.Append(" GrossPlotAreaMini, DeductionFromGrossPlotArea, RoadAcquisitionArea,  ") _
.Append(" ExistingRoadArea, DPRoadArea, TransformerArea,  ReserveArea,  ") _
.Append(" NetGrossPlotArea, DeductionForNetGrossArea, ProposedIntRoadArea,  ") _
.Append(" ProposedAccessRoadArea, AmenitySpace, OpenSpaceArea,  ") _
.Append(" NetPlotArea, AdditionToNetPlotArea, RoadAcquisitionAreaNet, ExistingRoadAreaNet,  ") _
.Append(" DPRoadAreaNet, TransformerAreaNet, ReserveAreaNet, ProposedIntRoadAreaNet,  ") _
.Append(" ProposedAccRoadAreaNet, AmenitySpaceNet, OpenSpaceAreaNet,  ") _
.Append(" OtheLayoutIntArea, NetPAAdditions, PermissibleFSI, PermissibleFloorArea,  ") _
.Append(" TDRArea, TotalPermissibleFloorArea, ProposedFloorArea, ExcessBalcony,  ") _
.Append(" ExistingFloorArea, SanctionArea, ConsumedFSI, ResidentailFSIArea,  ") _
.Append(" CommercialFSIArea, IndustrialFSIArea, SpecialUseFSIArea, ExistingFSIArea,  ") _
.Append(" ExcessBalconyFSIArea, PermissibleFSIArea, ProposedFSIArea, Status, ZoneName, ") _
.Append(" TotalBuildUpArea,TOTALPARKING,RECHARGING_PIT , RoadWidth,AveragePlotWidth, ") _
.Append(" AveragePlotDepth, Measuremap, FrontageArea, OpenParking, SetbackArea, PermCoverage, ExistingCoverage, ") _
.Append(" PlotUseCode, PlotSubUseCode, PlotSubUse, TotalConstructedArea, LengthOfBuildWall, HeightOfBuildWall ) ") _
.Append(" Values (").Append(mlProposalID).Append(",").Append(miCurrentActive).Append(",") _
.Append(GetQuote(mdtCreatedOn)).Append(",").Append(GetQuote(mdtLastModified)).Append(",") _
.Append(mdConsideredMinAreaOfPlot).Append(",").Append(GetQuote(msBuildingStructure)).Append(",") _
.Append(GetQuote(msBuildingUseGroup)).Append(",").Append(mdGrossPlotAreaMini).Append(",") _
.Append(mdDeductionFromGrossPlotArea).Append(",").Append(mdRoadAcquisitionArea).Append(",") _
.Append(mdExistingRoadArea).Append(",").Append(mdDPRoadArea).Append(",") _
.Append(mdTransformerArea).Append(",").Append(mdReserveArea).Append(",") _
.Append(mdNetGrossPlotArea).Append(",").Append(mdDeductionForNetGrossArea).Append(",") _
.Append(mdProposedIntRoadArea).Append(",").Append(mdProposedAccessRoadArea).Append(",") _
.Append(mdAmenitySpace).Append(",").Append(mdOpenSpaceArea).Append(",") _
.Append(mdNetPlotArea).Append(",").Append(mdAdditionToNetPlotArea).Append(",") _
.Append(mdRoadAcquisitionAreaNet).Append(",").Append(mdExistingRoadAreaNet).Append(",") _
.Append(mdDPRoadAreaNet).Append(",").Append(mdTransformerAreaNet).Append(",") _
.Append(mdReserveAreaNet).Append(",").Append(mdProposedIntRoadAreaNet).Append(",") _
.Append(mdProposedAccRoadAreaNet).Append(",").Append(mdAmenitySpaceNet).Append(",") _
.Append(mdOpenSpaceAreaNet).Append(",").Append(mdOtheLayoutIntArea).Append(",") _
.Append(mdNetPAAdditions).Append(",").Append(mdPermissibleFSI).Append(",") _
.Append(mdPermissibleFloorArea).Append(",").Append(mdTDRArea).Append(",") _
.Append(mdTotalPermissibleFloorArea).Append(",").Append(mdProposedFloorArea).Append(",") _
.Append(mdExcessBalcony).Append(",").Append(mdExistingFloorArea).Append(",") _
.Append(mdSanctionArea).Append(",").Append(mdConsumedFSI).Append(",") _
.Append(mdResidentailFSIArea).Append(",").Append(mdCommercialFSIArea).Append(",") _
.Append(mdIndustrialFSIArea).Append(",").Append(mdSpecialUseFSIArea).Append(",") _
.Append(mdExistingFSIArea).Append(",").Append(mdExcessBalconyFSIArea).Append(",") _
.Append(mdPermissibleFSIArea).Append(",").Append(mdProposedFSIArea).Append(",") _
.Append(GetQuote(msStatus)).Append(",").Append(GetQuote(msZoneName)).Append(", ") _
.Append(mdTotalBuildUpArea).Append(", ") _
.Append(mdTotalParking).Append(", ").Append(mdRECHARGING_PIT).Append(", ") _
.Append(mdRoadWidth).Append(",").Append(mdAveragePlotWidth).Append(",") _
.Append(mdAveragePlotDepth).Append(",").Append(mdMeasuremap).Append(",") _
.Append(mdFrontageArea).Append(",").Append(mdOpenParking).Append(",") _
.Append(mdSetbackArea).Append(",").Append(mdPermCoverage).Append(",") _
.Append(mdExistingCoverage) _
.Append(",").Append(GetQuote(msPlotUseCode)).Append(",").Append(GetQuote(msPlotSubUseCode)).Append(",") _
.Append(GetQuote(msPlotSubUse)).Append(",").Append(mdTotalConstructedArea).Append(",") _
.Append(mdLengthOfBuildWall).Append(",").Append(mdHeightOfBuildWall).Append(")")

            ' Storing the returned id in the field lets this same object call
            ' UpdatePreviousSanctionData next without a reload.
            mlPrevSanctionID = AddData(msbSQL.ToString(), "ELLANO_PrevSanctionData")
            ' Commit happens only after AddData has returned. Any exception before this point
            ' skips it and goes to the rollback.
            CommitTrans(mbTransOpen)
            Return mlPrevSanctionID
        Catch ex As Exception
            ' The error is logged and not rethrown, so callers learn of failure only through the
            ' -1 return value.
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "LORRETORPreviousSanctionData", "CreatePreviousSanctionData", ex.Message)
            ' Rolls back whatever AddData did within this transaction before -1 is returned.
            RollBackTrans(mbTransOpen)
            Return -1
        Finally
            msbSQL = Nothing
        End Try
    End Function

#End Region

#Region "GetPreviousSanctionData"

    ''' <summary>
    ''' Loads the first matching row for the proposal into this object's fields. piCurrentActive
    ''' narrows the match to one CurrentActive value, and its default 0 leaves every row of the
    ''' proposal eligible. When nothing matches, only ProposalID is reset to 0 and the other fields
    ''' keep their earlier values. Failures are logged and rethrown.
    ''' </summary>
    Public Function GetPreviousSanctionData(ByVal plProposalID As Long, Optional ByVal piCurrentActive As Integer = 0) As [Object]
        Dim dsPropsalDetails As DataSet
        Dim msbSQL As New StringBuilder
        Try
            msbSQL.Append(" Select  ").Append(" ProposalID, PrevSanctionID, CurrentActive, CreatedOn,  LastModified, ") _
                       .Append(" ConsideredMinAreaOfPlot, BuildingStructure,  BuildingUseGroup,  ") _
                       .Append(" GrossPlotAreaMini, DeductionFromGrossPlotArea, RoadAcquisitionArea,  ") _
                       .Append(" ExistingRoadArea, DPRoadArea, TransformerArea,  ReserveArea,  ") _
                       .Append(" NetGrossPlotArea, DeductionForNetGrossArea, ProposedIntRoadArea,  ") _
                       .Append(" ProposedAccessRoadArea, AmenitySpace, OpenSpaceArea,  ") _
                       .Append(" NetPlotArea, AdditionToNetPlotArea, RoadAcquisitionAreaNet, ExistingRoadAreaNet,  ") _
                       .Append(" DPRoadAreaNet, TransformerAreaNet, ReserveAreaNet, ProposedIntRoadAreaNet,  ") _
                       .Append(" ProposedAccRoadAreaNet, AmenitySpaceNet, OpenSpaceAreaNet,  ") _
                       .Append(" OtheLayoutIntArea, NetPAAdditions, PermissibleFSI, PermissibleFloorArea,  ") _
                       .Append(" TDRArea, TotalPermissibleFloorArea, ProposedFloorArea, ExcessBalcony,  ") _
                       .Append(" ExistingFloorArea, SanctionArea, ConsumedFSI, ResidentailFSIArea,  ") _
                       .Append(" CommercialFSIArea, IndustrialFSIArea, SpecialUseFSIArea, ExistingFSIArea,  ") _
                       .Append(" ExcessBalconyFSIArea, PermissibleFSIArea, ProposedFSIArea, Status, ZoneName, ") _
                       .Append(" TotalBuildUpArea,TOTALPARKING,RECHARGING_PIT, RoadWidth,AveragePlotWidth, ") _
                       .Append(" AveragePlotDepth, Measuremap, FrontageArea, OpenParking, SetbackArea, PermCoverage, ExistingCoverage, ") _
                       .Append(" PlotUseCode, PlotSubUseCode, PlotSubUse, TotalConstructedArea, LengthOfBuildWall, HeightOfBuildWall ") _
                       .Append(" From ELLANO_PrevSanctionData ")
            ' The selected column names must match the names Ini_PreviousSanctionData reads, or
            ' that method fails on a missing column.
            msbSQL.Append(" where ProposalID = ").Append(plProposalID)
            'CurrentActive = 0 sends all prev sanctions

            If piCurrentActive <> 0 Then
                ' With, for example, plProposalID 12 and piCurrentActive 3, the WHERE clause
                ' becomes "ProposalID = 12 AND CurrentActive = 3". With piCurrentActive 0 it stays
                ' "ProposalID = 12".
                msbSQL.Append(" AND  CurrentActive = ").Append(piCurrentActive)
            End If
            ' The SELECT carries no ORDER BY. When several rows match, which one comes first is
            ' left to the database.
            dsPropsalDetails = GetData(msbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            ' Only the first row of the first table is used, even when the query returns more.
            If dsPropsalDetails.Tables(0).Rows.Count <> 0 Then
                ' Copies the row through the property setters. From then on PrevSanctionID
                ' identifies the row for later updates.
                Ini_PreviousSanctionData(dsPropsalDetails.Tables(0).Rows(0))
            Else
                ' Only the proposal id is cleared. Any values loaded before stay in place, so
                ' ProposalID = 0 is the signal to check.
                mlProposalID = 0
            End If

        Catch ex As Exception
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "LORRETORPreviousSanctionData", "GetPreviousSanctionData", ex.Message)
            Throw
        Finally
            ' The DataSet can be disposed here because all needed values were already copied into
            ' fields by Ini_PreviousSanctionData.
            If dsPropsalDetails IsNot Nothing Then dsPropsalDetails.Dispose()
            dsPropsalDetails = Nothing
            msbSQL = Nothing
        End Try
    End Function
#End Region

#Region "Ini_PreviousSanctionData"
    ''' <summary>
    ''' Copies every column of a row produced by the GetPreviousSanctionData SELECT into the
    ''' matching property. Each value goes through CLng, CInt, CDate, CDbl or CStr. A NULL in any
    ''' column reaches the conversion as DBNull.Value and makes it throw, so the row must be fully
    ''' populated. It is Friend, so other code in the same assembly can fill an object from a row it
    ''' fetched itself, as long as the same column names are present.
    ''' </summary>
    Friend Sub Ini_PreviousSanctionData(ByVal pyDataRow As DataRow)
        ' PrevSanctionID is copied first; it is the key UpdatePreviousSanctionData later relies
        ' on.
        PrevSanctionID = CLng(pyDataRow("PrevSanctionID"))
        ProposalID = CLng(pyDataRow("ProposalID"))
        CurrentActive = CInt(pyDataRow("CurrentActive"))
        ' CreatedOn is loaded here but never written by UpdatePreviousSanctionData, so the stored
        ' creation time survives updates.
        CreatedOn = CDate((pyDataRow("CreatedOn")))
        LastModified = CDate((pyDataRow("LastModified")))
        ConsideredMinAreaOfPlot = CDbl((pyDataRow("ConsideredMinAreaOfPlot")))
        ' CStr on a DBNull value throws rather than returning an empty string, so text columns
        ' must also be non-NULL.
        BuildingStructure = CStr((pyDataRow("BuildingStructure")))
        BuildingUseGroup = CStr(pyDataRow("BuildingUseGroup"))
        GrossPlotAreaMini = CDbl(pyDataRow("GrossPlotAreaMini"))
        DeductionFromGrossPlotArea = CDbl(pyDataRow("DeductionFromGrossPlotArea"))
        RoadAcquisitionArea = CDbl(pyDataRow("RoadAcquisitionArea"))
        ExistingRoadArea = CDbl(pyDataRow("ExistingRoadArea"))
        DPRoadArea = CDbl(pyDataRow("DPRoadArea"))
        TransformerArea = CDbl(pyDataRow("TransformerArea"))
        ReserveArea = CDbl(pyDataRow("ReserveArea"))
        NetGrossPlotArea = CDbl(pyDataRow("NetGrossPlotArea"))
        DeductionForNetGrossArea = CDbl(pyDataRow("DeductionForNetGrossArea"))
        ProposedIntRoadArea = CDbl(pyDataRow("ProposedIntRoadArea"))
        ProposedAccessRoadArea = CDbl(pyDataRow("ProposedAccessRoadArea"))
        AmenitySpace = CDbl(pyDataRow("AmenitySpace"))
        OpenSpaceArea = CDbl(pyDataRow("OpenSpaceArea"))
        NetPlotArea = CDbl(pyDataRow("NetPlotArea"))
        AdditionToNetPlotArea = CDbl(pyDataRow("AdditionToNetPlotArea"))
        RoadAcquisitionAreaNet = CDbl(pyDataRow("RoadAcquisitionAreaNet"))
        ExistingRoadAreaNet = CDbl(pyDataRow("ExistingRoadAreaNet"))
        DPRoadAreaNet = CDbl(pyDataRow("DPRoadAreaNet"))
        TransformerAreaNet = CDbl(pyDataRow("TransformerAreaNet"))
        ReserveAreaNet = CDbl(pyDataRow("ReserveAreaNet"))
        ProposedIntRoadAreaNet = CDbl(pyDataRow("ProposedIntRoadAreaNet"))
        ProposedAccRoadAreaNet = CDbl(pyDataRow("ProposedAccRoadAreaNet"))
        AmenitySpaceNet = CDbl(pyDataRow("AmenitySpaceNet"))
        OpenSpaceAreaNet = CDbl(pyDataRow("OpenSpaceAreaNet"))
        OtheLayoutIntArea = CDbl(pyDataRow("OtheLayoutIntArea"))
        NetPAAdditions = CDbl(pyDataRow("NetPAAdditions"))
        PermissibleFSI = CDbl(pyDataRow("PermissibleFSI"))
        PermissibleFloorArea = CDbl(pyDataRow("PermissibleFloorArea"))
        ProposedFloorArea = CDbl(pyDataRow("ProposedFloorArea"))
        TDRArea = CDbl(pyDataRow("TDRArea"))
        TotalPermissibleFloorArea = CDbl(pyDataRow("TotalPermissibleFloorArea"))
        ExcessBalcony = CDbl(pyDataRow("ExcessBalcony"))
        ExistingFloorArea = CDbl(pyDataRow("ExistingFloorArea"))
        SanctionArea = CDbl(pyDataRow("SanctionArea"))
        ConsumedFSI = CDbl(pyDataRow("ConsumedFSI"))
        ResidentailFSIArea = CDbl(pyDataRow("ResidentailFSIArea"))
        CommercialFSIArea = CDbl(pyDataRow("CommercialFSIArea"))
        IndustrialFSIArea = CDbl(pyDataRow("IndustrialFSIArea"))
        SpecialUseFSIArea = CDbl(pyDataRow("SpecialUseFSIArea"))
        ExistingFSIArea = CDbl(pyDataRow("ExistingFSIArea"))
        ExcessBalconyFSIArea = CDbl(pyDataRow("ExcessBalconyFSIArea"))
        PermissibleFSIArea = CDbl(pyDataRow("PermissibleFSIArea"))
        ProposedFSIArea = CDbl(pyDataRow("ProposedFSIArea"))
        Status = CStr(pyDataRow("Status"))
        ZoneName = CStr(pyDataRow("ZoneName"))
        TotalBuildUpArea = CDbl(pyDataRow("TotalBuildUpArea"))
        ' The column is TOTALPARKING while the property is TotalParkingArea; this line is where
        ' the two names meet on read.
        TotalParkingArea = CDbl(pyDataRow("TOTALPARKING"))
        RechargingPit = CDbl(pyDataRow("RECHARGING_PIT"))
        RoadWidth = CDbl(pyDataRow("RoadWidth"))
        AveragePlotWidth = CDbl(pyDataRow("AveragePlotWidth"))
        AveragePlotDepth = CDbl(pyDataRow("AveragePlotDepth"))
        Measuremap = CDbl(pyDataRow("Measuremap"))
        FrontageArea = CDbl(pyDataRow("FrontageArea"))
        OpenParking = CDbl(pyDataRow("OpenParking"))
        SetbackArea = CDbl(pyDataRow("SetbackArea"))
        PermCoverage = CDbl(pyDataRow("PermCoverage"))
        ExistingCoverage = CDbl(pyDataRow("ExistingCoverage"))
        ' The three plot-use text columns are read in the same order the SELECT lists them.
        PlotUseCode = CStr(pyDataRow("PlotUseCode"))
        PlotSubUseCode = CStr(pyDataRow("PlotSubUseCode"))
        PlotSubUse = CStr(pyDataRow("PlotSubUse"))
        TotalConstructedArea = CDbl(pyDataRow("TotalConstructedArea"))
        LengthOfBuildWall = CDbl(pyDataRow("LengthOfBuildWall"))
        HeightOfBuildWall = CDbl(pyDataRow("HeightOfBuildWall"))
    End Sub
#End Region


#Region "UpdatePreviousSanctionData"
    ''' <summary>
    ''' Writes every field except PrevSanctionID and CreatedOn back to the row whose key is in
    ''' PrevSanctionID, so the object should first come from GetPreviousSanctionData or
    ''' CreatePreviousSanctionData. Unlike the insert, the SET clauses name their columns, so their
    ''' order does not matter. AveragePlotDepth comes last only because it carries no trailing
    ''' comma. No transaction is opened here.
    ''' </summary>
    Public Function UpdatePreviousSanctionData() As [Object]
        Dim msbSQL As New StringBuilder
        Try
            ' Values are read through the properties, which return the backing fields unchanged.
            ' The last three area columns read the fields directly, with the same result.
            msbSQL.Append(" UPDate ELLANO_PrevSanctionData set  ").Append(" ProposalID =  ").Append(ProposalID).Append(",") _
            .Append(" CurrentActive =  ").Append(CurrentActive).Append(",") _
            .Append(" LastModified =  ").Append(GetQuote(LastModified, False)).Append(",") _
            .Append(" ConsideredMinAreaOfPlot =  ").Append(ConsideredMinAreaOfPlot).Append(",") _
            .Append(" BuildingStructure =  ").Append(GetQuote(BuildingStructure, False)).Append(",") _
            .Append(" BuildingUseGroup =  ").Append(GetQuote(BuildingUseGroup, False)).Append(",") _
            .Append(" GrossPlotAreaMini =  ").Append(GrossPlotAreaMini).Append(",") _
            .Append(" DeductionFromGrossPlotArea =  ").Append(DeductionFromGrossPlotArea).Append(",") _
            .Append(" RoadAcquisitionArea =  ").Append(RoadAcquisitionArea).Append(",") _
            .Append(" ExistingRoadArea =  ").Append(ExistingRoadArea).Append(",") _
            .Append(" DPRoadArea =  ").Append(DPRoadArea).Append(",") _
            .Append(" TransformerArea =  ").Append(TransformerArea).Append(",") _
            .Append(" ReserveArea =  ").Append(ReserveArea).Append(",") _
            .Append(" NetGrossPlotArea =  ").Append(NetGrossPlotArea).Append(",") _
            .Append(" DeductionForNetGrossArea =  ").Append(DeductionForNetGrossArea).Append(",") _
            .Append(" ProposedIntRoadArea =  ").Append(ProposedIntRoadArea).Append(",") _
            .Append(" ProposedAccessRoadArea =  ").Append(ProposedAccessRoadArea).Append(",") _
            .Append(" AmenitySpace =  ").Append(AmenitySpace).Append(",") _
            .Append(" OpenSpaceArea =  ").Append(OpenSpaceArea).Append(",") _
            .Append(" NetPlotArea =  ").Append(NetPlotArea).Append(",") _
            .Append(" AdditionToNetPlotArea =  ").Append(AdditionToNetPlotArea).Append(",") _
            .Append(" RoadAcquisitionAreaNet =  ").Append(RoadAcquisitionAreaNet).Append(",") _
            .Append(" ExistingRoadAreaNet =  ").Append(ExistingRoadAreaNet).Append(",") _
            .Append(" DPRoadAreaNet =  ").Append(DPRoadAreaNet).Append(",") _
            .Append(" TransformerAreaNet =  ").Append(TransformerAreaNet).Append(",") _
            .Append(" ReserveAreaNet =  ").Append(ReserveAreaNet).Append(",") _
            .Append(" ProposedIntRoadAreaNet =  ").Append(ProposedIntRoadAreaNet).Append(",") _
            .Append(" ProposedAccRoadAreaNet =  ").Append(ProposedAccRoadAreaNet).Append(",") _
            .Append(" AmenitySpaceNet =  ").Append(AmenitySpaceNet).Append(",") _
            .Append(" OpenSpaceAreaNet =  ").Append(OpenSpaceAreaNet).Append(",") _
            .Append(" OtheLayoutIntArea =  ").Append(OtheLayoutIntArea).Append(",") _
            .Append(" NetPAAdditions =  ").Append(NetPAAdditions).Append(",") _
            .Append(" PermissibleFSI =  ").Append(PermissibleFSI).Append(",") _
            .Append(" PermissibleFloorArea =  ").Append(PermissibleFloorArea).Append(",") _
            .Append(" ProposedFloorArea =  ").Append(ProposedFloorArea).Append(",") _
            .Append(" TDRArea =  ").Append(TDRArea).Append(",") _
            .Append(" TotalPermissibleFloorArea =  ").Append(TotalPermissibleFloorArea).Append(",") _
            .Append(" ExcessBalcony =  ").Append(ExcessBalcony).Append(",") _
            .Append(" ExistingFloorArea =  ").Append(ExistingFloorArea).Append(",") _
            .Append(" SanctionArea =  ").Append(SanctionArea).Append(",") _
            .Append(" ConsumedFSI =  ").Append(ConsumedFSI).Append(",") _
            .Append(" ResidentailFSIArea =  ").Append(ResidentailFSIArea).Append(",") _
            .Append(" CommercialFSIArea =  ").Append(CommercialFSIArea).Append(",") _
            .Append(" IndustrialFSIArea =  ").Append(IndustrialFSIArea).Append(",") _
            .Append(" SpecialUseFSIArea =  ").Append(SpecialUseFSIArea).Append(",") _
            .Append(" ExistingFSIArea =  ").Append(ExistingFSIArea).Append(",") _
            .Append(" ExcessBalconyFSIArea =  ").Append(ExcessBalconyFSIArea).Append(",") _
            .Append(" PermissibleFSIArea =  ").Append(PermissibleFSIArea).Append(",") _
            .Append(" ProposedFSIArea =  ").Append(ProposedFSIArea).Append(",") _
            .Append(" Status =  ").Append(GetQuote(Status, False)).Append(", ") _
            .Append(" ZoneName =  ").Append(GetQuote(ZoneName, False)).Append(", ") _
            .Append(" TotalBuildUpArea = ").Append(TotalBuildUpArea).Append(", ") _
             .Append(" TOTALPARKING = ").Append(TotalParkingArea).Append(", ") _
             .Append(" RECHARGING_PIT = ").Append(RechargingPit).Append(", ") _
            .Append(" RoadWidth = ").Append(RoadWidth).Append(", ") _
            .Append(" AveragePlotWidth = ").Append(AveragePlotWidth).Append(", ") _
            .Append(" Measuremap = ").Append(Measuremap).Append(", ") _
            .Append(" FrontageArea = ").Append(FrontageArea).Append(", ") _
            .Append(" OpenParking = ").Append(OpenParking).Append(", ") _
            .Append(" SetbackArea = ").Append(SetbackArea).Append(", ") _
            .Append(" PermCoverage = ").Append(PermCoverage).Append(", ") _
            .Append(" ExistingCoverage = ").Append(ExistingCoverage).Append(", ") _
            .Append(" PlotUseCode = ").Append(GetQuote(PlotUseCode, False)).Append(", ") _
            .Append(" PlotSubUseCode = ").Append(GetQuote(PlotSubUseCode, False)).Append(", ") _
            .Append(" PlotSubUse = ").Append(GetQuote(PlotSubUse, False)).Append(", ") _
            .Append(" TotalConstructedArea = ").Append(mdTotalConstructedArea).Append(", ") _
            .Append(" LengthOfBuildWall = ").Append(mdLengthOfBuildWall).Append(", ") _
            .Append(" HeightOfBuildWall = ").Append(mdHeightOfBuildWall).Append(", ") _
            .Append(" AveragePlotDepth = ").Append(AveragePlotDepth)


            ' The key is the only filter. If PrevSanctionID still holds its default 0, the
            ' statement targets a row with id 0.
            msbSQL.Append(" where PrevSanctionID = ").Append(PrevSanctionID)

            ' UpdateData runs the statement against the "TCDataSource" source, the same name
            ' GetPreviousSanctionData reads from.
            UpdateData(msbSQL.ToString(), "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "LORRETORPreviousSanctionData", "UpdatePreviousSanctionData", ex.Message)
            ' Unlike the create method, a failure here is logged and then passed on to
            ' the caller.
            Throw ex
        Finally
            msbSQL = Nothing
        End Try
    End Function
#End Region


#Region "DeletePreviousSanactionData"
    ''' <summary>
    ''' Deletes one sanction of a proposal, or all of them, together with their
    ''' ELLANO_SANCTIONBUILDINGFLR rows, inside one transaction. plPrevSanctionID picks the mode:
    ''' any value above 0 selects that one sanction, while the default -1, 0 or any negative value
    ''' removes every sanction of the proposal. Each statement goes to DeleteData separately.
    ''' </summary>
    Public Function DeletePreviousSanactionData(ByVal plProposalID As Long, Optional ByVal plPrevSanctionID As Long = -1) As [Object]
        Dim msbSQLSanctionData As New StringBuilder
        Dim msbSQL As New StringBuilder
        Dim mbTransOpen As Boolean
        Try
            mbTransOpen = BeginTrans()
            ' For example, plProposalID 12 with plPrevSanctionID 40 removes only sanction 40,
            ' while plPrevSanctionID 0 removes all of proposal 12's sanctions.
            If plPrevSanctionID > 0 Then
                ' Floor rows are removed before their sanction row, so no
                ' ELLANO_SANCTIONBUILDINGFLR row is left pointing at a PrevSanctionID that no
                ' longer exists.
                msbSQLSanctionData.Append("Delete from ELLANO_SANCTIONBUILDINGFLR where PrevSanctionID = ") _
                .Append(plPrevSanctionID).Append(";")
                DeleteData(msbSQLSanctionData.ToString())

                ' The sanction row must match both ids, so a PrevSanctionID belonging to another
                ' proposal leaves ELLANO_PrevSanctionData untouched.
                msbSQL.Append("Delete from ELLANO_PrevSanctionData where ProposalID = ").Append(plProposalID) _
                .Append(" AND PrevSanctionID = ").Append(plPrevSanctionID).Append(";")
                DeleteData(msbSQL.ToString())
            Else
                ' All sanctions of the proposal are selected through ELLANO_PrevSanctionData. The
                ' subquery must run while those parent rows still exist, so this delete has to
                ' come before the one on ELLANO_PrevSanctionData below. If the order were swapped,
                ' it would find no ids and the floor rows would stay.
                msbSQLSanctionData.Append("Delete from ELLANO_SANCTIONBUILDINGFLR Where PrevSanctionID IN ") _
                .Append("( Select PrevSanctionID From  ELLANO_PrevSanctionData Where ProposalID = ").Append(plProposalID).Append(");")
                DeleteData(msbSQLSanctionData.ToString())
                msbSQL.Append("Delete from ELLANO_PrevSanctionData where ProposalID = ").Append(plProposalID).Append(";")
                DeleteData(msbSQL.ToString())
            End If

            ' Commits only after both deletes have run, so the child and parent rows are removed
            ' together or not at all.
            CommitTrans(mbTransOpen)
        Catch ex As Exception
            ' The method name is logged as "Delete" rather than the full method name.
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "LORRETORPreviousSanctionData", "Delete", ex.Message)
            ' A failure is logged, rolled back and then passed on to the caller.
            RollBackTrans(mbTransOpen)
            Throw
        Finally
            msbSQLSanctionData = Nothing
            msbSQL = Nothing
        End Try
    End Function
#End Region

#Region "getCurrentActive"

    ''' <summary>
    ''' Returns the highest CurrentActive stored for the proposal. When the query fails, the
    ''' exception is logged and passed on to the caller.
    ''' </summary>
    Public Function getCurrentActive(ByVal plProposalID As Long) As Integer
        ' Only a single SELECT statement is built here.
        Dim msbSQL As New StringBuilder
        Try
            ' isnull(max(...),0) turns "no rows for this proposal" into 0 instead of NULL, so CInt
            ' below gets a number. For example, stored values 1, 2 and 3 give 3, and no rows give
            ' 0.
            msbSQL.Append(" Select isnull(max(CurrentActive),0) as CurrentActive from ELLANO_PrevSanctionData where ProposalID = " + CStr(plProposalID))
            ' Passing this result to GetPreviousSanctionData loads a row with the highest value,
            ' except when it is 0, where that method drops the filter and takes the first of all
            ' rows.
            Return CInt(GetValue(msbSQL.ToString(), "TCDataSource", Nothing))
        Catch ex As Exception
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "LORRETORPreviousSanctionData", "getCurrentActive", ex.Message)
            Throw
        Finally
            msbSQL = Nothing
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Builds a report query of proposals with their sanctioned build-up area, proposal floor area,
    ''' plot area, bill status and total slab count. Each optional argument adds a filter only when
    ''' it differs from its default: "-1" for msStatus, -1 for piBillStatus, and #1/1/1900# for both
    ''' dates together. On success it returns the DataSet. On failure it logs the error and returns
    ''' Nothing, because the function result is then never assigned.
    ''' </summary>
    Public Function GetSanctionArea(Optional ByVal msStatus As String = "-1", Optional ByVal mdtApprovalFrom As DateTime = #1/1/1900#, Optional ByVal mdtApprovalTo As DateTime = #1/1/1900#, Optional ByVal piBillStatus As Integer = -1) As DataSet
        Dim msbSQL As String
        Dim dsPropsalDetails As DataSet
        Try

            ' The CASE shows BCPNO as FileNo unless it is an empty string, then TempNo. A NULL
            ' BCPNO does not match WHEN '' and comes out as NULL. The left join keeps proposals
            ' with no sanction row, whose areas and TotalSlab become 0 through Isnull. A proposal
            ' with several sanction rows appears once per row. The inner joins drop proposals
            ' lacking a Message or annexure row. "Where 1=1" lets every optional filter start with
            ' "And".
            msbSQL = "Select BP.InwardDate, BP.ProposalStatus, CASE BP.BCPNO " _
                        & " WHEN '' THEN BP.TempNo " _
                        & " ELSE BP.BCPNO END  AS FileNo," _
                         & " Isnull(PreSanc.TotalBuildUpArea,0) as TotalBuildUpArea," _
                               & " Isnull(BPA2.ProposalFloorArea,0) as ProposalFloorArea," _
                           & " Isnull(BP.PlotArea,0) as PlotArea , BP.ApprovalDate," _
                           & " Msg.MsgID, BP.ProposalID, Msg.BillStatus," _
                           & " BP.CaseType, ISnull((Select Sum(BLF.TotalSlab) From ELLANO_SANCTIONBUILDINGFLR BLF" _
                                                       & " Where BLF.PrevSanctionID=PreSanc.PrevSanctionID),0) as TotalSlab" _
         & " From ELLANO_TemplateProposals BP Inner Join Message Msg" _
                       & " On Msg.MsgID=BP.DOCID Inner join BP_Proposal_AnnexureA2 BPA2 on BP.ProposalId=BPA2.ProposalId" _
                       & " Left Outer Join ELLANO_PrevSanctionData PreSanc on BP.ProposalId=PreSanc.ProposalId" _
                       & " Where 1=1 "
            ' For example, msStatus "2, 'A'" passes through BuildInList and adds "And
            ' BP.ProposalStatus In (2,'A')".
            If Trim(msStatus) <> "-1" Then
                msbSQL = msbSQL & " And  BP.ProposalStatus In (" & BuildInList(msStatus) & ") "
            End If
            ' -1 means "any bill status"; any other value is matched exactly, for example 1 adds
            ' "And Msg.BillStatus=1".
            If piBillStatus <> -1 Then
                msbSQL = msbSQL & " And Msg.BillStatus=" & piBillStatus
            End If
            ' The date filter adds nothing when both dates are still #1/1/1900#, the same value
            ' used as their defaults.
            msbSQL = msbSQL + GetDateRangeFilteration(mdtApprovalFrom, mdtApprovalTo, "ApprovalDate")

            dsPropsalDetails = GetData(msbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            ' The function result holds the DataSet the caller receives.
            GetSanctionArea = dsPropsalDetails
            ' Clearing the local variable stops the Finally block from disposing the DataSet that
            ' was just handed to the caller.
            dsPropsalDetails = Nothing
        Catch ex As Exception
            ' This logs the method name "GetPreviousSanctionData", so log entries from the two
            ' methods share one label.
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "LORRETORPreviousSanctionData", "GetPreviousSanctionData", ex.Message)
        Finally
            If dsPropsalDetails IsNot Nothing Then dsPropsalDetails.Dispose()
            dsPropsalDetails = Nothing
            msbSQL = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Turns a comma-separated string into the body of a SQL IN list. Each item is trimmed. An item
    ''' already wrapped in single quotes is unwrapped, has its doubled quotes collapsed, and is then
    ''' re-escaped. A whole number is rewritten in invariant form. Anything else is quoted with its
    ''' quotes doubled. Example: " 5 , 'O''Neil', abc" becomes "5,'O''Neil','abc'".
    ''' </summary>
    Private Function BuildInList(ByVal psValues As String) As String
        Dim lsItems As New List(Of String)
        ' Nothing yields an empty string, so the caller's IN list is then empty.
        If psValues Is Nothing Then Return ""
        ' Splitting happens before any quote handling, so a comma inside a quoted item splits it
        ' into two items, each then quoted on its own.
        For Each lsToken As String In psValues.Split(","c)
            Dim lsItem As String = lsToken.Trim()
            Dim llNumber As Long
            ' The length test keeps a lone "'" out of this branch; it falls to the last branch and
            ' is quoted and escaped there.
            If lsItem.Length >= 2 AndAlso lsItem.StartsWith("'") AndAlso lsItem.EndsWith("'") Then
                ' Collapsing "''" before re-doubling stops an already-escaped quote from being
                ' doubled twice: "'O''Neil'" becomes O'Neil, then the next line turns it back into
                ' 'O''Neil'.
                lsItem = lsItem.Substring(1, lsItem.Length - 2).Replace("''", "'")
                lsItems.Add("'" & lsItem.Replace("'", "''") & "'")
            ElseIf Long.TryParse(lsItem, NumberStyles.Integer, CultureInfo.InvariantCulture, llNumber) Then
                lsItems.Add(llNumber.ToString(CultureInfo.InvariantCulture))
            Else
                ' Anything else, including an empty item from "1,,2", is quoted. That example
                ' yields "1,'',2".
                lsItems.Add("'" & lsItem.Replace("'", "''") & "'")
            End If
        Next
        ' Items keep their input order and are joined with a bare comma, ready to be placed inside
        ' "In ( )".
        Return String.Join(",", lsItems)
    End Function

    ''' <summary>
    ''' Returns a " AND field BETWEEN start AND end" fragment to append to a WHERE clause, or an
    ''' empty string when both dates are #1/1/1900#. The start is pinned to 00:00:00 and the end to
    ''' 23:59:59, so the whole end day falls inside the inclusive BETWEEN. psOperator and
    ''' psRangeOperator let a caller change the joining word and the comparison. The fragment ends
    ''' with vbCrLf.
    ''' </summary>
    Private Function GetDateRangeFilteration(ByVal pdtStartDate As DateTime, ByVal pdtEndDate As DateTime, ByVal psDatabaseFieldName As String, Optional ByVal psOperator As String = " AND ", Optional ByVal psRangeOperator As String = " BETWEEN ") As String

        Dim msbSQL As String = ""
        ' The SQL text depends on the data source type, compared in upper case so the returned
        ' name matches in any casing.
        Select Case UCase(GetDataSourceType())
            Case "ORACLE"
                ' The fragment is built when either date differs from #1/1/1900#. A side left at
                ' that value is formatted like any other date, while only a side equal to Nothing,
                ' which for DateTime is DateTime.MinValue, gets a substitute.
                If (pdtStartDate <> #1/1/1900# Or pdtEndDate <> #1/1/1900#) Then
                    ' Oracle needs TO_DATE with a mask, and the mask 'mm-dd-yyyy HH24:MI:SS'
                    ' matches the "MM-dd-yyyy hh:mm:ss" text built here, so no milliseconds are
                    ' written. A start of Nothing becomes the literal " 1-1-1900". An end of
                    ' Nothing inserts the unquoted expression " Date(GetDate()) " in place of a
                    ' quoted date.
                    msbSQL = msbSQL + " " + psOperator + psDatabaseFieldName + " " + psRangeOperator + " TO_DATE(" & GetQuote(IIf(pdtStartDate = Nothing, " 1-1-1900", pdtStartDate.ToString("MM-dd-yyyy 00:00:00"))) & ",'mm-dd-yyyy HH24:MI:SS') AND TO_DATE(" & IIf(pdtEndDate = Nothing, " Date(GetDate()) ", GetQuote(pdtEndDate.ToString("MM-dd-yyyy 23:59:59"), False)) & ",'mm-dd-yyyy HH24:MI:SS')" & vbCrLf
                End If
            Case Else
                ' Same test as the Oracle branch, so both sources skip the filter in exactly the
                ' same cases.
                If (pdtStartDate <> #1/1/1900# Or pdtEndDate <> #1/1/1900#) Then
                    ' Other sources take quoted date strings directly after BETWEEN, here with
                    ' ".000" milliseconds, so the end bound reaches 23:59:59.000 of the end day.
                    msbSQL = msbSQL + " " + psOperator + psDatabaseFieldName + " " + psRangeOperator + " " & GetQuote(IIf(pdtStartDate = Nothing, " 1-1-1900", pdtStartDate.ToString("MM-dd-yyyy 00:00:00.000"))) & " AND " & IIf(pdtEndDate = Nothing, " Date(GetDate()) ", GetQuote(pdtEndDate.ToString("MM-dd-yyyy 23:59:59.000"), False)) & vbCrLf
                End If
        End Select

        ' An empty string is returned when no date filter applies, so the caller can always append
        ' the result.
        Return msbSQL
    End Function

End Class
