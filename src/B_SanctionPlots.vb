' Keeps one B_SanctionPlots row in private fields behind plain properties. SaveSanctionPlots
' inserts it, GetSanctionPlots reloads it through Ini_PlotData, and UpdatePlotData writes it back
' keyed on PlotID. IsCheckBy splits a proposal's plot data into copies: SaveAuhtorityData clones a
' Final plot, with its buildings, building uses, floors and units, into a ByAuthority copy, saving
' each parent before its children so every child gets its parent's new id. The other methods query
' the plot, building, use, floor and unit tables and hand back DataSets, DataTables or strings.
' Catch blocks log through ErrorLog, and only UpdatePlotData rethrows.
Option Explicit On
Option Strict Off 

Imports System.Text
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
''' <summary>
''' Instances hold state. GetSanctionPlots, Ini_PlotData and SaveAuhtorityData overwrite the fields
''' of the object they run on, and SaveSanctionPlots stores the new key in that same object. A
''' caller that reuses one instance for several plots sees the values of whichever plot was loaded
''' or saved last.
''' </summary>
Public Class B_SanctionPlots

    '======================================='Class Properties Private Members'======================================================

    Private mlPlotID As Long

    ''' <summary>
    ''' The proposal this plot belongs to; every query here filters plots by it. GetSanctionPlots
    ''' and SaveAuhtorityData set it to 0 when no matching row exists and leave the other fields as
    ''' they were, so 0 here is how a caller tells a miss from a load.
    ''' </summary>
    Private mlProposalID As Long
    ''' <summary>
    ''' Starts at a fixed date literal, not the Date type's default. Only the insert writes it.
    ''' UpdatePlotData leaves the stored CreatedOn alone, so changing this field after the first
    ''' save does not reach the row.
    ''' </summary>
    Private mdtCreatedOn As Date = #1/1/1900#
    ''' <summary>
    ''' Written by both the insert and the update. Nothing in this class stamps it with the current
    ''' time, so callers set it before saving.
    ''' </summary>
    Private mdtLastModified As Date = #1/1/1900#
    Private msPlotNo As String
    ''' <summary>
    ''' The insert and the update pass it through clsFunctions.GetQuote. Ini_PlotData reads it back
    ''' by implicit conversion, which Option Strict Off allows. GetSanctionSummery matches the
    ''' stored value against BP_Misc.ID to get a code.
    ''' </summary>
    Private menPlotUse As clsEnums.enPlotUse
    ''' <summary>
    ''' Handled like the plot use: passed through GetQuote on write and implicitly converted on
    ''' read.
    ''' </summary>
    Private menPlotSubUse As clsEnums.enPlotSubUse
    ''' <summary>
    ''' Stored as given and appended to the SQL without quotes. Nothing here checks it against the
    ''' net area or derives one from the other.
    ''' </summary>
    Private mdGrossPlotArea As Double
    Private mdNetPlotArea As Double
    ''' <summary>
    ''' A separate stored value, not computed from NetPlotArea in this class.
    ''' </summary>
    Private mdNetPlotArea_Plus_Addition As Double
    ''' <summary>
    ''' Average width and depth are independent inputs. No method here multiplies them or compares
    ''' them with the plot areas.
    ''' </summary>
    Private mdAverage_PlotWidth As Double
    Private mdAverage_PlotDepth As Double
    Private mdInternal_RoadArea As Double
    Private mdExcess_Coverage As Double
    Private mdExcess_Tenement As Double
    Private mdClubHouse_Area As Double
    Private mdSlum_TDRArea As Double
    Private mdAmenity_TDRArea As Double
    Private mdExisting_StructureArea As Double
    Private mdSurrendered_Area As Double
    Private mdTemporaryConstArea As Double
    ''' <summary>
    ''' ExtraFSI and AdditionalFSI are separate columns, each saved and loaded on its own.
    ''' </summary>
    Private mdExtraFSI As Double
    Private mdAdditionalFSI As Double
    Private mdHardship_Area As Double
    ''' <summary>
    ''' A text column, quoted through GetQuote like PlotNo and IndUnit_No. Every numeric field goes
    ''' into the SQL unquoted.
    ''' </summary>
    Private msSubStructure_No As String
    Private mdSubStructure_Area As Double
    Private mdPodium As Double
    Private msIndUnit_No As String
    ''' <summary>
    ''' The plot's own rate. For template proposals GetSanctionPlotsByProposalId also returns a rate
    ''' from the plot-details table as RRRate, so one row of that result can carry both values.
    ''' </summary>
    Private mdReadyRecknorRate As Double
    ''' <summary>
    ''' Marks which copy of the proposal's plot data the row belongs to. The insert writes it and
    ''' UpdatePlotData does not, and the read queries pick one copy by this value.
    ''' </summary>
    Private menIsCheckBy As clsEnums.enPlotDetails
    ''' <summary>
    ''' A Short flag kept together with Hardship_Area. UpdateHardshipbyPlotId rewrites both columns
    ''' in one statement without loading the object.
    ''' </summary>
    Private miIsthereAnyBasement As Short
    Private mdRadarodacolumn As Double
    Private mdRadarodabasement As Double
    Private mdExcess_Balacony As Double
    Private mdBalancePlotArea As Double
    Private mdTotalCoverage As Double
    ''' <summary>
    ''' Has no initializer, unlike CreatedOn and LastModified. An object whose ScrutinyDate was
    ''' never set therefore saves the Date type's default value.
    ''' </summary>
    Private mdtScrutinyDate As Date
    Private mdConsume_FSI As Double
    Private mdPerm_FSI As Double
    Private mdPerm_FSI_Area As Double
    Private mdExisting_FSI As Double
    Private mdAmenity_Area As Double
    Private mdOpenspace_Area As Double
    Private mdDPRoad_Area As Double
    Private mdRoadwidening_Area As Double
    Private mdReservation_Area As Double
    Private mdVshafthardship_Area As Double
    ''' <summary>
    ''' A sheet count, saved and loaded like the other Integer counters and not read by any
    ''' calculation here.
    ''' </summary>
    Private miNoOfSheets As Integer
    Private mdExcess_Balcony_Area As Double
    Private mdTotalParkingArea As Double
    Private mdTotal_BasementArea As Double
    Private mdBasementStore As Double
    Private mdExcavationPerFooting As Double
    Private mdExcavationforBasement As Double
    ''' <summary>
    ''' Proposed FSI and proposed built-up area are both stored as given. This class does not derive
    ''' one from the other or from the plot area.
    ''' </summary>
    Private mdPROP_FSI As Double
    Private mdPROP_BUA As Double
    Private mdFrontageArea As Double
    Private mdPROPOSED_PAID_FSI As Double
    ''' <summary>
    ''' The last column of UpdatePlotData's SET list, so it is the only pair there without a
    ''' trailing comma. A column appended after it needs a comma added in front.
    ''' </summary>
    Private mdDEMOLITION_AREA As Double

    Private mdPlotAreaForOtherUse As Double
    Private mdResidentialFSI As Double
    Private mdCommercialFSI As Double
    Private mdIndustrialFSI As Double
    Private mdSpecialFSI As Double
    Private mdLengthOfBuildWall As Double
    ''' <summary>
    ''' Maps to the database column HeightOfBuildWall, not to a column named after the field. The
    ''' insert, both plot selects, the Group By, the update and Ini_PlotData all use that shorter
    ''' column name.
    ''' </summary>
    Private mdHeightOfBuildingWall As Double
    Private mdProp_PlotArea_Resi As Double
    Private mdProp_PlotArea_NonResi As Double
    Private mdProp_Paid_BUArea As Double
    Private mdExsit_BUArea As Double
    Private mdExcess_Terrace As Double
    Private mdPFront As Double
    Private mdPRear As Double
    Private mdPSide1 As Double
    Private mdPSide2 As Double
    Private mdMortgageBuitUp As Double
    Private mdMortgageLandArea As Double
    Private miNoOfTree As Integer
    Private miMortgageDwellingUnit As Integer
    Private miNO_RWHP As Integer
    Private mdVacant_PlotArea As Double
    Private miNoOfBorewell As Integer
    Private mdPREMIUM_FSI As Double
    Private mdPROPPREMIUM_FSI_AREA As Double
    Private mdPERM_COVERAGE As Double
    Private mdPERM_COVERAGE_AREA As Double
    ''' <summary>
    ''' Zone codes kept as plain Integers. Nothing here checks them against a list of known zones.
    ''' </summary>
    Private miLANDUSEZONE As Integer
    Private miINTENSITYZONE As Integer
    Private mdPROP_COVERAGEPERC As Double
    Private mdAbuttingRoadWidth As Double
    ''' <summary>
    ''' Tank counts, stored as given and appended bare in the insert and update.
    ''' </summary>
    Private miFireOHTankNos As Integer
    Private miFireUGTankNos As Integer
    ''' <summary>
    ''' Short values. UpdatePlotData reads them through their properties, while the insert reads the
    ''' fields directly; the numbers are the same.
    ''' </summary>
    Private miAeroDistFunnel As Short
    Private miAeroDistTransitionalArea As Short
    Private mdPlottedArea As Double
    Private mdLigArea As Double
    Private mdEwsArea As Double
    Private mdProvligEwsArea As Double
    Private mdLeftOwnersLandArea As Double
    Private mdRoadArea As Double
    Private mdLabourAelfreArea As Double
    Private mdShoppingCentreArea As Double
    Private mdSchoolArea As Double
    Private mdSiteforBusAuto As Double
    Private mdSocialInfraArea As Double
    Private mdResiCommArea As Double
    Private mdOTHERAMENITYAREA As Double
    Private mdGreenbeltArea As Double
    Private mdOrganizedOpenSpaceArea As Double
    Private mdUtilityArea As Double
    Private mdAgriProduceArea As Double
    Private mdTotalLayoutArea As Double
    ''' <summary>
    ''' Despite the md prefix this is an Integer, while its property is typed Double. Every value
    ''' set through the property is converted to a whole number on the way in.
    ''' </summary>
    Private mdNOOFSUBDIVPLOT As Integer
    ''' <summary>
    ''' Four paid dwelling-unit slab values. They are saved, updated and loaded as a group, in the
    ''' same position in each column list.
    ''' </summary>
    Private mdPaidDwellUnitSlab1 As Double
    Private mdPaidDwellUnitSlab2 As Double
    Private mdPaidDwellUnitSlab3 As Double
    Private mdPaidDwellUnitSlab4 As Double
    ''' <summary>
    ''' PlotStructure, the unit counts after it, and the LIG/EWS built-up and TDR areas go into the
    ''' insert and update through their properties, not these fields. The getters return the fields
    ''' unchanged, so the SQL receives the same values either way.
    ''' </summary>
    Private miPlotStructure As Integer
    Private miNoOfSepticTanks As Integer
    Private miNumOfLIGUnits As Integer
    Private miNumOfEWSUnits As Integer
    Private mdPrevSanctionFSI As Double

    ''' <summary>
    ''' Built-up areas for the LIG and EWS units. They travel together with NumOfLIGUnits and
    ''' NumOfEWSUnits in every insert, update and load.
    ''' </summary>
    Private mdLIGBuiltUpArea As Double
    Private mdEWSBuiltUpArea As Double

    ''' <summary>
    ''' Three TDR areas, the last columns of the insert list and of the select in GetSanctionPlots.
    ''' Nothing here computes the balance from the other two, so all three are stored exactly as
    ''' given.
    ''' </summary>
    Private mdPermTDRArea As Double
    Private mdPropTDRArea As Double
    Private mdBalanceTDRArea As Double

    '=========================================================================================================================
    Public Enum enCheckSanctionData
        ''' <summary>
        ''' The result of CheckSanctionDataAvailability. None is returned when no plot row matches
        ''' the proposal and copy. It is also what the method yields when it fails, because a
        ''' function ending in its Catch returns the default value 0, which is None.
        ''' </summary>
        None
        ''' <summary>
        ''' At least one building of the first matching plot has a floor row.
        ''' </summary>
        All_Data_Available
        ''' <summary>
        ''' A plot row exists but has no B_SanctionBuildings row.
        ''' </summary>
        Bulding_Not_Available
        ''' <summary>
        ''' Buildings exist, but none of them has a B_SanctionFloors row.
        ''' </summary>
        Floors_Not_Available
    End Enum

    ''' <summary>
    ''' Does nothing. Fields keep their declared initializers, so only CreatedOn and LastModified
    ''' start at a non-default value.
    ''' </summary>
    Public Sub New()

    End Sub

    '======================================='Class Public Properties'=======================================================================

    Public Property IsCheckBy() As clsEnums.enPlotDetails
        Get
            IsCheckBy = menIsCheckBy
        End Get
        Set(ByVal Value As clsEnums.enPlotDetails)
            menIsCheckBy = Value
        End Set
    End Property
    ''' <summary>
    ''' SaveSanctionPlots fills this from AddData's return value, and UpdatePlotData uses it as its
    ''' only WHERE key. SaveAuhtorityData clears it to 0 before inserting a copy; the insert never
    ''' lists PlotId, so the new id always comes from AddData.
    ''' </summary>
    Public Property PlotID() As Long
        Get
            PlotID = mlPlotID
        End Get
        Set(ByVal Value As Long)
            mlPlotID = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this does not move the stored row. The change reaches the database only when
    ''' UpdatePlotData writes ProposalID in its SET list.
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
    ''' Reaches the database only through the insert, so a later change here is kept only in memory.
    ''' </summary>
    Public Property CreatedOn() As Date
        Get
            CreatedOn = mdtCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdtCreatedOn = Value
        End Set
    End Property

    ''' <summary>
    ''' Callers refresh this before UpdatePlotData if the stored timestamp is meant to change. The
    ''' update writes back whatever value the field holds.
    ''' </summary>
    Public Property LastModified() As Date
        Get
            LastModified = mdtLastModified
        End Get
        Set(ByVal Value As Date)
            mdtLastModified = Value
        End Set
    End Property

    ''' <summary>
    ''' Plot number text. PlotNo, SubStructure_No and IndUnit_No are the three string properties,
    ''' and all three are quoted through GetQuote when written.
    ''' </summary>
    Public Property PlotNo() As String
        Get
            PlotNo = msPlotNo
        End Get
        Set(ByVal Value As String)
            msPlotNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed as an enum, but GetSanctionSummery uses the stored number as a BP_Misc.ID to look up a
    ''' code.
    ''' </summary>
    Public Property PlotUse() As clsEnums.enPlotUse
        Get
            PlotUse = menPlotUse
        End Get
        Set(ByVal Value As clsEnums.enPlotUse)
            menPlotUse = Value
        End Set
    End Property

    Public Property PlotSubUse() As clsEnums.enPlotSubUse
        Get
            PlotSubUse = menPlotSubUse
        End Get
        Set(ByVal Value As clsEnums.enPlotSubUse)
            menPlotSubUse = Value
        End Set
    End Property

    ''' <summary>
    ''' Net plot area as entered. GrossPlotArea and NetPlotArea_Plus_Addition are separate stored
    ''' values, and none is derived from another here.
    ''' </summary>
    Public Property NetPlotArea() As Double
        Get
            NetPlotArea = mdNetPlotArea
        End Get
        Set(ByVal Value As Double)
            mdNetPlotArea = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored unchanged. No method in this class checks that gross is at least net.
    ''' </summary>
    Public Property GrossPlotArea() As Double
        Get
            GrossPlotArea = mdGrossPlotArea
        End Get
        Set(ByVal Value As Double)
            mdGrossPlotArea = Value
        End Set
    End Property

    Public Property NetPlotArea_Plus_Addition() As Double
        Get
            NetPlotArea_Plus_Addition = mdNetPlotArea_Plus_Addition
        End Get
        Set(ByVal Value As Double)
            mdNetPlotArea_Plus_Addition = Value
        End Set
    End Property

    Public Property Average_PlotWidth() As Double
        Get
            Average_PlotWidth = mdAverage_PlotWidth
        End Get
        Set(ByVal Value As Double)
            mdAverage_PlotWidth = Value
        End Set
    End Property

    Public Property Average_PlotDepth() As Double
        Get
            Average_PlotDepth = mdAverage_PlotDepth
        End Get
        Set(ByVal Value As Double)
            mdAverage_PlotDepth = Value
        End Set
    End Property

    Public Property Internal_RoadArea() As Double
        Get
            Internal_RoadArea = mdInternal_RoadArea
        End Get
        Set(ByVal Value As Double)
            mdInternal_RoadArea = Value
        End Set
    End Property

    Public Property Excess_Coverage() As Double
        Get
            Excess_Coverage = mdExcess_Coverage
        End Get
        Set(ByVal Value As Double)
            mdExcess_Coverage = Value
        End Set
    End Property

    Public Property Excess_Tenement() As Double
        Get
            Excess_Tenement = mdExcess_Tenement
        End Get
        Set(ByVal Value As Double)
            mdExcess_Tenement = Value
        End Set
    End Property

    Public Property ClubHouse_Area() As Double
        Get
            ClubHouse_Area = mdClubHouse_Area
        End Get
        Set(ByVal Value As Double)
            mdClubHouse_Area = Value
        End Set
    End Property

    Public Property Slum_TDRArea() As Double
        Get
            Slum_TDRArea = mdSlum_TDRArea
        End Get
        Set(ByVal Value As Double)
            mdSlum_TDRArea = Value
        End Set
    End Property

    Public Property Amenity_TDRArea() As Double
        Get
            Amenity_TDRArea = mdAmenity_TDRArea
        End Get
        Set(ByVal Value As Double)
            mdAmenity_TDRArea = Value
        End Set
    End Property

    Public Property Existing_StructureArea() As Double
        Get
            Existing_StructureArea = mdExisting_StructureArea
        End Get
        Set(ByVal Value As Double)
            mdExisting_StructureArea = Value
        End Set
    End Property

    Public Property Surrendered_Area() As Double
        Get
            Surrendered_Area = mdSurrendered_Area
        End Get
        Set(ByVal Value As Double)
            mdSurrendered_Area = Value
        End Set
    End Property

    Public Property TemporaryConstArea() As Double
        Get
            TemporaryConstArea = mdTemporaryConstArea
        End Get
        Set(ByVal Value As Double)
            mdTemporaryConstArea = Value
        End Set
    End Property

    Public Property ExtraFSI() As Double
        Get
            ExtraFSI = mdExtraFSI
        End Get
        Set(ByVal Value As Double)
            mdExtraFSI = Value
        End Set
    End Property

    Public Property AdditionalFSI() As Double
        Get
            AdditionalFSI = mdAdditionalFSI
        End Get
        Set(ByVal Value As Double)
            mdAdditionalFSI = Value
        End Set
    End Property

    Public Property Hardship_Area() As Double
        Get
            Hardship_Area = mdHardship_Area
        End Get
        Set(ByVal Value As Double)
            mdHardship_Area = Value
        End Set
    End Property

    Public Property SubStructure_No() As String
        Get
            SubStructure_No = msSubStructure_No
        End Get
        Set(ByVal Value As String)
            msSubStructure_No = Value
        End Set
    End Property

    Public Property SubStructure_Area() As Double
        Get
            SubStructure_Area = mdSubStructure_Area
        End Get
        Set(ByVal Value As Double)
            mdSubStructure_Area = Value
        End Set
    End Property

    Public Property Podium() As Double
        Get
            Podium = mdPodium
        End Get
        Set(ByVal Value As Double)
            mdPodium = Value
        End Set
    End Property
    Public Property IndUnit_No() As String
        Get
            IndUnit_No = msIndUnit_No
        End Get
        Set(ByVal Value As String)
            msIndUnit_No = Value
        End Set
    End Property
    ''' <summary>
    ''' Saved with the plot. The two proposal-table branches in GetSanctionPlotsByProposalId return
    ''' their own rate columns next to it.
    ''' </summary>
    Public Property ReadyRecknorRate() As Double
        Get
            ReadyRecknorRate = mdReadyRecknorRate
        End Get
        Set(ByVal Value As Double)
            mdReadyRecknorRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Short rather than Boolean, so any small integer the caller sets is stored as given.
    ''' </summary>
    Public Property IsthereAnyBasement() As Short
        Get
            IsthereAnyBasement = miIsthereAnyBasement
        End Get
        Set(ByVal Value As Short)
            miIsthereAnyBasement = Value
        End Set
    End Property

    Public Property Radarodacolumn() As Double
        Get
            Radarodacolumn = mdRadarodacolumn
        End Get
        Set(ByVal Value As Double)
            mdRadarodacolumn = Value
        End Set
    End Property

    Public Property Radarodabasement() As Double
        Get
            Radarodabasement = mdRadarodabasement
        End Get
        Set(ByVal Value As Double)
            mdRadarodabasement = Value
        End Set
    End Property

    Public Property Excess_Balacony() As Double
        Get
            Excess_Balacony = mdExcess_Balacony
        End Get
        Set(ByVal Value As Double)
            mdExcess_Balacony = Value
        End Set
    End Property

    ''' <summary>
    ''' A stored figure. It is not computed from the gross, net, road or reservation areas in this
    ''' class.
    ''' </summary>
    Public Property BalancePlotArea() As Double
        Get
            BalancePlotArea = mdBalancePlotArea
        End Get
        Set(ByVal Value As Double)
            mdBalancePlotArea = Value
        End Set
    End Property

    Public Property TotalCoverage() As Double
        Get
            TotalCoverage = mdTotalCoverage
        End Get
        Set(ByVal Value As Double)
            mdTotalCoverage = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed through GetQuote like the other dates; the field's note covers its default.
    ''' </summary>
    Public Property ScrutinyDate() As Date
        Get
            ScrutinyDate = mdtScrutinyDate
        End Get
        Set(ByVal Value As Date)
            mdtScrutinyDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Consumed FSI as supplied by the caller. None of the FSI properties is recomputed when
    ''' another one changes.
    ''' </summary>
    Public Property Consume_FSI() As Double
        Get
            Consume_FSI = mdConsume_FSI
        End Get
        Set(ByVal Value As Double)
            mdConsume_FSI = Value
        End Set
    End Property

    ''' <summary>
    ''' Perm_FSI and Perm_FSI_Area are stored independently. The class does not multiply a ratio by
    ''' a plot area to produce the area.
    ''' </summary>
    Public Property Perm_FSI() As Double
        Get
            Perm_FSI = mdPerm_FSI
        End Get
        Set(ByVal Value As Double)
            mdPerm_FSI = Value
        End Set
    End Property

    Public Property Perm_FSI_Area() As Double
        Get
            Perm_FSI_Area = mdPerm_FSI_Area
        End Get
        Set(ByVal Value As Double)
            mdPerm_FSI_Area = Value
        End Set
    End Property

    Public Property Existing_FSI() As Double
        Get
            Existing_FSI = mdExisting_FSI
        End Get
        Set(ByVal Value As Double)
            mdExisting_FSI = Value
        End Set
    End Property

    Public Property Amenity_Area() As Double
        Get
            Amenity_Area = mdAmenity_Area
        End Get
        Set(ByVal Value As Double)
            mdAmenity_Area = Value
        End Set
    End Property

    Public Property Openspace_Area() As Double
        Get
            Openspace_Area = mdOpenspace_Area
        End Get
        Set(ByVal Value As Double)
            mdOpenspace_Area = Value
        End Set
    End Property

    Public Property DPRoad_Area() As Double
        Get
            DPRoad_Area = mdDPRoad_Area
        End Get
        Set(ByVal Value As Double)
            mdDPRoad_Area = Value
        End Set
    End Property

    Public Property Roadwidening_Area() As Double
        Get
            Roadwidening_Area = mdRoadwidening_Area
        End Get
        Set(ByVal Value As Double)
            mdRoadwidening_Area = Value
        End Set
    End Property

    Public Property Reservation_Area() As Double
        Get
            Reservation_Area = mdReservation_Area
        End Get
        Set(ByVal Value As Double)
            mdReservation_Area = Value
        End Set
    End Property

    Public Property Vshafthardship_Area() As Double
        Get
            Vshafthardship_Area = mdVshafthardship_Area
        End Get
        Set(ByVal Value As Double)
            mdVshafthardship_Area = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored and loaded like the other counters, with no range check.
    ''' </summary>
    Public Property NoOfSheets() As Integer
        Get
            NoOfSheets = miNoOfSheets
        End Get
        Set(ByVal Value As Integer)
            miNoOfSheets = Value
        End Set
    End Property
    Public Property Total_BasementArea() As Double
        Get
            Total_BasementArea = mdTotal_BasementArea
        End Get
        Set(ByVal Value As Double)
            mdTotal_BasementArea = Value
        End Set
    End Property

    Public Property BasementStore() As Double
        Get
            BasementStore = mdBasementStore
        End Get
        Set(ByVal Value As Double)
            mdBasementStore = Value
        End Set
    End Property

    ''' <summary>
    ''' The plot-level parking total. In the building-use queries it repeats on every joined row, so
    ''' those queries group it or take its Max instead of summing it.
    ''' </summary>
    Public Property TotalParkingArea() As Double
        Get
            TotalParkingArea = mdTotalParkingArea
        End Get
        Set(ByVal Value As Double)
            mdTotalParkingArea = Value
        End Set
    End Property

    Public Property Excess_Balcony_Area() As Double
        Get
            Excess_Balcony_Area = mdExcess_Balcony_Area
        End Get
        Set(ByVal Value As Double)
            mdExcess_Balcony_Area = Value
        End Set
    End Property
    Public Property ExcavationPerFooting() As Double
        Get
            ExcavationPerFooting = mdExcavationPerFooting
        End Get
        Set(ByVal Value As Double)
            mdExcavationPerFooting = Value
        End Set
    End Property

    Public Property ExcavationforBasement() As Double
        Get
            ExcavationforBasement = mdExcavationforBasement
        End Get
        Set(ByVal Value As Double)
            mdExcavationforBasement = Value
        End Set
    End Property

    Public Property PROP_FSI() As Double
        Get
            PROP_FSI = mdPROP_FSI
        End Get
        Set(ByVal Value As Double)
            mdPROP_FSI = Value
        End Set
    End Property

    Public Property PROP_BUA() As Double
        Get
            PROP_BUA = mdPROP_BUA
        End Get
        Set(ByVal Value As Double)
            mdPROP_BUA = Value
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

    Public Property PROPOSED_PAID_FSI() As Double
        Get
            PROPOSED_PAID_FSI = mdPROPOSED_PAID_FSI
        End Get
        Set(ByVal Value As Double)
            mdPROPOSED_PAID_FSI = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved at the end of the update's SET list and read in Ini_PlotData like the other areas.
    ''' </summary>
    Public Property DEMOLITION_AREA() As Double
        Get
            DEMOLITION_AREA = mdDEMOLITION_AREA
        End Get
        Set(ByVal Value As Double)
            mdDEMOLITION_AREA = Value
        End Set
    End Property

    Public Property PlotAreaForOtherUse() As Double
        Get
            PlotAreaForOtherUse = mdPlotAreaForOtherUse
        End Get
        Set(ByVal Value As Double)
            mdPlotAreaForOtherUse = Value
        End Set
    End Property

    Public Property ResidentialFSI() As Double
        Get
            ResidentialFSI = mdResidentialFSI
        End Get
        Set(ByVal Value As Double)
            mdResidentialFSI = Value
        End Set
    End Property

    Public Property CommercialFSI() As Double
        Get
            CommercialFSI = mdCommercialFSI
        End Get
        Set(ByVal Value As Double)
            mdCommercialFSI = Value
        End Set
    End Property

    Public Property IndustrialFSI() As Double
        Get
            IndustrialFSI = mdIndustrialFSI
        End Get
        Set(ByVal Value As Double)
            mdIndustrialFSI = Value
        End Set
    End Property

    Public Property SpecialFSI() As Double
        Get
            SpecialFSI = mdSpecialFSI
        End Get
        Set(ByVal Value As Double)
            mdSpecialFSI = Value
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
    Public Property Prop_PlotArea_Resi() As Double
        Get
            Prop_PlotArea_Resi = mdProp_PlotArea_Resi
        End Get
        Set(ByVal Value As Double)
            mdProp_PlotArea_Resi = Value
        End Set
    End Property
    ''' <summary>
    ''' The property and field say Building, the column says Build. Renaming either side means
    ''' changing the column name in the insert, both plot selects, the Group By, the update and
    ''' Ini_PlotData.
    ''' </summary>
    Public Property HeightOfBuildingWall() As Double
        Get
            HeightOfBuildingWall = mdHeightOfBuildingWall
        End Get
        Set(ByVal Value As Double)
            mdHeightOfBuildingWall = Value
        End Set
    End Property
    Public Property Prop_PlotArea_NonResi() As Double
        Get
            Prop_PlotArea_NonResi = mdProp_PlotArea_NonResi
        End Get
        Set(ByVal Value As Double)
            mdProp_PlotArea_NonResi = Value
        End Set
    End Property
    Public Property Prop_Paid_BUArea() As Double
        Get
            Prop_Paid_BUArea = mdProp_Paid_BUArea
        End Get
        Set(ByVal Value As Double)
            mdProp_Paid_BUArea = Value
        End Set
    End Property
    Public Property Exsit_BUArea() As Double
        Get
            Exsit_BUArea = mdExsit_BUArea
        End Get
        Set(ByVal Value As Double)
            mdExsit_BUArea = Value
        End Set
    End Property
    Public Property Excess_Terrace() As Double
        Get
            Excess_Terrace = mdExcess_Terrace
        End Get
        Set(ByVal Value As Double)
            mdExcess_Terrace = Value
        End Set
    End Property
    Public Property PFront() As Double
        Get
            PFront = mdPFront
        End Get
        Set(ByVal Value As Double)
            mdPFront = Value
        End Set
    End Property
    Public Property PRear() As Double
        Get
            PRear = mdPRear
        End Get
        Set(ByVal Value As Double)
            mdPRear = Value
        End Set
    End Property
    Public Property PSide1() As Double
        Get
            PSide1 = mdPSide1
        End Get
        Set(ByVal Value As Double)
            mdPSide1 = Value
        End Set
    End Property
    Public Property PSide2() As Double
        Get
            PSide2 = mdPSide2
        End Get
        Set(ByVal Value As Double)
            mdPSide2 = Value
        End Set
    End Property
    Public Property MortgageBuitUp() As Double
        Get
            MortgageBuitUp = mdMortgageBuitUp
        End Get
        Set(ByVal Value As Double)
            mdMortgageBuitUp = Value
        End Set
    End Property
    Public Property MortgageLandArea() As Double
        Get
            MortgageLandArea = mdMortgageLandArea
        End Get
        Set(ByVal Value As Double)
            mdMortgageLandArea = Value
        End Set
    End Property
    Public Property NoOfTree() As Integer
        Get
            NoOfTree = miNoOfTree
        End Get
        Set(ByVal Value As Integer)
            miNoOfTree = Value
        End Set
    End Property
    Public Property MortgageDwellingUnit() As Integer
        Get
            MortgageDwellingUnit = miMortgageDwellingUnit
        End Get
        Set(ByVal Value As Integer)
            miMortgageDwellingUnit = Value
        End Set
    End Property
    Public Property NO_RWHP() As Integer
        Get
            NO_RWHP = miNO_RWHP
        End Get
        Set(ByVal Value As Integer)
            miNO_RWHP = Value
        End Set
    End Property
    Public Property Vacant_PlotArea() As Double
        Get
            Vacant_PlotArea = mdVacant_PlotArea
        End Get
        Set(ByVal Value As Double)
            mdVacant_PlotArea = Value
        End Set
    End Property
    Public Property NoOfBorewell() As Integer
        Get
            NoOfBorewell = miNoOfBorewell
        End Get
        Set(ByVal Value As Integer)
            miNoOfBorewell = Value
        End Set
    End Property
    Public Property PROPPREMIUM_FSI_AREA() As Double
        Get
            PROPPREMIUM_FSI_AREA = mdPROPPREMIUM_FSI_AREA
        End Get
        Set(ByVal Value As Double)
            mdPROPPREMIUM_FSI_AREA = Value
        End Set
    End Property
    Public Property PREMIUM_FSI() As Double
        Get
            PREMIUM_FSI = mdPREMIUM_FSI
        End Get
        Set(ByVal Value As Double)
            mdPREMIUM_FSI = Value
        End Set
    End Property
    Public Property PERM_COVERAGE() As Double
        Get
            PERM_COVERAGE = mdPERM_COVERAGE
        End Get
        Set(ByVal Value As Double)
            mdPERM_COVERAGE = Value
        End Set
    End Property
    Public Property PERM_COVERAGE_AREA() As Double
        Get
            PERM_COVERAGE_AREA = mdPERM_COVERAGE_AREA
        End Get
        Set(ByVal Value As Double)
            mdPERM_COVERAGE_AREA = Value
        End Set
    End Property
    Public Property LANDUSEZONE() As Integer
        Get
            LANDUSEZONE = miLANDUSEZONE
        End Get
        Set(ByVal Value As Integer)
            miLANDUSEZONE = Value
        End Set
    End Property
    Public Property INTENSITYZONE() As Integer
        Get
            INTENSITYZONE = miINTENSITYZONE
        End Get
        Set(ByVal Value As Integer)
            miINTENSITYZONE = Value
        End Set
    End Property
    Public Property PROP_COVERAGEPERC() As Double
        Get
            PROP_COVERAGEPERC = mdPROP_COVERAGEPERC
        End Get
        Set(ByVal Value As Double)
            mdPROP_COVERAGEPERC = Value
        End Set
    End Property
    Public Property AbuttingRoadWidth() As Double
        Get
            AbuttingRoadWidth = mdAbuttingRoadWidth
        End Get
        Set(ByVal Value As Double)
            mdAbuttingRoadWidth = Value
        End Set
    End Property

    Public Property FireOHTankNos() As Integer
        Get
            FireOHTankNos = miFireOHTankNos
        End Get
        Set(ByVal Value As Integer)
            miFireOHTankNos = Value
        End Set
    End Property

    Public Property FireUGTankNos() As Integer
        Get
            FireUGTankNos = miFireUGTankNos
        End Get
        Set(ByVal Value As Integer)
            miFireUGTankNos = Value
        End Set
    End Property
    ''' <summary>
    ''' A Short value. UpdatePlotData reads it through this property, while the insert reads the
    ''' field, which gives the same number.
    ''' </summary>
    Public Property AeroDistFunnel() As Short
        Get
            AeroDistFunnel = miAeroDistFunnel
        End Get
        Set(ByVal Value As Short)
            miAeroDistFunnel = Value
        End Set
    End Property
    Public Property AeroDistTransitionalArea() As Short
        Get
            AeroDistTransitionalArea = miAeroDistTransitionalArea
        End Get
        Set(ByVal Value As Short)
            miAeroDistTransitionalArea = Value
        End Set
    End Property

    Public Property PlottedArea() As Double
        Get
            PlottedArea = mdPlottedArea
        End Get
        Set(ByVal Value As Double)
            mdPlottedArea = Value
        End Set
    End Property

    Public Property LigArea() As Double
        Get
            LigArea = mdLigArea
        End Get
        Set(ByVal Value As Double)
            mdLigArea = Value
        End Set
    End Property

    Public Property EwsArea() As Double
        Get
            EwsArea = mdEwsArea
        End Get
        Set(ByVal Value As Double)
            mdEwsArea = Value
        End Set
    End Property

    Public Property ProvligEwsArea() As Double
        Get
            ProvligEwsArea = mdProvligEwsArea
        End Get
        Set(ByVal Value As Double)
            mdProvligEwsArea = Value
        End Set
    End Property

    Public Property LeftOwnersLandArea() As Double
        Get
            LeftOwnersLandArea = mdLeftOwnersLandArea
        End Get
        Set(ByVal Value As Double)
            mdLeftOwnersLandArea = Value
        End Set
    End Property

    ''' <summary>
    ''' A stored road area, kept apart from Internal_RoadArea, DPRoad_Area and Roadwidening_Area. No
    ''' total of them is formed here.
    ''' </summary>
    Public Property RoadArea() As Double
        Get
            RoadArea = mdRoadArea
        End Get
        Set(ByVal Value As Double)
            mdRoadArea = Value
        End Set
    End Property

    Public Property LabourAelfreArea() As Double
        Get
            LabourAelfreArea = mdLabourAelfreArea
        End Get
        Set(ByVal Value As Double)
            mdLabourAelfreArea = Value
        End Set
    End Property

    Public Property ShoppingCentreArea() As Double
        Get
            ShoppingCentreArea = mdShoppingCentreArea
        End Get
        Set(ByVal Value As Double)
            mdShoppingCentreArea = Value
        End Set
    End Property

    Public Property SchoolArea() As Double
        Get
            SchoolArea = mdSchoolArea
        End Get
        Set(ByVal Value As Double)
            mdSchoolArea = Value
        End Set
    End Property

    Public Property SiteforBusAuto() As Double
        Get
            SiteforBusAuto = mdSiteforBusAuto
        End Get
        Set(ByVal Value As Double)
            mdSiteforBusAuto = Value
        End Set
    End Property

    Public Property SocialInfraArea() As Double
        Get
            SocialInfraArea = mdSocialInfraArea
        End Get
        Set(ByVal Value As Double)
            mdSocialInfraArea = Value
        End Set
    End Property

    Public Property ResiCommArea() As Double
        Get
            ResiCommArea = mdResiCommArea
        End Get
        Set(ByVal Value As Double)
            mdResiCommArea = Value
        End Set
    End Property

    Public Property OTHERAMENITYAREA() As Double
        Get
            OTHERAMENITYAREA = mdOTHERAMENITYAREA
        End Get
        Set(ByVal Value As Double)
            mdOTHERAMENITYAREA = Value
        End Set
    End Property

    Public Property GreenbeltArea() As Double
        Get
            GreenbeltArea = mdGreenbeltArea
        End Get
        Set(ByVal Value As Double)
            mdGreenbeltArea = Value
        End Set
    End Property

    Public Property OrganizedOpenSpaceArea() As Double
        Get
            OrganizedOpenSpaceArea = mdOrganizedOpenSpaceArea
        End Get
        Set(ByVal Value As Double)
            mdOrganizedOpenSpaceArea = Value
        End Set
    End Property

    Public Property UtilityArea() As Double
        Get
            UtilityArea = mdUtilityArea
        End Get
        Set(ByVal Value As Double)
            mdUtilityArea = Value
        End Set
    End Property

    Public Property AgriProduceArea() As Double
        Get
            AgriProduceArea = mdAgriProduceArea
        End Get
        Set(ByVal Value As Double)
            mdAgriProduceArea = Value
        End Set
    End Property

    Public Property TotalLayoutArea() As Double
        Get
            TotalLayoutArea = mdTotalLayoutArea
        End Get
        Set(ByVal Value As Double)
            mdTotalLayoutArea = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Double over an Integer field, so the setter converts using Visual Basic's
    ''' round-half-to-even rule. 2.5 is stored as 2, 3.5 as 4 and 2.4 as 2, and the getter then
    ''' returns 2.0 for the first.
    ''' </summary>
    Public Property NOOFSUBDIVPLOT() As Double
        Get
            NOOFSUBDIVPLOT = mdNOOFSUBDIVPLOT
        End Get
        Set(ByVal Value As Double)
            mdNOOFSUBDIVPLOT = Value
        End Set
    End Property
    ''' <summary>
    ''' Slab values are plain Doubles with no relation enforced between the four of them.
    ''' </summary>
    Public Property PaidDwellUnitSlab1() As Double
        Get
            PaidDwellUnitSlab1 = mdPaidDwellUnitSlab1
        End Get
        Set(ByVal Value As Double)
            mdPaidDwellUnitSlab1 = Value
        End Set
    End Property
    Public Property PaidDwellUnitSlab2() As Double
        Get
            PaidDwellUnitSlab2 = mdPaidDwellUnitSlab2
        End Get
        Set(ByVal Value As Double)
            mdPaidDwellUnitSlab2 = Value
        End Set
    End Property
    Public Property PaidDwellUnitSlab3() As Double
        Get
            PaidDwellUnitSlab3 = mdPaidDwellUnitSlab3
        End Get
        Set(ByVal Value As Double)
            mdPaidDwellUnitSlab3 = Value
        End Set
    End Property
    Public Property PaidDwellUnitSlab4() As Double
        Get
            PaidDwellUnitSlab4 = mdPaidDwellUnitSlab4
        End Get
        Set(ByVal Value As Double)
            mdPaidDwellUnitSlab4 = Value
        End Set
    End Property

    ''' <summary>
    ''' An Integer code stored as given; nothing in this class interprets it.
    ''' </summary>
    Public Property PlotStructure() As Integer
        Get
            PlotStructure = miPlotStructure
        End Get
        Set(ByVal Value As Integer)
            miPlotStructure = Value
        End Set
    End Property
    Public Property NoOfSepticTanks() As Integer
        Get
            NoOfSepticTanks = miNoOfSepticTanks
        End Get
        Set(ByVal Value As Integer)
            miNoOfSepticTanks = Value
        End Set
    End Property
    Public Property NumOfLIGUnits() As Integer
        Get
            NumOfLIGUnits = miNumOfLIGUnits
        End Get
        Set(ByVal Value As Integer)
            miNumOfLIGUnits = Value
        End Set
    End Property
    Public Property NumOfEWSUnits() As Integer
        Get
            NumOfEWSUnits = miNumOfEWSUnits
        End Get
        Set(ByVal Value As Integer)
            miNumOfEWSUnits = Value
        End Set
    End Property

    Public Property PrevSanctionFSI() As Double
        Get
            PrevSanctionFSI = mdPrevSanctionFSI
        End Get
        Set(ByVal Value As Double)
            mdPrevSanctionFSI = Value
        End Set
    End Property

    Public Property LIGBuiltUpArea() As Double
        Get
            LIGBuiltUpArea = mdLIGBuiltUpArea
        End Get
        Set(ByVal Value As Double)
            mdLIGBuiltUpArea = Value
        End Set
    End Property

    Public Property EWSBuiltUpArea() As Double
        Get
            EWSBuiltUpArea = mdEWSBuiltUpArea
        End Get
        Set(ByVal Value As Double)
            mdEWSBuiltUpArea = Value
        End Set
    End Property

    ''' <summary>
    ''' The permitted TDR area. With PropTDRArea and BalanceTDRArea these are plain stored values
    ''' that the class never reconciles.
    ''' </summary>
    Public Property PermTDRArea() As Double
        Get
            PermTDRArea = mdPermTDRArea
        End Get
        Set(ByVal Value As Double)
            mdPermTDRArea = Value
        End Set
    End Property

    Public Property PropTDRArea() As Double
        Get
            PropTDRArea = mdPropTDRArea
        End Get
        Set(ByVal Value As Double)
            mdPropTDRArea = Value
        End Set
    End Property
    Public Property BalanceTDRArea() As Double
        Get
            BalanceTDRArea = mdBalanceTDRArea
        End Get
        Set(ByVal Value As Double)
            mdBalanceTDRArea = Value
        End Set
    End Property

    '======================================='Public Function-Save Master details'==========================================================

    Public Function SaveSanctionPlots()
        ' Holds what BeginTrans returns and passes it unchanged to CommitTrans on success or
        ' RollBackTrans on failure, so both ends see the same transaction state.
        Dim lblnInTrans As Boolean
        ' 500 is only the starting capacity. The insert text is far longer, and the builder grows
        ' as needed.
        Dim lsbSQLString As New StringBuilder(500)
        Try

            ' The transaction opens before the SQL text is built. An exception while building the
            ' text, or one from AddData, therefore reaches the rollback.
            lblnInTrans = BeginTrans
            ' The column list and the Values list are matched by position, not by name, so the
            ' n-th value lands in the n-th column. Anything added to one list must go into the
            ' other at the same place. PlotId is not listed, so the new key comes back from
            ' AddData. Text values, dates and the two plot-use enums pass through
            ' clsFunctions.GetQuote; every other value is appended bare.
            lsbSQLString.Append(" Insert Into B_SanctionPlots ").
                Append(" (ProposalId, CreatedOn,  LastModified, ").
                Append(" PlotNo, PlotUse, PlotSubUse, GrossPlotArea, NetPlotArea,  ").
                Append(" NetPlotArea_Plus_Addition, Average_PlotWidth, Average_PlotDepth, Internal_RoadArea,  ").
                Append(" Excess_Coverage, Excess_Tenement, ClubHouse_Area,  Slum_TDRArea, Amenity_TDRArea, ").
                Append(" Existing_StructureArea, Surrendered_Area, TemporaryConstArea, ExtraFSI, ").
                Append(" AdditionalFSI,").
                Append(" Hardship_Area, SubStructure_No, SubStructure_Area, Podium,  ").
                Append(" IndUnit_No, ReadyRecknorRate, IsCheckBy, IsthereAnyBasement, Radarodacolumn, Radarodabasement, Excess_Balacony, BalancePlotArea, ").
                Append(" TotalCoverage, ScrutinyDate, Consume_FSI, Perm_FSI, Perm_FSI_Area, Existing_FSI, Amenity_Area, ").
                Append(" Openspace_Area, DPRoad_Area, Roadwidening_Area, Reservation_Area, Vshafthardship_Area, NoOfSheets, Total_BasementArea , ").
                Append(" BasementStore, TotalParkingArea, Excess_Balcony_Area, ExcavationPerFooting,ExcavationforBasement, PROP_FSI, PROP_BUA, FrontageArea,PROPOSED_PAID_FSI,DEMOLITION_AREA, ").
                Append(" PlotAreaForOtherUse, ResidentialFSI, CommercialFSI, IndustrialFSI, SpecialFSI, LengthOfBuildWall, HeightOfBuildWall , ").
                Append(" Prop_PlotArea_Resi, Prop_PlotArea_NonResi, Prop_Paid_BUArea, Exsit_BUArea, Excess_Terrace,  ").
                Append(" PFront, PRear, PSide1, PSide2, MortgageBuitUp, MortgageLandArea, NoOfTree, MortgageDwellingUnit, NO_RWHP, Vacant_PlotArea, ").
                Append(" NoOfBorewell, PROPPREMIUM_FSI_AREA, PREMIUM_FSI, PERM_COVERAGE, PERM_COVERAGE_AREA, LANDUSEZONE, INTENSITYZONE, PROP_COVERAGEPERC , ").
                Append(" AbuttingRoadWidth, FireOHTankNos, FireUGTankNos, AeroDistFunnel, AeroDistTransitionalArea, ").
                Append(" PlottedArea, LigArea, EwsArea, ProvligEwsArea, LeftOwnersLandArea, RoadArea, LabourAelfreArea, ").
                Append(" ShoppingCentreArea, SchoolArea, SiteforBusAuto, SocialInfraArea, ResiCommArea, OTHERAMENITYAREA, ").
                Append(" GreenbeltArea, OrganizedOpenSpaceArea, UtilityArea, AgriProduceArea, TotalLayoutArea, NOOFSUBDIVPLOT, ").
                Append(" PaidDwellUnitSlab1, PaidDwellUnitSlab2, PaidDwellUnitSlab3, PaidDwellUnitSlab4, ").
                Append(" PlotStructure, NoOfSepticTanks, NumOfLIGUnits, NumOfEWSUnits, ").
                Append(" LIGBuiltUpArea, EWSBuiltUpArea, PermTDRArea, PropTDRArea, BalanceTDRArea )").
                Append(" Values (").Append(mlProposalID).Append(",").
                Append(clsFunctions.GetQuote(mdtCreatedOn)).Append(",").
                Append(clsFunctions.GetQuote(mdtLastModified)).Append(",").
                Append(clsFunctions.GetQuote(msPlotNo)).Append(",").
                Append(clsFunctions.GetQuote(menPlotUse)).Append(",").
                Append(clsFunctions.GetQuote(menPlotSubUse)).Append(",").
                Append(mdGrossPlotArea).Append(",").
                Append(mdNetPlotArea).Append(",").
                Append(mdNetPlotArea_Plus_Addition).Append(",").
                Append(mdAverage_PlotWidth).Append(",").
                Append(mdAverage_PlotDepth).Append(",").
                Append(mdInternal_RoadArea).Append(",").
                Append(mdExcess_Coverage).Append(",").
                Append(mdExcess_Tenement).Append(",").
                Append(mdClubHouse_Area).Append(",").
                Append(mdSlum_TDRArea).Append(",").
                Append(mdAmenity_TDRArea).Append(",").
                Append(mdExisting_StructureArea).Append(",").
                Append(mdSurrendered_Area).Append(",").
                Append(mdTemporaryConstArea).Append(",").
                Append(mdExtraFSI).Append(",").
                Append(mdAdditionalFSI).Append(",").
                Append(mdHardship_Area).Append(",").
                Append(clsFunctions.GetQuote(msSubStructure_No)).Append(",").
                Append(mdSubStructure_Area).Append(",").
                Append(mdPodium).Append(",").
                Append(clsFunctions.GetQuote(msIndUnit_No)).Append(",").
                Append(mdReadyRecknorRate).Append(",").
                Append(menIsCheckBy).Append(",").
                Append(miIsthereAnyBasement).Append(",").
                Append(mdRadarodacolumn).Append(",").
                Append(mdRadarodabasement).Append(",").
                Append(mdExcess_Balacony).Append(",").
                Append(mdBalancePlotArea).Append(",").
                Append(mdTotalCoverage).Append(",").
                Append(clsFunctions.GetQuote(mdtScrutinyDate)).Append(",").
                Append(mdConsume_FSI).Append(",").
                Append(mdPerm_FSI).Append(",").
                Append(mdPerm_FSI_Area).Append(",").
                Append(mdExisting_FSI).Append(",").
                Append(mdAmenity_Area).Append(",").
                Append(mdOpenspace_Area).Append(",").
                Append(mdDPRoad_Area).Append(",").
                Append(mdRoadwidening_Area).Append(",").
                Append(mdReservation_Area).Append(",").
                Append(mdVshafthardship_Area).Append(",").
                Append(miNoOfSheets).Append(",").
                Append(mdTotal_BasementArea).Append(",").
                Append(mdBasementStore).Append(",").
                Append(mdTotalParkingArea).Append(",").
                Append(mdExcess_Balcony_Area).Append(",").
                Append(mdExcavationPerFooting).Append(",").
                Append(mdExcavationforBasement).Append(",").
                Append(mdPROP_FSI).Append(",").
                Append(mdPROP_BUA).Append(",").
                Append(mdFrontageArea).Append(",").
                Append(mdPROPOSED_PAID_FSI).Append(",").
                Append(mdDEMOLITION_AREA).Append(",").
                Append(mdPlotAreaForOtherUse).Append(",").
                Append(mdResidentialFSI).Append(",").
                Append(mdCommercialFSI).Append(",").
                Append(mdIndustrialFSI).Append(",").
                Append(mdSpecialFSI).Append(",").
                Append(mdLengthOfBuildWall).Append(",").
                Append(mdHeightOfBuildingWall).Append(",").
                Append(mdProp_PlotArea_Resi).Append(",").
                Append(mdProp_PlotArea_NonResi).Append(",").
                Append(mdProp_Paid_BUArea).Append(",").
                Append(mdExsit_BUArea).Append(",").
                Append(mdExcess_Terrace).Append(",").
                Append(mdPFront).Append(",").
                Append(mdPRear).Append(",").
                Append(mdPSide1).Append(",").
                Append(mdPSide2).Append(",").
                Append(mdMortgageBuitUp).Append(",").
                Append(mdMortgageLandArea).Append(",").
                Append(miNoOfTree).Append(",").
                Append(miMortgageDwellingUnit).Append(",").
                Append(miNO_RWHP).Append(",").
                Append(mdVacant_PlotArea).Append(",").
                Append(miNoOfBorewell).Append(",").
                Append(mdPROPPREMIUM_FSI_AREA).Append(",").
                Append(mdPREMIUM_FSI).Append(",").
                Append(mdPERM_COVERAGE).Append(",").
                Append(mdPERM_COVERAGE_AREA).Append(",").
                Append(miLANDUSEZONE).Append(",").
                Append(miINTENSITYZONE).Append(",").
                Append(mdPROP_COVERAGEPERC).Append(",").
                Append(mdAbuttingRoadWidth).Append(",").
                Append(miFireOHTankNos).Append(",").
                Append(miFireUGTankNos).Append(",").
                Append(miAeroDistFunnel).Append(",").
                Append(miAeroDistTransitionalArea).Append(",").
                Append(mdPlottedArea).Append(",").
                Append(mdLigArea).Append(",").
                Append(mdEwsArea).Append(",").
                Append(mdProvligEwsArea).Append(",").
                Append(mdLeftOwnersLandArea).Append(",").
                Append(mdRoadArea).Append(",").
                Append(mdLabourAelfreArea).Append(",").
                Append(mdShoppingCentreArea).Append(",").
                Append(mdSchoolArea).Append(",").
                Append(mdSiteforBusAuto).Append(",").
                Append(mdSocialInfraArea).Append(",").
                Append(mdResiCommArea).Append(",").
                Append(mdOTHERAMENITYAREA).Append(",").
                Append(mdGreenbeltArea).Append(",").
                Append(mdOrganizedOpenSpaceArea).Append(",").
                Append(mdUtilityArea).Append(",").
                Append(mdAgriProduceArea).Append(",").
                Append(mdTotalLayoutArea).Append(",").
                Append(mdNOOFSUBDIVPLOT).Append(",").
                Append(mdPaidDwellUnitSlab1).Append(",").
                Append(mdPaidDwellUnitSlab2).Append(",").
                Append(mdPaidDwellUnitSlab3).Append(",").
                Append(mdPaidDwellUnitSlab4).Append(",").
                Append(PlotStructure).Append(",").
                Append(NoOfSepticTanks).Append(",").
                Append(NumOfLIGUnits).Append(",").
                Append(NumOfEWSUnits).Append(",").
                Append(LIGBuiltUpArea).Append(",").
                Append(EWSBuiltUpArea).Append(",").
                Append(PermTDRArea).Append(",").
                Append(PropTDRArea).Append(",").
                Append(BalanceTDRArea).Append(")")


            ' AddData runs the insert on the TCDataSource connection, and its return value is
            ' taken as the new PlotId. Storing it in mlPlotID lets UpdatePlotData and
            ' SaveAuhtorityData use this object straight after the save.
            mlPlotID = AddData(lsbSQLString.ToString, "B_SanctionPlots", "TCDataSource")
            ' The function has no declared type, so the Long id is returned as Object. Callers
            ' compare it with -1 to detect a failed save.
            SaveSanctionPlots = mlPlotID

            ' Reached only when AddData did not throw, so the id of a committed row is already in
            ' mlPlotID.
            CommitTrans(lblnInTrans)

        Catch Ex As Exception
            ' -1 is the failure marker. mlPlotID is not reset here and may still hold an earlier
            ' value.
            SaveSanctionPlots = -1
            ' The error is logged and not rethrown; the -1 return is the caller's only sign of it.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "SaveSanctionPlots", Ex.Message)
            Call RollBackTrans(lblnInTrans)
        Finally
            lsbSQLString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the first plot row for the proposal and copy into this object through Ini_PlotData.
    ''' The result lives in the fields, not in the return value, which is never assigned. A miss is
    ''' signalled by ProposalID becoming 0.
    ''' </summary>
    Public Function GetSanctionPlots(ByVal plProposalID As Long, Optional penIsCheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None)
        Dim lmdsDataSet As DataSet
        Dim lsbSQLString As New StringBuilder(500)
        Try

            lsbSQLString.Append(" Select  ").
                Append(" PlotId, ProposalId, CreatedOn,  LastModified,PlotNo, PlotUse, PlotSubUse, ").
                Append(" GrossPlotArea, NetPlotArea, NetPlotArea_Plus_Addition, Average_PlotWidth, Average_PlotDepth,  ").
                Append(" Internal_RoadArea, Excess_Coverage, Excess_Tenement, ClubHouse_Area,  ").
                Append(" Slum_TDRArea, Amenity_TDRArea, Existing_StructureArea,  Surrendered_Area, TemporaryConstArea, ").
                Append(" ExtraFSI, AdditionalFSI,").
                Append(" Hardship_Area, SubStructure_No, SubStructure_Area, Podium,  ").
                Append(" IndUnit_No, ReadyRecknorRate, IsCheckBy, IsthereAnyBasement, Radarodacolumn, Radarodabasement, BalancePlotArea,").
                Append(" Excess_Balacony, TotalCoverage, ScrutinyDate, Consume_FSI, Perm_FSI, Perm_FSI_Area, Existing_FSI, Amenity_Area, ").
                Append(" Openspace_Area, DPRoad_Area, Roadwidening_Area, Reservation_Area, Vshafthardship_Area, NoOfSheets, ").
                Append(" Total_BasementArea, BasementStore, TotalParkingArea, Excess_Balcony_Area ,ExcavationPerFooting,ExcavationforBasement,").
                Append(" PROP_FSI, PROP_BUA, FrontageArea,PROPOSED_PAID_FSI,DEMOLITION_AREA, ").
                Append(" PlotAreaForOtherUse, ResidentialFSI, CommercialFSI, IndustrialFSI, SpecialFSI, LengthOfBuildWall, HeightOfBuildWall, ").
                Append(" Prop_PlotArea_Resi, Prop_PlotArea_NonResi, Prop_Paid_BUArea, Exsit_BUArea, Excess_Terrace, ").
                Append(" PFront, PRear, PSide1, PSide2,  MortgageBuitUp, MortgageLandArea, NoOfTree, MortgageDwellingUnit, NO_RWHP, Vacant_PlotArea, NoOfBorewell, ").
                Append(" PROPPREMIUM_FSI_AREA, PREMIUM_FSI,  PERM_COVERAGE, PERM_COVERAGE_AREA, LANDUSEZONE, INTENSITYZONE, PROP_COVERAGEPERC, AbuttingRoadWidth, FireOHTankNos, FireUGTankNos, AeroDistFunnel, AeroDistTransitionalArea,  ").
                Append(" PlottedArea, LigArea, EwsArea, ProvligEwsArea, LeftOwnersLandArea, RoadArea, LabourAelfreArea, ").
                Append(" ShoppingCentreArea, SchoolArea, SiteforBusAuto, SocialInfraArea, ResiCommArea, OTHERAMENITYAREA, ").
                Append(" GreenbeltArea, OrganizedOpenSpaceArea, UtilityArea, AgriProduceArea, TotalLayoutArea, NOOFSUBDIVPLOT, ").
                Append(" PaidDwellUnitSlab1, PaidDwellUnitSlab2, PaidDwellUnitSlab3, PaidDwellUnitSlab4 , ").
                Append(" PlotStructure, NoOfSepticTanks, NumOfLIGUnits, NumOfEWSUnits, ").
                Append(" LIGBuiltUpArea, EWSBuiltUpArea, PermTDRArea, PropTDRArea, BalanceTDRArea  From B_SanctionPlots ")

            ' Every plot select in this class filters by proposal first. Here the copy filter
            ' below is always added too.
            lsbSQLString.Append(" where ProposalID = ").Append(plProposalID)

            ' None does not mean "all copies" here; it is replaced by Final. A plain
            ' GetSanctionPlots(5) therefore reads the Final plot of proposal 5. The floor and
            ' building listings further down treat None as no filter at all.
            If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                lsbSQLString.Append(" AND  IsCheckBy = ").Append(penIsCheckBy)
            Else
                lsbSQLString.Append(" AND  IsCheckBy = ").Append(clsEnums.enPlotDetails.Final)
            End If
            ' The empty arguments leave GetData's optional parameters at their defaults; only the
            ' connection name is supplied.
            lmdsDataSet = GetData(lsbSQLString.ToString, , , "TCDataSource")

            ' Only Rows(0) is loaded. The query has no Order By, so when two plots share the
            ' proposal and copy, the database decides which one comes first.
            If lmdsDataSet.Tables(0).Rows.Count <> 0 Then
                Call Ini_PlotData(lmdsDataSet.Tables(0).Rows(0))
            Else
                ' Only ProposalID is cleared, and every other field keeps its previous value.
                ' Callers test ProposalID, not PlotID, to spot a miss.
                Me.mlProposalID = 0
            End If


        Catch Ex As Exception
            ' A failure inside Ini_PlotData, such as a DBNull in a numeric column, also lands
            ' here, after some fields have already been overwritten.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GetSanctionPlots", Ex.Message)
        Finally
            ' Ini_PlotData has already copied every value into fields, so nothing read later
            ' depends on this DataSet.
            If lmdsDataSet IsNot Nothing Then lmdsDataSet.Dispose()
            lmdsDataSet = Nothing
            lsbSQLString = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns one aggregated row per plot of the proposal and copy, joined with proposal-level and
    ''' plot-detail columns. None becomes Final, as in GetSanctionPlots. Returns Nothing when the
    ''' query fails.
    ''' </summary>
    Public Function GetSanctionPlotsByProposalId(ByVal plProposalID As Long, Optional penIsCheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As DataTable
        Dim lsbSQLString As New StringBuilder(500)
        Try
            ' Counts rows of ELLANO_TemplateProposals over the whole table, on "DataSource" rather
            ' than "TCDataSource". Any row at all switches every proposal to the template joins;
            ' the proposal id plays no part in that choice.
            Dim lsSQL As String = "Select Count(*) from ELLANO_TemplateProposals "
            ' A failed count goes to the Catch like any other error, and the method then returns
            ' Nothing.
            Dim liCount As Integer = CInt(GetValue(lsSQL, "DataSource"))

            lsbSQLString.Append(" Select  ")
            ' The two branches select different columns. Template proposals yield RRRate and
            ' PossessionArea; the others yield ColonyPlotArea, SpecialRate and PlotType. Callers
            ' check which set is present. Isnull turns the outer join's missing BPT values into 0.
            If liCount > 0 Then
                lsbSQLString.Append(" BPT.ReadyRecknorRate as RRRate, Isnull(BPT.PossessionArea,0) as PossessionArea,")
            Else
                lsbSQLString.Append(" Isnull(BPT.PlotArea,0) as ColonyPlotArea, Isnull(BPT.ReadyRecValue,0) as SpecialRate, Isnull(BPT.PlotType,0) as PlotType, ")

            End If
            ' Plot columns repeat on every joined building-use row and are kept whole by the Group
            ' By; only the BU columns are added up. Max(SP.Total_BasementArea) and
            ' Max(SP.TotalParkingArea) give the plot's single value once. A plot
            ' with TotalParkingArea 100 and three use rows gives 100. The plain columns of the
            ' same names are selected as well.
            lsbSQLString.Append(" CaseType, CaseDept, SP.PlotId, SP.ProposalId, CreatedOn,  LastModified,SP.PlotNo, PlotUse, PlotSubUse,").
                Append(" GrossPlotArea, NetPlotArea, NetPlotArea_Plus_Addition, Average_PlotWidth, Average_PlotDepth,   ").
                Append(" Internal_RoadArea, Excess_Coverage, Excess_Tenement, ClubHouse_Area,    ").
                Append(" Slum_TDRArea, Amenity_TDRArea, Existing_StructureArea,  Surrendered_Area, TemporaryConstArea,  ").
                Append(" ExtraFSI, SP.AdditionalFSI,Total_BasementArea, BasementStore, TotalParkingArea, SP.Excess_Balcony_Area,").
                Append(" Hardship_Area, SubStructure_No, SubStructure_Area, Podium, AbuttingRoadWidth, FireOHTankNos, FireUGTankNos, ").
                Append(" IndUnit_No, SP.ReadyRecknorRate, IsCheckBy, IsthereAnyBasement, Radarodacolumn, Radarodabasement, BalancePlotArea, Excess_Balacony,  ").
                Append(" Consume_FSI, Perm_FSI, Perm_FSI_Area, Existing_FSI, Amenity_Area,ExcavationPerFooting,ExcavationforBasement, PROP_FSI, PROP_BUA, FrontageArea, ").
                Append(" Openspace_Area, DPRoad_Area, Roadwidening_Area, Reservation_Area, Vshafthardship_Area, NoOfSheets, SP.AeroDistFunnel, SP.AeroDistTransitionalArea,  ").
                Append(" PlotAreaForOtherUse, ResidentialFSI, CommercialFSI, IndustrialFSI, SpecialFSI, LengthOfBuildWall, HeightOfBuildWall, ").
                Append(" Prop_PlotArea_Resi, Prop_PlotArea_NonResi, Prop_Paid_BUArea, Exsit_BUArea , Excess_Terrace, ").
                Append(" PFront, PRear, PSide1, PSide2 ,  MortgageBuitUp, MortgageLandArea, NoOfTree, MortgageDwellingUnit,NO_RWHP, Vacant_PlotArea, NoOfBorewell, ").
                Append(" PROPPREMIUM_FSI_AREA, PREMIUM_FSI, PERM_COVERAGE, PERM_COVERAGE_AREA, LANDUSEZONE, INTENSITYZONE,PROP_COVERAGEPERC, ").
                Append(" PlottedArea, LigArea, EwsArea, ProvligEwsArea, LeftOwnersLandArea, RoadArea, LabourAelfreArea, ").
                Append(" ShoppingCentreArea, SchoolArea, SiteforBusAuto, SocialInfraArea, ResiCommArea, OTHERAMENITYAREA, ").
                Append(" GreenbeltArea, OrganizedOpenSpaceArea, UtilityArea, AgriProduceArea, TotalLayoutArea, NOOFSUBDIVPLOT, ").
                Append(" Sum(BU.Individual_TerraceArea) as Individual_TerraceArea, Sum(BU.Total_TerraceArea) as Total_TerraceArea,  ").
                Append(" Sum(BU.Total_StaircaseArea) as Total_StaircaseArea, Sum(BU.Paid_StaircaseArea) as Paid_StaircaseArea,").
                Append(" Sum(BU.Total_LiftArea) as Total_LiftArea, Sum(BU.Paid_Passage) as Paid_Passage, ").
                Append(" Sum(BU.Total_Passage) as Total_Passage, Sum(BU.LiftMachineRoomArea) as LiftMachineRoomArea,  ").
                Append(" Max(SP.Total_BasementArea) as Total_BasementArea, Sum(BU.Balcony_Area) as Balcony_Area, ").
                Append(" Sum(BU.FSI) as FSI, ").
                Append(" Sum(BU.Paid_LiftArea) as Paid_LiftArea, ").
                Append(DBUser).Append(" getTotalSlabArea(SP.ProposalId) as SlabArea, ").
                Append(" Max(SP.TotalParkingArea) as TotalParkingArea,SP.PROPOSED_PAID_FSI,SP.DEMOLITION_AREA ").
                Append(" From B_SanctionPlots SP Inner Join B_SanctionBuildings SB On SP.PlotId=SB.PlotId ").
                Append(" Inner Join B_SanctionBuildingUse BU On BU.BuildingId=SB.BuildingId ")
            ' Picks the same BPT table as the select branch above and the Group By branch below,
            ' because each branch names columns of only one of the two tables; all three test the
            ' same liCount. Buildings and uses are inner-joined, so a plot with no building-use
            ' row gives an empty table.
            If liCount > 0 Then
                lsbSQLString.Append(" Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=SP.ProposalId ").
                Append(" Left Outer Join BPTMC_PlotDetails BPT On BPT.ProposalId=BP.ProposalId ")
            Else
                lsbSQLString.Append(" Inner Join B_ProjectDetails BP On BP.ProposalId=SP.ProposalId ").
                Append(" Left Outer Join B_Colony_Plots BPT On BPT.ProposalId=BP.ProposalId ")
            End If
            ' Both copies of a proposal share its id, so the IsCheckBy filter below keeps the
            ' result to one copy. Without it the table would hold a row for each copy's plot.
            lsbSQLString.Append(" where SP.ProposalID = ").Append(plProposalID)

            ' None becomes Final here as well.
            If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                lsbSQLString.Append(" AND  IsCheckBy = ").Append(penIsCheckBy)
            Else
                lsbSQLString.Append(" AND  IsCheckBy = ").Append(clsEnums.enPlotDetails.Final)
            End If
            ' Every non-aggregated column in the select has to appear here, or the database
            ' rejects the query. Adding a plain column to the select means adding it to this list
            ' too.
            lsbSQLString.Append(" Group By CaseType, CaseDept, SP.PlotId, SP.ProposalId, CreatedOn,  LastModified,SP.PlotNo, PlotUse, PlotSubUse,  GrossPlotArea,").
            Append(" NetPlotArea, NetPlotArea_Plus_Addition, Average_PlotWidth,Average_PlotDepth,   Internal_RoadArea,").
            Append(" Excess_Coverage, Excess_Tenement, ClubHouse_Area, Slum_TDRArea, Amenity_TDRArea, Existing_StructureArea,").
            Append(" Surrendered_Area, TemporaryConstArea, ExtraFSI, SP.AdditionalFSI, Total_BasementArea, BasementStore, TotalParkingArea, SP.Excess_Balcony_Area,").
            Append(" Hardship_Area, SubStructure_No,SubStructure_Area, Podium,   IndUnit_No, SP.ReadyRecknorRate,").
            Append(" Consume_FSI, Perm_FSI, Perm_FSI_Area, Existing_FSI, Amenity_Area,").
            Append(" Openspace_Area, DPRoad_Area, Roadwidening_Area, Reservation_Area, Vshafthardship_Area,").
            Append(" IsCheckBy, IsthereAnyBasement, Radarodacolumn, Radarodabasement, BalancePlotArea, Excess_Balacony,NoOfSheets,ExcavationPerFooting,ExcavationforBasement,PROP_FSI,").
            Append(" PROP_BUA, FrontageArea,SP.PROPOSED_PAID_FSI,SP.DEMOLITION_AREA, PlotAreaForOtherUse, ResidentialFSI, CommercialFSI, IndustrialFSI, SpecialFSI,LengthOfBuildWall, HeightOfBuildWall, ").
            Append(" Prop_PlotArea_Resi, Prop_PlotArea_NonResi, Prop_Paid_BUArea, Exsit_BUArea, Excess_Terrace, PFront, PRear, PSide1, PSide2, ").
            Append("  MortgageBuitUp, MortgageLandArea, NoOfTree, MortgageDwellingUnit,NO_RWHP, Vacant_PlotArea, NoOfBorewell, ").
            Append(" PROPPREMIUM_FSI_AREA, PREMIUM_FSI,  PERM_COVERAGE, PERM_COVERAGE_AREA, LANDUSEZONE, INTENSITYZONE, PROP_COVERAGEPERC,  ").
            Append(" PlottedArea, LigArea, EwsArea, ProvligEwsArea, LeftOwnersLandArea, RoadArea, LabourAelfreArea, ").
            Append(" ShoppingCentreArea, SchoolArea, SiteforBusAuto, SocialInfraArea, ResiCommArea, OTHERAMENITYAREA, ").
            Append(" GreenbeltArea, OrganizedOpenSpaceArea, UtilityArea, AgriProduceArea, TotalLayoutArea, NOOFSUBDIVPLOT, ").
            Append(" AbuttingRoadWidth, FireOHTankNos, FireUGTankNos, SP.AeroDistFunnel, SP.AeroDistTransitionalArea")

            ' The BPT columns join the Group By through the same branch that selected them.
            If liCount > 0 Then
                lsbSQLString.Append(" , BPT.ReadyRecknorRate, BPT.PossessionArea ")
            Else
                lsbSQLString.Append(" , BPT.ReadyRecValue,BPT.PlotType,BPT.PlotArea ")
            End If
            ' Only the first table of the result is returned. On failure the function returns
            ' Nothing, so callers test for that before reading Rows.
            GetSanctionPlotsByProposalId = GetData(lsbSQLString.ToString, , , "TCDataSource").Tables(0)

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GetSanctionPlotsByProposalId", Ex.Message)
        Finally
            lsbSQLString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists building-use figures for the proposal's plots in a shape chosen by menType. All keeps
    ''' one row per distinct use row; Sum folds rows of the same building, use and sub-use together.
    ''' Example: building 5 has two Residential use rows with FSI 100 and 150 and with 4 and 6
    ''' tenements. All returns both rows with their own FSI; Sum returns one row with FSI 250 and 10
    ''' tenements.
    ''' </summary>
    Public Function GetBuildingUseByProposalId(ByVal plProposalID As Long, Optional penIsCheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None, _
                                               Optional menType As enCalcType = enCalcType.All) As DataTable
        Dim lsbSQLString As New StringBuilder(500)
        Try
            Dim lsSQL As String = "Select Count(*) from ELLANO_TemplateProposals "
            ' The same whole-table count as in GetSanctionPlotsByProposalId, read on the
            ' DataSource connection. Here it only decides which proposal table is inner-joined.
            Dim liCount As Integer = CInt(GetValue(lsSQL, "DataSource"))
            ' In this branch only No_Of_Tenements is summed and every other use column is grouped.
            ' Two use rows that match in every grouped column merge into one row with their
            ' tenements added.
            If menType = enCalcType.All Then
                lsbSQLString.Append(" Select  ").
                    Append(" SB.BuildingId, BU.BuildingUse, BU.BuildingSubUse, BU.Individual_TerraceArea as Individual_TerraceArea, BU.Total_TerraceArea as Total_TerraceArea,  ").
                Append(" BU.Total_StaircaseArea as Total_StaircaseArea, BU.Paid_StaircaseArea as Paid_StaircaseArea,").
                Append(" BU.Total_LiftArea as Total_LiftArea, BU.Paid_Passage as Paid_Passage, ").
                Append(" BU.Total_Passage as Total_Passage, BU.LiftMachineRoomArea as LiftMachineRoomArea,  ").
                Append(" BU.Balcony_Area as Balcony_Area, Sum(BU.No_Of_Tenements ) as Total_No_Of_Tenements, ").
                Append(" BU.FSI as FSI, ").
                Append(" BU.Paid_LiftArea as Paid_LiftArea, ").
                Append(" SP.TotalParkingArea as TotalParkingArea, SB.BuildingHeight ").
                Append(" From B_SanctionPlots SP Inner Join B_SanctionBuildings SB On SP.PlotId=SB.PlotId ").
                Append(" Inner Join B_SanctionBuildingUse BU On BU.BuildingId=SB.BuildingId ")
                ' No BP column is selected. The inner join only drops plots whose proposal has no
                ' row in the chosen table.
                If liCount > 0 Then
                    lsbSQLString.Append(" Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=SP.ProposalId ")
                Else
                    lsbSQLString.Append(" Inner Join B_ProjectDetails BP On BP.ProposalId=SP.ProposalId ")
                End If
                lsbSQLString.Append(" where SP.ProposalID = ").Append(plProposalID)

                ' None becomes Final in both branches, the same rule as in the plot loaders.
                If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                    lsbSQLString.Append(" AND  IsCheckBy = ").Append(penIsCheckBy)
                Else
                    lsbSQLString.Append(" AND  IsCheckBy = ").Append(clsEnums.enPlotDetails.Final)
                End If
                ' Mirrors the plain columns of the select, including BuildingHeight and the plot's
                ' parking total, which repeat on every row.
                lsbSQLString.Append(" Group By SB.BuildingId, BU.BuildingUse, BU.BuildingSubUse, BU.Individual_TerraceArea , BU.Total_TerraceArea, ").
                Append("  BU.Total_StaircaseArea , BU.Paid_StaircaseArea , BU.Total_LiftArea ,").
                Append(" BU.Paid_Passage,  BU.Total_Passage, BU.LiftMachineRoomArea ,   BU.Balcony_Area,").
                Append(" BU.FSI ,  BU.Paid_LiftArea ,  SP.TotalParkingArea, SB.BuildingHeight ")
            Else
                ' Sum branch: the area and FSI columns are added across use rows that share
                ' building, use and sub-use. BuildingHeight is not selected here, unlike the All
                ' branch.
                lsbSQLString.Append(" Select  ").
                    Append(" SB.BuildingId,BU.BuildingUse, BU.BuildingSubUse, Sum(BU.Individual_TerraceArea) as Individual_TerraceArea, Sum(BU.Total_TerraceArea) as Total_TerraceArea,  ").
                    Append(" Sum(BU.Total_StaircaseArea) as Total_StaircaseArea, Sum(BU.Paid_StaircaseArea) as Paid_StaircaseArea,").
                    Append(" Sum(BU.Total_LiftArea) as Total_LiftArea, Sum(BU.Paid_Passage) as Paid_Passage, ").
                    Append(" Sum(BU.Total_Passage) as Total_Passage, Sum(BU.LiftMachineRoomArea) as LiftMachineRoomArea,  ").
                    Append(" Sum(BU.Balcony_Area) as Balcony_Area, ").
                    Append(" Sum(BU.FSI) as FSI, ").
                    Append(" Sum(BU.Paid_LiftArea) as Paid_LiftArea, Sum(BU.No_Of_Tenements ) as Total_No_Of_Tenements, ").
                    Append(" SP.TotalParkingArea as TotalParkingArea ").
                    Append(" From B_SanctionPlots SP Inner Join B_SanctionBuildings SB On SP.PlotId=SB.PlotId ").
                    Append(" Inner Join B_SanctionBuildingUse BU On BU.BuildingId=SB.BuildingId ")
                If liCount > 0 Then
                    lsbSQLString.Append(" Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=SP.ProposalId ")
                Else
                    lsbSQLString.Append(" Inner Join B_ProjectDetails BP On BP.ProposalId=SP.ProposalId ")
                End If
                lsbSQLString.Append(" where SP.ProposalID = ").Append(plProposalID)

                If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                    lsbSQLString.Append(" AND  IsCheckBy = ").Append(penIsCheckBy)
                Else
                    lsbSQLString.Append(" AND  IsCheckBy = ").Append(clsEnums.enPlotDetails.Final)
                End If
                ' TotalParkingArea is a plot value. It is grouped rather than summed, so it
                ' appears once per row and is not multiplied by the number of use rows.
                lsbSQLString.Append(" Group By BU.BuildingUse, BU.BuildingSubUse, SP.TotalParkingArea,SB.BuildingId, SP.TotalParkingArea  ")
            End If

            ' Returns Nothing on failure, because the Catch below assigns no result.
            GetBuildingUseByProposalId = GetData(lsbSQLString.ToString, , , "TCDataSource").Tables(0)

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GetBuildingUseByProposalId", Ex.Message)
        Finally
            lsbSQLString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies a B_SanctionPlots row into this object by column name. The row must carry every
    ''' column read below, as the select in GetSanctionPlots and the Select * in SaveAuhtorityData
    ''' do. A missing column throws ArgumentException, and a DBNull in a numeric or date column
    ''' throws on conversion. Either one stops the copy part-way, with earlier fields already
    ''' overwritten, and the exception goes to the caller.
    ''' </summary>
    Friend Sub Ini_PlotData(ByVal pyDataRow As DataRow)

        ' Assignments go through the properties, whose setters only store the value, so their
        ' order does not matter.
        Me.PlotID = pyDataRow("PlotId")
        Me.ProposalID = pyDataRow("ProposalId")
        Me.CreatedOn = pyDataRow("CreatedOn")
        Me.LastModified = pyDataRow("LastModified")
        Me.PlotNo = pyDataRow("PlotNo")
        ' The stored number is converted to the enum implicitly; a number with no named member
        ' still converts.
        Me.PlotUse = pyDataRow("PlotUse")
        Me.PlotSubUse = pyDataRow("PlotSubUse")
        Me.GrossPlotArea = pyDataRow("GrossPlotArea")
        Me.NetPlotArea = pyDataRow("NetPlotArea")
        Me.NetPlotArea_Plus_Addition = pyDataRow("NetPlotArea_Plus_Addition")
        Me.Average_PlotWidth = pyDataRow("Average_PlotWidth")
        Me.Average_PlotDepth = pyDataRow("Average_PlotDepth")
        Me.Internal_RoadArea = pyDataRow("Internal_RoadArea")
        Me.Excess_Coverage = pyDataRow("Excess_Coverage")
        Me.Excess_Tenement = pyDataRow("Excess_Tenement")
        Me.ClubHouse_Area = pyDataRow("ClubHouse_Area")
        Me.Slum_TDRArea = pyDataRow("Slum_TDRArea")
        Me.Amenity_TDRArea = pyDataRow("Amenity_TDRArea")
        Me.Existing_StructureArea = pyDataRow("Existing_StructureArea")
        Me.Surrendered_Area = pyDataRow("Surrendered_Area")
        Me.TemporaryConstArea = pyDataRow("TemporaryConstArea")
        Me.ExtraFSI = pyDataRow("ExtraFSI")
        Me.AdditionalFSI = pyDataRow("AdditionalFSI")
        Me.Hardship_Area = pyDataRow("Hardship_Area")
        Me.SubStructure_No = pyDataRow("SubStructure_No")
        Me.SubStructure_Area = pyDataRow("SubStructure_Area")
        Me.Podium = pyDataRow("Podium")
        Me.IndUnit_No = pyDataRow("IndUnit_No")
        Me.ReadyRecknorRate = pyDataRow("ReadyRecknorRate")
        ' SaveAuhtorityData overwrites this right after calling here, so the loaded copy marker
        ' matters only to callers of GetSanctionPlots.
        Me.IsCheckBy = pyDataRow("IsCheckBy")
        Me.IsthereAnyBasement = pyDataRow("IsthereAnyBasement")
        Me.Radarodacolumn = pyDataRow("Radarodacolumn")
        Me.Radarodabasement = pyDataRow("Radarodabasement")
        Me.Excess_Balacony = pyDataRow("Excess_Balacony")
        Me.BalancePlotArea = pyDataRow("BalancePlotArea")
        Me.TotalCoverage = pyDataRow("TotalCoverage")
        Me.ScrutinyDate = pyDataRow("ScrutinyDate")
        Me.Consume_FSI = pyDataRow("Consume_FSI")
        Me.Perm_FSI = pyDataRow("Perm_FSI")
        Me.Perm_FSI_Area = pyDataRow("Perm_FSI_Area")
        Me.Existing_FSI = pyDataRow("Existing_FSI")
        Me.Amenity_Area = pyDataRow("Amenity_Area")
        Me.Openspace_Area = pyDataRow("Openspace_Area")
        Me.DPRoad_Area = pyDataRow("DPRoad_Area")
        Me.Roadwidening_Area = pyDataRow("Roadwidening_Area")
        Me.Reservation_Area = pyDataRow("Reservation_Area")
        Me.Vshafthardship_Area = pyDataRow("Vshafthardship_Area")
        Me.NoOfSheets = pyDataRow("NoOfSheets")
        Me.Total_BasementArea = pyDataRow("Total_BasementArea")
        Me.BasementStore = pyDataRow("BasementStore")
        Me.TotalParkingArea = pyDataRow("TotalParkingArea")
        Me.Excess_Balcony_Area = pyDataRow("Excess_Balcony_Area")
        Me.ExcavationPerFooting = pyDataRow("ExcavationPerFooting")
        Me.ExcavationforBasement = pyDataRow("ExcavationforBasement")
        Me.PROP_FSI = pyDataRow("PROP_FSI")
        Me.PROP_BUA = pyDataRow("PROP_BUA")
        Me.FrontageArea = pyDataRow("FrontageArea")
        Me.PROPOSED_PAID_FSI = pyDataRow("PROPOSED_PAID_FSI")
        Me.DEMOLITION_AREA = pyDataRow("DEMOLITION_AREA")
        Me.PlotAreaForOtherUse = pyDataRow("PlotAreaForOtherUse")
        Me.ResidentialFSI = pyDataRow("ResidentialFSI")
        Me.CommercialFSI = pyDataRow("CommercialFSI")
        Me.IndustrialFSI = pyDataRow("IndustrialFSI")
        Me.SpecialFSI = pyDataRow("SpecialFSI")
        Me.LengthOfBuildWall = pyDataRow("LengthOfBuildWall")
        ' The column HeightOfBuildWall feeds the property with the longer name.
        Me.HeightOfBuildingWall = pyDataRow("HeightOfBuildWall")
        Me.Prop_PlotArea_Resi = pyDataRow("Prop_PlotArea_Resi")
        Me.Prop_PlotArea_NonResi = pyDataRow("Prop_PlotArea_NonResi")
        Me.Prop_Paid_BUArea = pyDataRow("Prop_Paid_BUArea")
        Me.Exsit_BUArea = pyDataRow("Exsit_BUArea")
        Me.Excess_Terrace = pyDataRow("Excess_Terrace")
        Me.PFront = pyDataRow("PFront")
        Me.PRear = pyDataRow("PRear")
        Me.PSide1 = pyDataRow("PSide1")
        Me.PSide2 = pyDataRow("PSide2")
        Me.MortgageBuitUp = pyDataRow("MortgageBuitUp")
        Me.MortgageLandArea = pyDataRow("MortgageLandArea")
        Me.NoOfTree = pyDataRow("NoOfTree")
        Me.MortgageDwellingUnit = pyDataRow("MortgageDwellingUnit")
        Me.NO_RWHP = pyDataRow("NO_RWHP")
        Me.Vacant_PlotArea = pyDataRow("Vacant_PlotArea")
        Me.NoOfBorewell = pyDataRow("NoOfBorewell")
        Me.PREMIUM_FSI = pyDataRow("PREMIUM_FSI")
        Me.PROPPREMIUM_FSI_AREA = pyDataRow("PROPPREMIUM_FSI_AREA")
        Me.PERM_COVERAGE = pyDataRow("PERM_COVERAGE")
        Me.PERM_COVERAGE_AREA = pyDataRow("PERM_COVERAGE_AREA")
        Me.LANDUSEZONE = pyDataRow("LANDUSEZONE")
        Me.INTENSITYZONE = pyDataRow("INTENSITYZONE")
        Me.PROP_COVERAGEPERC = pyDataRow("PROP_COVERAGEPERC")
        Me.AbuttingRoadWidth = pyDataRow("AbuttingRoadWidth")
        Me.FireOHTankNos = pyDataRow("FireOHTankNos")
        Me.FireUGTankNos = pyDataRow("FireUGTankNos")
        Me.AeroDistFunnel = pyDataRow("AeroDistFunnel")
        Me.AeroDistTransitionalArea = pyDataRow("AeroDistTransitionalArea")
        Me.PlottedArea = pyDataRow("PlottedArea")
        Me.LigArea = pyDataRow("LigArea")
        Me.EwsArea = pyDataRow("EwsArea")
        Me.ProvligEwsArea = pyDataRow("ProvligEwsArea")
        Me.LeftOwnersLandArea = pyDataRow("LeftOwnersLandArea")
        Me.RoadArea = pyDataRow("RoadArea")
        Me.LabourAelfreArea = pyDataRow("LabourAelfreArea")
        Me.ShoppingCentreArea = pyDataRow("ShoppingCentreArea")
        Me.SchoolArea = pyDataRow("SchoolArea")
        Me.SiteforBusAuto = pyDataRow("SiteforBusAuto")
        Me.SocialInfraArea = pyDataRow("SocialInfraArea")
        Me.ResiCommArea = pyDataRow("ResiCommArea")
        Me.OTHERAMENITYAREA = pyDataRow("OTHERAMENITYAREA")
        Me.GreenbeltArea = pyDataRow("GreenbeltArea")
        Me.OrganizedOpenSpaceArea = pyDataRow("OrganizedOpenSpaceArea")
        Me.UtilityArea = pyDataRow("UtilityArea")
        Me.AgriProduceArea = pyDataRow("AgriProduceArea")
        Me.TotalLayoutArea = pyDataRow("TotalLayoutArea")
        ' Passes through the Double property into the Integer field, so a fractional stored value
        ' is rounded.
        Me.NOOFSUBDIVPLOT = pyDataRow("NOOFSUBDIVPLOT")
        Me.PaidDwellUnitSlab1 = pyDataRow("PaidDwellUnitSlab1")
        Me.PaidDwellUnitSlab2 = pyDataRow("PaidDwellUnitSlab2")
        Me.PaidDwellUnitSlab3 = pyDataRow("PaidDwellUnitSlab3")
        Me.PaidDwellUnitSlab4 = pyDataRow("PaidDwellUnitSlab4")
        ' PlotStructure and the columns after it sit at the end of both the select list and the
        ' insert list.
        Me.PlotStructure = pyDataRow("PlotStructure")

        Me.NoOfSepticTanks = pyDataRow("NoOfSepticTanks")
        Me.NumOfLIGUnits = pyDataRow("NumOfLIGUnits")
        Me.NumOfEWSUnits = pyDataRow("NumOfEWSUnits")
        Me.LIGBuiltUpArea = pyDataRow("LIGBuiltUpArea")
        Me.EWSBuiltUpArea = pyDataRow("EWSBuiltUpArea")
        Me.PermTDRArea = pyDataRow("PermTDRArea")
        Me.PropTDRArea = pyDataRow("PropTDRArea")
        Me.BalanceTDRArea = pyDataRow("BalanceTDRArea")


    End Sub

    '=========================================='Public Function-Update Master data'======================================================

    Public Function UpdatePlotData()
        ' Writes this object's fields back to the row with this PlotID. CreatedOn and IsCheckBy
        ' are not in the SET list, so they keep their stored values;
        ' IsCheckBy changes only through UpdateIscheckby. The SET list, the insert lists in
        ' SaveSanctionPlots and the reads in Ini_PlotData are kept separately. A new column has to
        ' be added to all of them.
        Dim lsbSQLString As New StringBuilder(500)
        Try

            ' Each SET pair names its column, so the order here does not matter, unlike in the
            ' insert. PlotID is never in the list, so this method cannot change the key.
            lsbSQLString.Append(" UPDate B_SanctionPlots set  ").
                Append(" ProposalID =  ").Append(mlProposalID).Append(",").
                Append(" LastModified =  ").Append(clsFunctions.GetQuote(mdtLastModified)).Append(",").
                Append(" PlotNo =  ").Append(clsFunctions.GetQuote(msPlotNo)).Append(",").
                Append(" PlotUse =  ").Append(clsFunctions.GetQuote(menPlotUse)).Append(",").
                Append(" PlotSubUse =  ").Append(clsFunctions.GetQuote(menPlotSubUse)).Append(",").
                Append(" GrossPlotArea =  ").Append(mdGrossPlotArea).Append(",").
                Append(" NetPlotArea =  ").Append(mdNetPlotArea).Append(",").
                Append(" NetPlotArea_Plus_Addition =  ").Append(mdNetPlotArea_Plus_Addition).Append(",").
                Append(" Average_PlotWidth =  ").Append(mdAverage_PlotWidth).Append(",").
                Append(" Average_PlotDepth =  ").Append(mdAverage_PlotDepth).Append(",").
                Append(" Internal_RoadArea =  ").Append(mdInternal_RoadArea).Append(",").
                Append(" Excess_Coverage =  ").Append(mdExcess_Coverage).Append(",").
                Append(" Excess_Tenement =  ").Append(mdExcess_Tenement).Append(",").
                Append(" ClubHouse_Area =  ").Append(mdClubHouse_Area).Append(",").
                Append(" Slum_TDRArea =  ").Append(mdSlum_TDRArea).Append(",").
                Append(" Amenity_TDRArea =  ").Append(mdAmenity_TDRArea).Append(",").
                Append(" Existing_StructureArea =  ").Append(mdExisting_StructureArea).Append(",").
                Append(" Surrendered_Area =  ").Append(mdSurrendered_Area).Append(",").
                Append(" TemporaryConstArea =  ").Append(mdTemporaryConstArea).Append(",").
                Append(" ExtraFSI =  ").Append(mdExtraFSI).Append(",").
                Append(" AdditionalFSI =  ").Append(mdAdditionalFSI).Append(",").
                Append(" Hardship_Area =  ").Append(mdHardship_Area).Append(",").
                Append(" SubStructure_No =  ").Append(clsFunctions.GetQuote(msSubStructure_No)).Append(",").
                Append(" SubStructure_Area =  ").Append(mdSubStructure_Area).Append(",").
                Append(" Podium =  ").Append(mdPodium).Append(",").
                Append(" IndUnit_No =  ").Append(clsFunctions.GetQuote(msIndUnit_No)).Append(",").
                Append(" ReadyRecknorRate =  ").Append(mdReadyRecknorRate).Append(",").
                Append(" IsthereAnyBasement= ").Append(miIsthereAnyBasement).Append(",").
                Append(" Radarodacolumn= ").Append(mdRadarodacolumn).Append(",").
                Append(" Radarodabasement= ").Append(mdRadarodabasement).Append(",").
                Append(" Excess_Balacony= ").Append(mdExcess_Balacony).Append(",").
                Append(" BalancePlotArea= ").Append(mdBalancePlotArea).Append(",").
                Append(" TotalCoverage= ").Append(mdTotalCoverage).Append(",").
                Append(" Consume_FSI= ").Append(mdConsume_FSI).Append(",").
                Append(" Perm_FSI= ").Append(mdPerm_FSI).Append(",").
                Append(" Perm_FSI_Area= ").Append(mdPerm_FSI_Area).Append(",").
                Append(" Existing_FSI= ").Append(mdExisting_FSI).Append(",").
                Append(" Amenity_Area= ").Append(mdAmenity_Area).Append(",").
                Append(" Openspace_Area= ").Append(mdOpenspace_Area).Append(",").
                Append(" DPRoad_Area= ").Append(mdDPRoad_Area).Append(",").
                Append(" Roadwidening_Area= ").Append(mdRoadwidening_Area).Append(",").
                Append(" Reservation_Area= ").Append(mdReservation_Area).Append(",").
                Append(" Vshafthardship_Area= ").Append(mdVshafthardship_Area).Append(",").
                Append(" NoOfSheets= ").Append(miNoOfSheets).Append(",").
                Append(" Excess_Balcony_Area= ").Append(mdExcess_Balcony_Area).Append(",").
                Append(" TotalParkingArea= ").Append(mdTotalParkingArea).Append(",").
                Append(" Total_BasementArea= ").Append(mdTotal_BasementArea).Append(",").
                Append(" BasementStore = ").Append(mdBasementStore).Append(",").
                Append(" ExcavationPerFooting = ").Append(mdExcavationPerFooting).Append(",").
                Append(" ExcavationforBasement = ").Append(mdExcavationforBasement).Append(",").
                Append(" PROP_BUA = ").Append(mdPROP_BUA).Append(",").
                Append(" PROP_FSI = ").Append(mdPROP_FSI).Append(",").
                Append(" FrontageArea = ").Append(mdFrontageArea).Append(",").
                Append(" ScrutinyDate= ").Append(clsFunctions.GetQuote(mdtScrutinyDate)).Append(",").
                Append(" PROPOSED_PAID_FSI = ").Append(mdPROPOSED_PAID_FSI).Append(",").
                Append(" PlotAreaForOtherUse = ").Append(mdPlotAreaForOtherUse).Append(",").
                Append(" ResidentialFSI = ").Append(mdResidentialFSI).Append(",").
                Append(" CommercialFSI = ").Append(mdCommercialFSI).Append(",").
                Append(" IndustrialFSI = ").Append(mdIndustrialFSI).Append(",").
                Append(" SpecialFSI = ").Append(mdSpecialFSI).Append(",").
                Append(" LengthOfBuildWall = ").Append(mdLengthOfBuildWall).Append(",").
                Append(" HeightOfBuildWall = ").Append(mdHeightOfBuildingWall).Append(",").
                Append(" Prop_PlotArea_Resi = ").Append(mdProp_PlotArea_Resi).Append(",").
                Append(" Prop_PlotArea_NonResi = ").Append(mdProp_PlotArea_NonResi).Append(",").
                Append(" Prop_Paid_BUArea = ").Append(mdProp_Paid_BUArea).Append(",").
                Append(" Exsit_BUArea = ").Append(mdExsit_BUArea).Append(",").
                Append(" Excess_Terrace = ").Append(mdExcess_Terrace).Append(",").
                Append(" PFront = ").Append(mdPFront).Append(",").
                Append(" PRear = ").Append(mdPRear).Append(",").
                Append(" PSide1 = ").Append(mdPSide1).Append(",").
                Append(" PSide2 = ").Append(mdPSide2).Append(",").
                Append(" MortgageBuitUp = ").Append(mdMortgageBuitUp).Append(",").
                Append(" MortgageLandArea = ").Append(mdMortgageLandArea).Append(",").
                Append(" NoOfTree = ").Append(miNoOfTree).Append(",").
                Append(" MortgageDwellingUnit = ").Append(miMortgageDwellingUnit).Append(",").
                Append(" NO_RWHP = ").Append(miNO_RWHP).Append(",").
                Append(" Vacant_PlotArea = ").Append(mdVacant_PlotArea).Append(",").
                Append(" NoOfBorewell = ").Append(miNoOfBorewell).Append(",").
                Append(" PROPPREMIUM_FSI_AREA = ").Append(mdPROPPREMIUM_FSI_AREA).Append(",").
                Append(" PREMIUM_FSI = ").Append(mdPREMIUM_FSI).Append(",").
                Append(" PERM_COVERAGE = ").Append(mdPERM_COVERAGE).Append(",").
                Append(" PERM_COVERAGE_AREA = ").Append(mdPERM_COVERAGE_AREA).Append(",").
                Append(" LANDUSEZONE = ").Append(miLANDUSEZONE).Append(",").
                Append(" INTENSITYZONE = ").Append(miINTENSITYZONE).Append(",").
                Append(" PROP_COVERAGEPERC = ").Append(mdPROP_COVERAGEPERC).Append(",").
                Append(" AbuttingRoadWidth = ").Append(mdAbuttingRoadWidth).Append(",").
                Append(" FireOHTankNos = ").Append(miFireOHTankNos).Append(",").
                Append(" FireUGTankNos = ").Append(miFireUGTankNos).Append(",").
                Append(" AeroDistFunnel = ").Append(AeroDistFunnel).Append(",").
                Append(" AeroDistTransitionalArea = ").Append(AeroDistTransitionalArea).Append(",").
                Append(" PlottedArea = ").Append(mdPlottedArea).Append(",").
                Append(" LigArea = ").Append(mdLigArea).Append(",").
                Append(" EwsArea = ").Append(mdEwsArea).Append(",").
                Append(" ProvligEwsArea = ").Append(mdProvligEwsArea).Append(",").
                Append(" LeftOwnersLandArea = ").Append(mdLeftOwnersLandArea).Append(",").
                Append(" RoadArea = ").Append(mdRoadArea).Append(",").
                Append(" LabourAelfreArea = ").Append(mdLabourAelfreArea).Append(",").
                Append(" ShoppingCentreArea = ").Append(mdShoppingCentreArea).Append(",").
                Append(" SchoolArea = ").Append(mdSchoolArea).Append(",").
                Append(" SiteforBusAuto = ").Append(mdSiteforBusAuto).Append(",").
                Append(" SocialInfraArea = ").Append(mdSocialInfraArea).Append(",").
                Append(" ResiCommArea = ").Append(mdResiCommArea).Append(",").
                Append(" OTHERAMENITYAREA = ").Append(mdOTHERAMENITYAREA).Append(",").
                Append(" GreenbeltArea = ").Append(mdGreenbeltArea).Append(",").
                Append(" OrganizedOpenSpaceArea = ").Append(mdOrganizedOpenSpaceArea).Append(",").
                Append(" UtilityArea = ").Append(mdUtilityArea).Append(",").
                Append(" AgriProduceArea = ").Append(mdAgriProduceArea).Append(",").
                Append(" TotalLayoutArea = ").Append(mdTotalLayoutArea).Append(",").
                Append(" NOOFSUBDIVPLOT = ").Append(mdNOOFSUBDIVPLOT).Append(",").
                Append(" PaidDwellUnitSlab1 = ").Append(mdPaidDwellUnitSlab1).Append(",").
                Append(" PaidDwellUnitSlab2 = ").Append(mdPaidDwellUnitSlab2).Append(",").
                Append(" PaidDwellUnitSlab3 = ").Append(mdPaidDwellUnitSlab3).Append(",").
                Append(" PaidDwellUnitSlab4 = ").Append(mdPaidDwellUnitSlab4).Append(",").
                Append(" PlotStructure = ").Append(PlotStructure).Append(",").
                Append(" NoOfSepticTanks = ").Append(NoOfSepticTanks).Append(",").
                Append(" NumOfLIGUnits = ").Append(NumOfLIGUnits).Append(",").
                Append(" NumOfEWSUnits = ").Append(NumOfEWSUnits).Append(",").
                Append(" LIGBuiltUpArea = ").Append(LIGBuiltUpArea).Append(",").
                Append(" EWSBuiltUpArea = ").Append(EWSBuiltUpArea).Append(",").
                Append(" PermTDRArea = ").Append(PermTDRArea).Append(",").
                Append(" PropTDRArea = ").Append(PropTDRArea).Append(",").
                Append(" BalanceTDRArea = ").Append(BalanceTDRArea).Append(",").
                Append(" DEMOLITION_AREA = ").Append(mdDEMOLITION_AREA)
            ' The WHERE uses only mlPlotID, so the object must hold a saved or loaded id. With
            ' another plot's id in it, that plot's row is overwritten.
            lsbSQLString.Append(" where PlotID = ").Append(mlPlotID)


            ' Runs without a BeginTrans of its own in this method.
            UpdateData(lsbSQLString.ToString, "TCDataSource")

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "UpdatePlotData", Ex.Message)
            ' Unlike the rest of the class, the error is rethrown after logging, so callers
            ' receive the exception.
            Throw (Ex)
        Finally

            lsbSQLString = Nothing
        End Try
    End Function

    '====================================='Public Function-Delete Plot Data'==============================================
    Public Function DeleteplotData(ByVal plProposalID As Long, Optional ByVal plPlotID As Long = -1)
        Dim lblnInTrans As Boolean
        Dim lsSQL As String
        Try
            lblnInTrans = BeginTrans
            ' Without a plot id, this removes every plot row of the proposal, Final and
            ' ByAuthority copies alike. Only B_SanctionPlots rows are named; this method does not
            ' touch the buildings, uses, floors and units that SaveAuhtorityData creates for a
            ' plot.
            lsSQL = "Delete from B_SanctionPlots where ProposalId = " & plProposalID
            ' Only a positive id narrows the delete; the default -1, or 0, keeps the whole
            ' proposal selected. DeleteplotData(7) clears proposal 7. DeleteplotData(7, 31)
            ' removes just plot 31, and only if it belongs to proposal 7.
            If plPlotID > 0 Then
                lsSQL = lsSQL & " And PlotId=" & plPlotID
            End If
            Call DeleteData(lsSQL.ToString, "TCDataSource")
            ' Committed after the single delete. A failed delete is rolled back and logged in the
            ' Catch, not rethrown, and the return value is the same either way.
            CommitTrans(lblnInTrans)

        Catch Ex As Exception
            ' Logged under the name Delete rather than the method's own name.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "Delete", Ex.Message)
            Call RollBackTrans(lblnInTrans)
        Finally
            lsSQL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Copies a Final plot and its whole tree into a new ByAuthority copy inside one
    ''' BeginTrans/CommitTrans pair. Each level is saved before its children, because the children
    ''' are re-parented to the new id read back from their parent. The old ids are kept only to
    ''' fetch the next level down. On return this object holds the new plot.
    ''' </summary>
    Public Function SaveAuhtorityData(ByVal plProposalID As Long, ByVal plPlotID As Long, ByVal penIsCheckBy As clsEnums.enPlotDetails)
        Dim lblnInTrans As Boolean
        Dim lsSQL As String
        Dim lmdsDataOld As DataSet
        Dim lmdsDataNew As DataSet
        Dim lmdsDataNew1 As DataSet, lmdsDataOld_Buld As DataSet
        ' The ids here are Integer although PlotID is Long. Option Strict Off converts them
        ' implicitly, and a value beyond the Integer range throws an overflow.
        Dim liOldPlotId, liNewPlotId As Integer
        Dim liOldBuildingId, liNewBuildingId, liI As Integer
        Dim lobjSanctionBuilding As B_SanctionBuildings, lobjOldBuilding As B_SanctionBuildings
        Dim lobjBuildingUse As B_SanctionBuildingUse, lmdsOldBuildingUseData_New As DataSet, liOldBuildingUseId, liNewBuildingUseId As Integer
        Dim liJ As Integer, lmdsData_Floors As DataSet, liNewFloorId, liOldFloorId As Integer
        Dim lobjFloors As B_SanctionFloors
        Dim lobjSanctionUnits As B_SanctionUnits, lmdsFloorUnit As DataSet, liK As Integer, liL As Integer
        Try

            ' Checks whether the target copy exists. If any plot of the proposal already has this
            ' IsCheckBy, the method leaves at once, before any transaction starts, so repeating
            ' the call does not make a second copy.
            lsSQL = "Select * from  B_SanctionPlots where ProposalID = " & plProposalID & " And IsCheckBy=" & penIsCheckBy
            lmdsDataOld = GetData(lsSQL.ToString, , , "TCDataSource")
            ' Exit Function here returns Nothing and writes nothing.
            If lmdsDataOld.Tables(0).Rows.Count > 0 Then
                Exit Function
            End If

            ' The transaction opens only after the check, so the early exit has nothing to roll
            ' back.
            lblnInTrans = BeginTrans

            ' The source is the Final row of the given plot. The proposal must match too, so a
            ' plot id from another proposal finds nothing.
            lsSQL = "Select * from  B_SanctionPlots where PlotID = " & plPlotID & " And ProposalId=" & plProposalID & " And IsCheckBy=" & clsEnums.enPlotDetails.Final

            lmdsDataOld = GetData(lsSQL.ToString, , , "TCDataSource")

            If lmdsDataOld.Tables(0).Rows.Count > 0 Then
                ' Loading into Me overwrites this object; from here on its fields describe the
                ' copy being made.
                Call Ini_PlotData(lmdsDataOld.Tables(0).Rows(0))
                ' The old id is saved before PlotID is cleared, because it is needed to find the
                ' source plot's buildings.
                liOldPlotId = Me.PlotID
                Me.PlotID = 0
                ' The copy is always marked ByAuthority; penIsCheckBy is used only in the
                ' existence check above.
                Me.IsCheckBy = clsEnums.enPlotDetails.ByAuthority
                ' SaveSanctionPlots logs and swallows its own errors and returns -1; that value
                ' stops the copy here and the whole transaction is rolled back.
                If SaveSanctionPlots() = -1 Then
                    Throw New Exception("Plot copy was not saved")
                End If
                ' SaveSanctionPlots stored the new id in mlPlotID, and the buildings are
                ' re-parented to it.
                liNewPlotId = Me.PlotID

                lsSQL = ""
                ' Buildings are read by the source plot's id, which still holds the Final tree.
                lsSQL = "Select * from B_SanctionBuildings Where PlotID=" & liOldPlotId
                lmdsDataOld_Buld = GetData(lsSQL.ToString, , , "TCDataSource")
                If lmdsDataOld_Buld.Tables(0).Rows.Count > 0 Then
                    For liI = 0 To lmdsDataOld_Buld.Tables(0).Rows.Count - 1
                        ' A fresh building object per row. The source row is loaded and its id
                        ' kept, then the id is cleared and the plot switched before saving under
                        ' the new plot.
                        lobjOldBuilding = New B_SanctionBuildings()
                        lobjOldBuilding.Ini_BuildingDetails(lmdsDataOld_Buld.Tables(0).Rows(liI))
                        liOldBuildingId = lobjOldBuilding.BuildingId

                        lobjOldBuilding.BuildingId = 0
                        lobjOldBuilding.PlotId = liNewPlotId
                        lobjOldBuilding.SaveSanctionBuildings()
                        ' The building id is read back from the object after the save, and every
                        ' use and floor below is tied to it.
                        liNewBuildingId = lobjOldBuilding.BuildingId

                        ' One use object serves all use rows of this building; Ini_BuildingUse
                        ' reloads it on each pass.
                        lobjBuildingUse = New B_SanctionBuildingUse()
                        ' Uses are fetched by the source building id, not the new one, so freshly
                        ' copied rows are never read back into this loop.
                        lmdsOldBuildingUseData_New = lobjBuildingUse.GetSantionBuildingUse(liOldBuildingId)
                        If lmdsOldBuildingUseData_New.Tables(0).Rows.Count > 0 Then
                            For liJ = 0 To lmdsOldBuildingUseData_New.Tables(0).Rows.Count - 1
                                lobjBuildingUse.Ini_BuildingUse(lmdsOldBuildingUseData_New.Tables(0).Rows(liJ))
                                liOldBuildingUseId = lobjBuildingUse.BuildingUseId

                                lobjBuildingUse.BuildingId = liNewBuildingId
                                lobjBuildingUse.BuildingUseId = 0
                                lobjBuildingUse.SaveSanctionBuildingUse()
                                liNewBuildingUseId = lobjBuildingUse.BuildingUseId


                                lobjFloors = New B_SanctionFloors()
                                ' Floors are fetched by source building and source use, so each
                                ' floor is copied once, under the copy of the use it belonged to.
                                lmdsData_Floors = lobjFloors.GetBuildingFloors(liOldBuildingId, , liOldBuildingUseId)
                                If lmdsData_Floors.Tables(0).Rows.Count > 0 Then
                                    For liK = 0 To lmdsData_Floors.Tables(0).Rows.Count - 1
                                        lobjFloors.Ini_FloorDetails(lmdsData_Floors.Tables(0).Rows(liK))
                                        liOldFloorId = lobjFloors.FloorId
                                        ' The source floor id is kept for the unit lookup before
                                        ' FloorId is cleared. The parent ids below point the saved
                                        ' floor at the new building and use.
                                        lobjFloors.FloorId = 0

                                        lobjFloors.BuildingId = liNewBuildingId
                                        lobjFloors.BuildingUseId = liNewBuildingUseId
                                        lobjFloors.SaveSanctionFloors()
                                        liNewFloorId = lobjFloors.FloorId

                                        lobjSanctionUnits = New B_SanctionUnits()
                                        ' Units are read by the source floor id and saved under
                                        ' the new floor id.
                                        lmdsFloorUnit = lobjSanctionUnits.GetUnitsOnFloor(liOldFloorId)
                                        If lmdsFloorUnit.Tables(0).Rows.Count > 0 Then
                                            For liL = 0 To lmdsFloorUnit.Tables(0).Rows.Count - 1
                                                lobjSanctionUnits.Ini_FlatDetails(lmdsFloorUnit.Tables(0).Rows(liL))
                                                lobjSanctionUnits.FloorId = liNewFloorId
                                                ' UnitId is cleared after Ini_FlatDetails on each
                                                ' pass, in the same way as the ids at the levels
                                                ' above.
                                                lobjSanctionUnits.UnitId = 0
                                                lobjSanctionUnits.SaveSanctionUnits()
                                            Next
                                        End If

                                        lobjSanctionUnits = Nothing

                                    Next
                                End If
                                lobjFloors = Nothing

                            Next
                        End If
                    Next

                End If
            Else
                ' No Final row exists for this plot. ProposalID is set to 0 as the miss marker,
                ' and the empty transaction is still committed below.
                Me.mlProposalID = 0
            End If

            ' The commit follows the deepest loop. An exception at any level, including the one
            ' raised for a failed plot save, skips it and rolls back in the Catch.
            CommitTrans(lblnInTrans)

        Catch Ex As Exception
            ' Logged under a different module name from the rest of the class; the error is not
            ' rethrown.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Save Authority Data", "SaveAuhtorityData", Ex.Message)
            Call RollBackTrans(lblnInTrans)
        Finally
            lsSQL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Writes two columns of one plot directly, without a transaction and without loading the
    ''' object; failures are only logged.
    ''' </summary>
    Public Function UpdateHardshipbyPlotId(ByVal iPlotId As Integer, ByVal dHardshipArea As Double, ByVal dIsthereAnyBasement As Short)
        Dim lsSQL As String

        Try
            ' This object's own Hardship_Area and IsthereAnyBasement fields are not changed. A
            ' later UpdatePlotData on an object loaded earlier writes its older values back over
            ' these.
            lsSQL = " Update B_SanctionPlots Set Hardship_Area=" & dHardshipArea & " , IsthereAnyBasement =" & dIsthereAnyBasement & " Where PlotId=" & iPlotId
            UpdateData(lsSQL.ToString, "TCDataSource")

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "UpdateHardshipbyPlotId", Ex.Message)
        End Try

    End Function


    '========================================'Public Function-Check Data Availability'====================================

    Public Function CheckSanctionDataAvailability(ByVal plProposalID As Long, ByVal penIsCheckBy As clsEnums.enPlotDetails) As enCheckSanctionData

        Dim lmdsDataNew As DataSet, lmdsData_Buld As DataSet, liI As Integer
        Dim lmdsData_Floors As DataSet, liPlotId As Integer, liBuildingId As Integer, liFloorId As Integer
        Dim sql As New StringBuilder(500)

        Try

            ' Looks at the first plot only, then at its buildings in the order returned. Any
            ' building with a floor gives All_Data_Available at once; if the last building is
            ' reached with no floor found, the result is Floors_Not_Available. Example: building A
            ' without floors and B with floor 12 give All_Data_Available when B is checked. A and
            ' B both without floors give Floors_Not_Available.
            sql.Append(" Select PlotId from B_SanctionPlots ")

            sql.Append(" where ProposalID = ").Append(plProposalID)

            ' The copy value is used exactly as given, with no None-to-Final substitution. Passing
            ' None matches only rows stored with None's value.
            sql.Append(" AND  IsCheckBy = ").Append(penIsCheckBy)

            lmdsDataNew = GetData(sql.ToString, , , "TCDataSource")
            If lmdsDataNew.Tables(0).Rows.Count = 0 Then
                Return enCheckSanctionData.None
            Else
                ' Only the first matching plot is checked; a second plot of the same copy is
                ' ignored.
                liPlotId = lmdsDataNew.Tables(0).Rows(0)("PlotId")
                sql = Nothing
                sql = New StringBuilder(500)
                sql.Append("Select BuildingId from B_SanctionBuildings Where PlotID=").Append(liPlotId)
                lmdsData_Buld = GetData(sql.ToString, , , "TCDataSource")
                If lmdsData_Buld.Tables(0).Rows.Count > 0 Then
                    For liI = 0 To lmdsData_Buld.Tables(0).Rows.Count - 1
                        sql = Nothing
                        sql = New StringBuilder(500)
                        liBuildingId = lmdsData_Buld.Tables(0).Rows(liI)("BuildingId")
                        ' Floors are looked up by building only, whatever use they belong to.
                        sql.Append("Select FloorId from B_SanctionFloors Where BuildingId=").Append(liBuildingId)
                        lmdsData_Floors = GetData(sql.ToString, , , "TCDataSource")
                        If lmdsData_Floors.Tables(0).Rows.Count > 0 Then
                            liFloorId = lmdsData_Floors.Tables(0).Rows(0)("FloorId")
                            Return enCheckSanctionData.All_Data_Available
                        Else
                            ' Reached only for a building without floors. The test waits for the
                            ' last building, so an earlier building without floors does not end
                            ' the search.
                            If liI = lmdsData_Buld.Tables(0).Rows.Count - 1 Then
                                ' liFloorId is assigned only just before a return, so it is still
                                ' 0 when this runs, and this path returns Floors_Not_Available.
                                If liFloorId > 0 Then
                                    Return enCheckSanctionData.All_Data_Available
                                Else
                                    Return enCheckSanctionData.Floors_Not_Available
                                End If

                            End If


                        End If
                        lmdsData_Floors = Nothing
                    Next
                Else
                    ' The plot has no building rows.
                    Return enCheckSanctionData.Bulding_Not_Available
                End If

            End If

        Catch Ex As Exception
            ' On failure the function ends without a Return and yields None.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "CheckSanctionDataAvailability", Ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Moves one plot row to another copy by rewriting its IsCheckBy. Only the plot row changes;
    ''' its buildings follow because every query here reaches them through PlotId. The parameter is
    ''' a Short, so callers pass the enum's numeric value.
    ''' </summary>
    Public Function UpdateIscheckby(ByVal iPlotId As Integer, ByVal penIsCheckBy As Short)
        Dim lsSQL As String
        Try
            lsSQL = " Update B_SanctionPlots Set IsCheckBy=" & penIsCheckBy & " Where PlotId=" & iPlotId
            UpdateData(lsSQL.ToString, "TCDataSource")
        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "UpdateIscheckby", Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists every unit of one proposal copy with its floor and building, ordered by building,
    ''' floor and unit. All joins are inner, so buildings without floors and floors without units
    ''' are left out. Floors are joined by building id here, not by use.
    ''' </summary>
    Public Function GetPlotFloorDetails(ByVal iProposalId As Integer, ByVal penIsCheckBy As Short, Optional ByVal miCertificateId As Integer = -1) As DataSet
        Dim lsSQL As String
        Dim lmdsData As DataSet

        Try
            lsSQL = " Select B.BuildingId, F.FloorId, U.UnitId, B.Name, F.FloorName, U.UnitNo, U.Carpet_Area as CarpetArea, U.Type,  U.CertificateId" &
                " From B_SanctionPlots P Inner Join B_SanctionBuildings B On B.PlotId=P.PlotId" &
                " Inner Join B_SanctionFloors F On F.BuildingId=B.BuildingId" &
                " Inner join B_SanctionUnits U On U.FloorId=F.FloorId" &
                " Where P.IsCheckBy=" & penIsCheckBy & " And P.ProposalId= " & iProposalId
            ' Only a positive certificate id filters. The default -1 lists all units, certified or
            ' not.
            If miCertificateId > 0 Then
                lsSQL = lsSQL & " And U.CertificateId=" & miCertificateId
            End If
            lsSQL = lsSQL & " Order by B.BuildingId,  F.FloorId, U.UnitId ASC"

            lmdsData = GetData(lsSQL, , , "TCDataSource")
            ' On failure the Catch returns nothing, so the caller gets Nothing.
            Return lmdsData

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GetPlotFloorDetails", Ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Chooses the test in CheckUnitForCertificate. AllUnit takes the value 2 because it follows
    ''' PartUnit.
    ''' </summary>
    Public Enum enCheckTyp
        PartUnit = 1
        AllUnit
    End Enum
    ''' <summary>
    ''' PartUnit is True when at least one unit of the proposal copy carries the certificate.
    ''' AllUnit is True when the units carrying it are as many as all units. Example: 10 units with
    ''' 7 certified give True for PartUnit and False for AllUnit; 10 of 10 give True for both. With
    ''' no units, AllUnit compares 0 with 0 and returns True, and PartUnit returns False. A failure
    ''' returns False.
    ''' </summary>
    Public Function CheckUnitForCertificate(ByVal iProposalId As Integer, ByVal penIsCheckBy As Short, ByVal miCertificateId As Integer, ByVal menCheckTyp As enCheckTyp) As Boolean
        Dim lsSQL, lsSQL_All As String
        Dim lmdsData, lmdsData_Units As DataSet
        Dim lblnChk As Boolean = False

        Try
            If menCheckTyp = enCheckTyp.PartUnit Then
                lsSQL = " Select U.CertificateId From B_SanctionPlots P Inner Join B_SanctionBuildings B On B.PlotId=P.PlotId" &
                    " Inner Join B_SanctionFloors F On F.BuildingId=B.BuildingId" &
                    " Inner join B_SanctionUnits U On U.FloorId=F.FloorId" &
                    " Where P.IsCheckBy=" & penIsCheckBy & " And P.ProposalId= " & iProposalId
                lsSQL = lsSQL & " And U.CertificateId=" & miCertificateId

                lmdsData = GetData(lsSQL, , , "TCDataSource")
                If lmdsData.Tables(0).Rows.Count > 0 Then
                    lblnChk = True
                Else
                    lblnChk = False
                End If
            Else
                lsSQL = " Select U.CertificateId From B_SanctionPlots P Inner Join B_SanctionBuildings B On B.PlotId=P.PlotId" &
                        " Inner Join B_SanctionFloors F On F.BuildingId=B.BuildingId" &
                        " Inner join B_SanctionUnits U On U.FloorId=F.FloorId" &
                        " Where P.IsCheckBy=" & penIsCheckBy & " And P.ProposalId= " & iProposalId
                ' The same query as in the PartUnit branch. The difference is the second,
                ' unfiltered query below.
                lsSQL = lsSQL & " And U.CertificateId=" & miCertificateId

                lmdsData = GetData(lsSQL, , , "TCDataSource")

                lsSQL_All = " Select U.CertificateId From B_SanctionPlots P Inner Join B_SanctionBuildings B On B.PlotId=P.PlotId" &
                    " Inner Join B_SanctionFloors F On F.BuildingId=B.BuildingId" &
                    " Inner join B_SanctionUnits U On U.FloorId=F.FloorId" &
                    " Where P.IsCheckBy=" & penIsCheckBy & " And P.ProposalId= " & iProposalId

                lmdsData_Units = GetData(lsSQL_All, , , "TCDataSource")
                ' Row counts are comparable because both queries return one row per unit through
                ' the same inner joins.
                If lmdsData.Tables(0).Rows.Count = lmdsData_Units.Tables(0).Rows.Count Then
                    lblnChk = True
                Else
                    lblnChk = False
                End If

            End If


            Return lblnChk

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "CheckUnitForCertificate", Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Picks the shape of GetBuildingUseByProposalId. All, the parameter's default, groups by every
    ''' use column; Sum adds the area columns up.
    ''' </summary>
    Public Enum enCalcType
        All
        [Sum]
    End Enum
    ''' <summary>
    ''' Floors are joined through BuildingUseId, so each floor is listed once, under its own use.
    ''' With None there is no IsCheckBy filter, so Final and ByAuthority copies both come
    ''' back.
    ''' </summary>
    Public Function GetAllBuildingFloors(ByVal plProposalID As Long, Optional penIsCheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As DataSet

        Dim lmdsData_New As DataSet
        Dim lsbSQLString As New StringBuilder(500)
        Try

            ' The use-name function is called with the DBUser prefix here, while
            ' GetAllBuildingFloorsValues spells out DBO.
            lsbSQLString.Append(" Select B.BuildingId, B.BuildingHeight, B.Name,B.FrontMargin,B.RearMargin,B.Side1Margin,B.Side2Margin, U.FSI, ").
                Append(" Isnull(U.BuildingUseId,0) as BuildingUseId, ").
                Append(DBUser).Append("GetBuildingUse(U.BuildingUseId) as BuildingUse,").
                Append(" FloorId, FloorName, SlabArea, FloorHeight, NoOfUnits, ACTUALPROPFSIAREA, EXISTINGFSIAREA, FLOORBUA ").
                Append(" From B_SanctionBuildings B Inner Join B_SanctionPlots P On P.PlotId=B.PlotId ").
                Append(" Inner Join B_SanctionBuildingUse U On B.BuildingId=U.BuildingId ").
                Append(" Inner Join B_SanctionFloors F On U.BuildingUseId=F.BuildingUseId ").
                Append(" Where P.ProposalId=").Append(plProposalID)

            If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                lsbSQLString.Append(" And P.IsCheckBy=").Append(penIsCheckBy)
            End If

            ' Ordered by building, use and floor, so a caller can detect group changes by watching
            ' BuildingId and BuildingUseId.
            lsbSQLString.Append(" Order By B.BuildingId,U.BuildingUseId,F.FloorId ")

            lmdsData_New = GetData(lsbSQLString.ToString, , , "TCDataSource")

            Return lmdsData_New

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GetAllBuildingFloors", Ex.Message)
        Finally
            If lmdsData_New IsNot Nothing Then lmdsData_New.Dispose()
            lmdsData_New = Nothing
            lsbSQLString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the same rows and order as GetAllBuildingFloors, plus the sub-use name from
    ''' DBO.GetBuildingSubUse. Failures are logged under the name GetAllBuildingFloors.
    ''' </summary>
    Public Function GetAllBuildingFloorsValues(ByVal plProposalID As Long, Optional penIsCheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As DataSet

        Dim lmdsData_New As DataSet
        Dim lsbSQLString As New StringBuilder(500)
        Try

            lsbSQLString.Append(" Select B.BuildingId, B.BuildingHeight, B.Name,B.FrontMargin,B.RearMargin,B.Side1Margin,B.Side2Margin, U.FSI, ").
                Append(" Isnull(U.BuildingUseId,0) as BuildingUseId, DBO.GetBuildingUse(U.BuildingUseId) as BuildingUse,").
                Append("  DBO.GetBuildingSubUse(U.BuildingSubUse) as BuildingSubUse, FloorId, FloorName, SlabArea, FloorHeight, NoOfUnits, ACTUALPROPFSIAREA, EXISTINGFSIAREA, FLOORBUA ").
                Append(" From B_SanctionBuildings B Inner Join B_SanctionPlots P On P.PlotId=B.PlotId ").
                Append(" Inner Join B_SanctionBuildingUse U On B.BuildingId=U.BuildingId ").
                Append(" Inner Join B_SanctionFloors F On U.BuildingUseId=F.BuildingUseId ").
                Append(" Where P.ProposalId=").Append(plProposalID)

            If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                lsbSQLString.Append(" And P.IsCheckBy=").Append(penIsCheckBy)
            End If

            lsbSQLString.Append(" Order By B.BuildingId,U.BuildingUseId,F.FloorId ")

            lmdsData_New = GetData(lsbSQLString.ToString, , , "TCDataSource")

            Return lmdsData_New

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GetAllBuildingFloors", Ex.Message)
        Finally
            If lmdsData_New IsNot Nothing Then lmdsData_New.Dispose()
            lmdsData_New = Nothing
            lsbSQLString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per unit, with the floor columns repeated for each unit on the floor. Every
    ''' join is a left outer join, so a plot without buildings, a building without uses, or a use
    ''' without floors still gives a row. Such rows get the Isnull defaults: 0 for the use id, '-'
    ''' for the unit name and an empty string for unit details.
    ''' </summary>
    Public Function GetAllBuildingFloorUnits(ByVal plProposalID As Long, Optional penIsCheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As DataSet

        Dim mdsDataNew As DataSet
        Dim lsbSQLString As New StringBuilder(500)
        Try
            ' getFloorFlatCount receives 0 for a row that has no floor, through the Isnull on
            ' FloorID.
            lsbSQLString.Append(" Select SB.BuildingId, SB.BuildingHeight, SB.FrontMargin,SB.RearMargin,SB.Side1Margin,SB.Side2Margin, BU.FSI,").
                Append(" SB.Name as BuildingName, Isnull(BU.BuildingUseId,0) as BuildingUseId, DBO.GetBuildingUse(Isnull(BU.BuildingUseId,0)) as BuildingUse, SF.FloorName,").
                Append(" SlabArea, FloorHeight, ACTUALPROPFSIAREA, EXISTINGFSIAREA, FLOORBUA, ").
                Append(" ACTUALPROPFSIAREA, EXISTINGFSIAREA, FLOORBUA, ").
                Append(" DBO.getFloorFlatCount(Isnull(SF.FloorID,0)) as TotalFloorUnits, Isnull(SU.Name,'-') as UnitName, Isnull(SU.UnitDetails,'') as UnitDetails ").
                Append(" From B_SanctionPlots SP Left Outer Join B_SanctionBuildings SB On SB.PlotId=SP.PlotId ").
                Append(" Left Outer Join B_SanctionBuildingUse BU On BU.BuildingId=SB.BuildingId ").
                Append(" Left Outer Join B_SanctionFloors SF On SF.BuildingUseId=BU.BuildingUseId ").
                Append(" Left Outer Join B_SanctionUnits SU On SU.FloorId=SF.FloorId ").
                Append(" Where SP.ProposalId=").Append(plProposalID)

            If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                lsbSQLString.Append(" And SP.IsCheckBy=").Append(penIsCheckBy)
            End If
            ' Ordered by the use value rather than the use id, unlike the floor listings above.
            lsbSQLString.Append(" Order By SP.PlotId, SB.BuildingId, BU.BuildingUse, SF.FloorId ")

            mdsDataNew = GetData(lsbSQLString.ToString, , , "TCDataSource")

            Return mdsDataNew

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GetAllBuildingFloorUnits", Ex.Message)
        Finally
            If mdsDataNew IsNot Nothing Then mdsDataNew.Dispose()
            mdsDataNew = Nothing
            lsbSQLString = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds a text outline of the proposal's buildings: each building as
    ''' {Name-&gt;SubUse,SubUse-&gt;Floor,Floor}, with buildings separated by commas. Example:
    ''' building A with sub-uses Res and Shop and floors G and 1, plus building B with no uses,
    ''' gives {A-&gt;Res,Shop-&gt;G,1},{B}.
    ''' </summary>
    Public Function GetAllBuildingFloorsString(ByVal plProposalID As Long, Optional penIsCheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As String

        Dim lmdsData_New As DataSet
        Dim lsSQLString As String
        Dim lsbSQLString As New StringBuilder(500)
        Dim liBuildingId As Integer
        Dim lsFloorNames As String
        Dim lmdsData_Use, lmdsData_Floors As DataSet
        Dim liI, liJ, liK As Integer
        Try

            lsbSQLString.Append(" Select BuildingId, BuildingHeight, Name ").
                Append(" From B_SanctionBuildings B Inner Join B_SanctionPlots P On P.PlotId=B.PlotId ").
                Append(" Where P.ProposalId=").Append(plProposalID)

            If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                lsbSQLString.Append(" And P.IsCheckBy=").Append(penIsCheckBy)
            End If

            lsbSQLString.Append(" Order By BuildingId ")
            lmdsData_New = GetData(lsbSQLString.ToString, , , "TCDataSource")
            ' With no buildings the loop never runs and lsFloorNames stays Nothing, so Nothing is
            ' returned rather than an empty string.
            If lmdsData_New.Tables(0).Rows.Count > 0 Then
                For liI = 0 To lmdsData_New.Tables(0).Rows.Count - 1
                    ' The first building opens the text; each later one is preceded by a comma.
                    If liI = 0 Then
                        lsFloorNames = "{"
                    Else
                        lsFloorNames = lsFloorNames & ",{"
                    End If
                    lsFloorNames = lsFloorNames & lmdsData_New.Tables(0).Rows(liI)("Name")
                    liBuildingId = lmdsData_New.Tables(0).Rows(liI)("BuildingId")
                    ' One query per building fetches its sub-use names as the loop goes.
                    lsSQLString = "Select DBO.GetBuildingSubUse(BuildingSubUse) as BuildingSubUse From B_SanctionBuildingUse Where BuildingId=" & liBuildingId
                    lmdsData_Use = GetData(lsSQLString, , , "TCDataSource")
                    If lmdsData_Use.Tables(0).Rows.Count > 0 Then
                        lsFloorNames = lsFloorNames & "->"
                        For liJ = 0 To lmdsData_Use.Tables(0).Rows.Count - 1
                            If liJ = 0 Then
                                lsFloorNames = lsFloorNames & lmdsData_Use.Tables(0).Rows(liJ)("BuildingSubUse")
                            Else
                                lsFloorNames = lsFloorNames & "," & lmdsData_Use.Tables(0).Rows(liJ)("BuildingSubUse")
                            End If
                        Next

                        ' Floors are listed only inside the branch for buildings with at least one
                        ' use. They are picked by building id, so each floor name appears once per
                        ' building whatever its use.
                        lsSQLString = "Select FloorName From B_SanctionFloors Where BuildingId=" & liBuildingId
                        lmdsData_Floors = GetData(lsSQLString, , , "TCDataSource")
                        If lmdsData_Floors.Tables(0).Rows.Count > 0 Then
                            lsFloorNames = lsFloorNames & "->"
                            For liK = 0 To lmdsData_Floors.Tables(0).Rows.Count - 1
                                If liK = 0 Then
                                    lsFloorNames = lsFloorNames & lmdsData_Floors.Tables(0).Rows(liK)("FloorName")
                                Else
                                    lsFloorNames = lsFloorNames & "," & lmdsData_Floors.Tables(0).Rows(liK)("FloorName")
                                End If
                            Next
                            lmdsData_Floors = Nothing
                        End If

                    End If
                    ' Every building gets a closing brace, with or without uses or floors.
                    lsFloorNames = lsFloorNames & "}"
                Next
            End If

            GetAllBuildingFloorsString = lsFloorNames

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GetAllBuildingFloorsString", Ex.Message)
        Finally
            If lmdsData_New IsNot Nothing Then lmdsData_New.Dispose()
            lmdsData_New = Nothing
            lsbSQLString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per proposal and plot-use code: the tallest building and the summed
    ''' tenements across all use rows. Example: buildings 15 and 24 high, with use rows of 10, 12
    ''' and 8 tenements, give MaxBuildingHeight 24 and Total_No_Of_Tenements 30.
    ''' </summary>
    Public Function GetSanctionSummery(ByVal piProposalId As Integer) As DataTable
        Dim lsSQL As StringBuilder = New StringBuilder()
        Dim ldtData As DataTable
        Try
            lsSQL.Append("SELECT SP.ProposalId,M.Code, MAX(SB.BuildingHeight) MaxBuildingHeight,SUM(BU.No_Of_Tenements) Total_No_Of_Tenements ")
            lsSQL.Append("    FROM B_SanctionPlots SP")
            ' The proposal and copy conditions sit in the join's ON clause; with inner joins that
            ' filters the same way a WHERE would. The copy value is the literal 1, not a
            ' parameter.
            lsSQL.Append("        INNER JOIN B_SanctionBuildings SB ON SB.PlotId=SP.PlotId and SP.IsCheckBy=1 AND SP.ProposalId=" & piProposalId)
            lsSQL.Append("        INNER JOIN B_SanctionBuildingUse BU ON BU.BuildingId=SB.BuildingId")
            ' BP_Misc is joined on the plot's PlotUse value to get the code. A plot whose use has
            ' no BP_Misc row drops out.
            lsSQL.Append("        INNER JOIN BP_Misc M On M.ID=SP.PlotUse GROUP By SP.ProposalId,M.Code")

            ldtData = GetData(lsSQL.ToString, , , "TCDataSource").Tables(0)
            GetSanctionSummery = ldtData
        Catch ex As Exception
            ' Logged under the name GetProjectNature.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GetProjectNature", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Turns a comma-separated list into the body of an SQL IN list. Numbers with an optional sign
    ''' and decimal point, read in invariant culture, pass through trimmed. Any other item is
    ''' wrapped in single quotes with inner quotes doubled. Example: " 1, -2.5,G " becomes
    ''' 1,-2.5,'G'.
    ''' </summary>
    Private Shared Function ToSqlInList(ByVal psValues As String) As String
        ' Nothing or an empty string comes back as is, which leaves the caller's IN list empty.
        ' The database rejects that, and the calling method then logs the error and returns
        ' Nothing.
        If String.IsNullOrEmpty(psValues) Then Return psValues
        Dim lsItems As String() = psValues.Split(","c)
        For liI As Integer = 0 To lsItems.Length - 1
            Dim lsItem As String = lsItems(liI).Trim()
            Dim ldValue As Decimal
            ' Exponents and thousands separators are not accepted, so an item like 1e3 is quoted
            ' as text.
            If Decimal.TryParse(lsItem, System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, _
                                System.Globalization.CultureInfo.InvariantCulture, ldValue) Then
                lsItems(liI) = lsItem
            Else
                ' An item already in quotes is unwrapped and its doubled quotes undone first, so
                ' quoting twice gives the same result: 'O''B' and O'B both end as 'O''B'.
                If lsItem.Length >= 2 AndAlso lsItem.StartsWith("'") AndAlso lsItem.EndsWith("'") Then
                    lsItem = lsItem.Substring(1, lsItem.Length - 2).Replace("''", "'")
                End If
                lsItems(liI) = "'" & lsItem.Replace("'", "''") & "'"
            End If
        Next
        Return String.Join(",", lsItems)
    End Function

    ''' <summary>
    ''' Returns one row per building use, with six correlated subqueries: a floor count and a summed
    ''' FLOORBUA for each of three floor-type lists. A floor type that appears in two lists is
    ''' counted in both.
    ''' </summary>
    Public Function GetFloorsBuildings(ByVal plProposalID As Long, ByVal GroundFloorTyp As String, ByVal UpperFloorTyp As String, _
                                       ByVal ParkingFloorTyp As String, Optional penIsCheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As DataSet

        Dim lmdsData_New As DataSet
        Dim lsbSQLString As New StringBuilder(500)
        Try
            ' Each list goes through ToSqlInList before it is placed in the IN clauses.
            GroundFloorTyp = ToSqlInList(GroundFloorTyp)
            UpperFloorTyp = ToSqlInList(UpperFloorTyp)
            ParkingFloorTyp = ToSqlInList(ParkingFloorTyp)

            ' Isnull is needed around SUM, which yields NULL when no floor matches, while COUNT
            ' already gives 0. Example: ground list G, upper list F1,F2, parking list P. A use
            ' with floors G of 200, F1 and F2 of 180 each, and P of 150 gives 1 and 200, 2 and
            ' 360, then 1 and 150.
            lsbSQLString.Append(" Select B.BuildingId,  Name, BuildingHeight, DBO.GetBuildingUseF(BU.BuildingUse) as BuildingUse , ").
                Append(" Isnull((Select COUNT(1) From B_SanctionFloors F Where F.BuildingUseId=BU.BuildingUseId ANd F.FloorType IN (" & GroundFloorTyp & ")),0) as GroudFloorNO,").
                Append(" Isnull((Select SUM(FLOORBUA) From B_SanctionFloors F Where F.BuildingUseId=BU.BuildingUseId ANd F.FloorType IN (" & GroundFloorTyp & ")),0) as GroudFloorArea, ").
                Append(" Isnull((Select COUNT(1) From B_SanctionFloors F Where F.BuildingUseId=BU.BuildingUseId ANd F.FloorType IN (" & UpperFloorTyp & ")),0) as UpperFloorNO, ").
                Append(" Isnull((Select SUM(FLOORBUA) From B_SanctionFloors F Where F.BuildingUseId=BU.BuildingUseId ANd F.FloorType IN (" & UpperFloorTyp & ")),0) as UpperFloorArea, ").
                Append(" Isnull((Select COUNT(1) From B_SanctionFloors F Where F.BuildingUseId=BU.BuildingUseId ANd F.FloorType IN (" & ParkingFloorTyp & ")),0) as ParkingFloorNO, ").
                Append(" Isnull((Select SUM(FLOORBUA) From B_SanctionFloors F Where F.BuildingUseId=BU.BuildingUseId ANd F.FloorType IN (" & ParkingFloorTyp & ")),0) as ParkingFloorArea ").
                Append(" From  B_SanctionPlots P Inner Join  B_SanctionBuildings B On P.PlotId=B.PlotId ").
                Append(" Inner Join B_SanctionBuildingUse BU On B.BuildingId=BU.BuildingId Where P.ProposalId=").Append(plProposalID)

            ' None leaves out the copy filter, so both copies' building uses are listed.
            If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                lsbSQLString.Append(" And P.IsCheckBy=").Append(penIsCheckBy)
            End If

            lsbSQLString.Append(" Order By B.BuildingId,BU.BuildingUseId  ")
            lmdsData_New = GetData(lsbSQLString.ToString, , , "TCDataSource")

            Return lmdsData_New

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GetFloorsBuildings", Ex.Message)
        Finally
            If lmdsData_New IsNot Nothing Then lmdsData_New.Dispose()
            lmdsData_New = Nothing
            lsbSQLString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns three summary rows for one building, Cellar, Stilt and U.Floors, each counting
    ''' floors whose FloorParking is above 0 and summing that parking. Each branch is an aggregate
    ''' without GROUP BY, so it always yields one row, with count 0 and area 0 when nothing matches.
    ''' </summary>
    Public Function GeParkingFloors(ByVal plBuildingID As Long, ByVal CellerFloorTyp As String, ByVal StiltFloorTyp As String, _
                                    ByVal ParkingFloorTyp As String) As DataSet

        Dim lmdsData_New As DataSet
        Dim lsSQLString As String
        Try
            CellerFloorTyp = ToSqlInList(CellerFloorTyp)
            StiltFloorTyp = ToSqlInList(StiltFloorTyp)
            ParkingFloorTyp = ToSqlInList(ParkingFloorTyp)
            ' The U.Floors row takes every parking floor whose type is in neither the cellar nor
            ' the stilt list. There is no ORDER BY, so the database decides the row order; callers
            ' find rows by FlootType, not by position.
            lsSQLString = "Select 'Cellar' as FlootType, COUNT(1) as FloorCount, ISnull(SUM(FloorParking),0) as Area " &
                            "From B_SanctionFloors Where BuildingId=" & plBuildingID & " And FloorType IN (" & CellerFloorTyp &
                            ") AND FloorParking >0 " &
                            "UNION " &
                            "Select 'Stilt' as FlootType, COUNT(1) as FloorCount, ISnull(SUM(FloorParking),0) as Area " &
                            "From B_SanctionFloors Where BuildingId=" & plBuildingID & " And FloorType IN (" & StiltFloorTyp &
                            ") AND FloorParking >0 " &
                            "UNION " &
                            "Select 'U.Floors' as FlootType, COUNT(1) as FloorCount, ISnull(SUM(FloorParking),0) as Area " &
                            "From B_SanctionFloors Where BuildingId=" & plBuildingID & " And FloorType NOT IN (" & CellerFloorTyp & "," & StiltFloorTyp &
                            ") AND FloorParking >0 "

            lmdsData_New = GetData(lsSQLString, , , "TCDataSource")

            Return lmdsData_New

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GeParkingFloors", Ex.Message)
        Finally
            If lmdsData_New IsNot Nothing Then lmdsData_New.Dispose()
            lmdsData_New = Nothing
            lsSQLString = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns two rows for one building and a floor-type list, marked SortId 1 and 2. Row 1 counts
    ''' floors with FLOORBUA above 0 and sums it; row 2 counts floors with FloorParking above 0 and
    ''' sums that. Example: three matching floors with BUA 100, 0, 50 and parking 0, 30, 20 give 2
    ''' and 150, then 2 and 50.
    ''' </summary>
    Public Function GetFloorCount(ByVal plBuildingID As Long, ByVal psFloorType As String) As DataSet

        Dim lmdsData_New As DataSet
        Dim lsSQLString As String
        Try
            psFloorType = ToSqlInList(psFloorType)
            lsSQLString = "SELECT COUNT(1) AS FloorCount, ISNULL(SUM(FLOORBUA),0) AS Area, 1 AS SortId " &
                            "From B_SanctionFloors Where BuildingId=" & plBuildingID & " And FloorType IN (" & psFloorType &
                            ")  and FLOORBUA > 0" &
                            "UNION " &
                            "SELECT COUNT(1) AS FloorCount, ISNULL(SUM(FloorParking),0) AS Area, 2 AS SortId " &
                            "From B_SanctionFloors Where BuildingId=" & plBuildingID & " And FloorType IN (" & psFloorType &
                            ")  and FloorParking  > 0" &
                            "ORDER BY SortId "
            lmdsData_New = GetData(lsSQLString, , , "TCDataSource")

            Return lmdsData_New

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GeParkingFloors", Ex.Message)
        Finally
            If lmdsData_New IsNot Nothing Then lmdsData_New.Dispose()
            lmdsData_New = Nothing
            lsSQLString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns five rows for one building, Cellar, Stilt, U.Floors, Mezzanine and Ground, each
    ''' counting floors of its type list and summing SLABAREA. Unlike the parking and BUA summaries,
    ''' no row is limited to positive areas, so a floor with slab area 0 still counts.
    ''' </summary>
    Public Function GetFloorDetailsByFloorType(ByVal plBuildingID As Long, ByVal CellerFloorType As String, ByVal StiltFloorType As String, _
                                             ByVal UpperFloorType As String, ByVal MezzanineFloorType As String, ByVal GroundFloorType As String) As DataSet

        Dim lmdsData_New As DataSet
        Dim lsSQLString As String
        Try
            CellerFloorType = ToSqlInList(CellerFloorType)
            StiltFloorType = ToSqlInList(StiltFloorType)
            UpperFloorType = ToSqlInList(UpperFloorType)
            MezzanineFloorType = ToSqlInList(MezzanineFloorType)
            GroundFloorType = ToSqlInList(GroundFloorType)
            ' UNION drops duplicate rows, but the fixed label in each branch keeps the five rows
            ' distinct.
            lsSQLString = "SELECT 'Cellar' as FlootType, COUNT(1) as FloorCount, ISnull(SUM(SLABAREA),0) as Area " &
                   "   FROM B_SanctionFloors Where BuildingId=" & plBuildingID & " And FloorType IN (" & CellerFloorType &
                   ") UNION " &
                   "Select 'Stilt' as FlootType, COUNT(1) as FloorCount, ISnull(SUM(SLABAREA),0) as Area " &
                   "   From B_SanctionFloors Where BuildingId=" & plBuildingID & " And FloorType IN (" & StiltFloorType &
                   ") UNION " &
                   "Select 'U.Floors' as FlootType, COUNT(1) as FloorCount, ISnull(SUM(SLABAREA),0) as Area " &
                   "   From B_SanctionFloors Where BuildingId=" & plBuildingID & " And FloorType IN (" & UpperFloorType &
                   ") UNION " &
                   "Select 'Mezzanine' as FlootType, COUNT(1) as FloorCount, ISnull(SUM(SLABAREA),0) as Area " &
                   "   From B_SanctionFloors Where BuildingId=" & plBuildingID & " And FloorType IN (" & MezzanineFloorType &
                   ") UNION " &
                   "Select 'Ground' as FlootType, COUNT(1) as FloorCount, ISnull(SUM(SLABAREA),0) as Area " &
                   "  From B_SanctionFloors Where BuildingId=" & plBuildingID & " And FloorType IN (" & GroundFloorType & ") "

            lmdsData_New = GetData(lsSQLString, , , "TCDataSource")

            Return lmdsData_New

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GeParkingFloors", Ex.Message)
        Finally
            If lmdsData_New IsNot Nothing Then lmdsData_New.Dispose()
            lmdsData_New = Nothing
            lsSQLString = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever the stored procedure USP_BuildingUse yields for the proposal; the procedure
    ''' sets the shape of the result.
    ''' </summary>
    Public Function GetFloorBuildingUse(ByVal plProposalID As Long) As DataSet

        ' This empty DataSet is replaced by the procedure's result. On failure the method returns
        ' Nothing, not this empty set.
        Dim lmdsDataNew As New DataSet
        Dim lcoAccess As New RALNETEC.DataAccess.clsDataAccessFunctions

        Dim lParam As SqlClient.SqlParameter()
        ReDim lParam(0)
        ' Built before the Try, so an error while creating the parameter is not logged by this
        ' method.
        lParam(0) = New SqlClient.SqlParameter("@ProposalId", plProposalID)

        Try
            lmdsDataNew = lcoAccess.GetProcedureResult("USP_BuildingUse", lParam, "TCDataSource")

            Return lmdsDataNew

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetFloorBuildingUse", Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns one row per building of the proposal with its floor count from dbo.getFloorCount.
    ''' </summary>
    Public Function GetAllBuildingFloorCount(ByVal plProposalID As Long, Optional penIsCheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As DataSet

        Dim lmdsData_New As DataSet
        Dim lsSQLString As New StringBuilder(500)
        Try

            lsSQLString.Append(" select SB.Name , dbo.[getFloorCount](SB.BuildingId) as FloorCount").
                Append(" from B_SanctionPlots SP").
                Append(" Inner Join B_SanctionBuildings SB on SB.PlotId = SP.PlotId ").
                Append(" Where SP.ProposalId=").Append(plProposalID)

            If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                lsSQLString.Append(" And SP.IsCheckBy=").Append(penIsCheckBy)
            End If

            ' Sorted largest first, so Rows(0) is a building with the most floors; ties come in
            ' the database's order.
            lsSQLString.Append(" Order by FloorCount DESC")
            lmdsData_New = GetData(lsSQLString.ToString, , , "TCDataSource")

            Return lmdsData_New

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GetAllBuildingFloorCount", Ex.Message)
        Finally
            If lmdsData_New IsNot Nothing Then lmdsData_New.Dispose()
            lmdsData_New = Nothing
            lsSQLString = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Shared, so no instance is needed. Sorting heights downward and taking TOP 1 gives the
    ''' maximum, and with None both copies are searched. The GetValue result is converted to Double
    ''' implicitly. A failure returns 0, which callers cannot tell apart from a real height of 0.
    ''' Errors are logged under the name GetAllBuildingFloorCount.
    ''' </summary>
    Public Shared Function GetMaxBuildingHeight(ByVal plProposalID As Long, Optional penIsCheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As Double

        Dim lsSQLString As New StringBuilder(500)
        Try
            lsSQLString.Append(" Select TOP 1 BuildingHeight from B_SanctionBuildings SB").
                Append(" Inner Join B_SanctionPlots SP on SP.PlotId= SB.PlotId").
                Append(" Where SP.ProposalId=").Append(plProposalID)
            If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                lsSQLString.Append(" And SP.IsCheckBy=").Append(penIsCheckBy)
            End If
            lsSQLString.Append(" order by BuildingHeight DESC")

            Return GetValue(lsSQLString.ToString, "TCDataSource")
        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlots", "GetAllBuildingFloorCount", Ex.Message)
        Finally
            lsSQLString = Nothing
        End Try
    End Function

End Class
