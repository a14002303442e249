#Region " Namespace Reffered "

Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

#End Region
''' <summary>
''' Holds one plot-detail record for a proposal as a flat set of fields, and moves it to and from
''' the BPTMC_PlotDetails table with SQL text built by concatenation. A caller fills the properties,
''' then calls CreatePlotDetails to insert a row or UpdatePlotDetails to rewrite the rows for
''' ProposalID. Both write methods run inside a transaction opened with BeginTrans and return the
''' proposal ID on success or -1 on failure. GetPlotDetailsRecord queries by proposal, with optional
''' detail and action IDs, and copies the first row into the fields through Ini_CALRERAPlotDetails;
''' GetAllPlotDetails returns the raw DataSet instead. The private fields are the only shared state,
''' so values loaded by a read are exactly what a later write sends back.
''' </summary>
Public Class CALRERAPlotDetails

#Region " Private Variables "

    ''' <summary>
    ''' Key that every query and update filters on, and the value both write methods return on
    ''' success; starts at 0.
    ''' </summary>
    Private mlProposalID As Long = 0
    Private msAreaZone As String
    Private msGenerating_TDR_Zone As String
    Private msReceiving_TDR_Zone As String
    Private mlSEID As Long = 0
    Private msSE_Name As String
    Private msLocationType As String
    ''' <summary>
    ''' Each side of the plot is kept as a text pair, the side entry and its _Value, and both are
    ''' quoted into the SQL as strings with no parsing.
    ''' </summary>
    Private msNorth As String
    Private msNorth_Value As String
    Private msSouth As String
    Private msSouth_Value As String
    Private msWest As String
    Private msWest_Value As String
    Private msEast As String
    Private msEast_Value As String

    ''' <summary>
    ''' The flag and count fields from here through IsTreesShownCorrectly start at 0 and are
    ''' appended to the SQL as bare integers, so whatever Int32 they hold appears verbatim in the
    ''' statement.
    ''' </summary>
    Private miIsPlotNotInPossesion As Int32 = 0
    Private miIsPhysicallyTally As Int32 = 0
    Private miIsPlotBoundriesTally As Int32 = 0
    Private miNoOfTreesOnSite As Int32 = 0
    Private miNoOfTreesAffected As Int32 = 0
    Private miNoOfExistingStructures As Int32 = 0
    Private miIsStructAreaTalliesDrwg As Int32 = 0
    Private msStructuresDemolished As String
    Private miIsHighTentionLocMatchDrwg As Int32 = 0
    Private miIsDrwgTallyDPRemark As Int32 = 0
    Private miIsOccupantTenentsTallies As Int32 = 0
    Private miIsTreesShownCorrectly As Int32 = 0
    Private miIsPlotUnderReservation As Int32 = 2 'default value
    Private msNameofReservation As String
    Private miIsResBoundTallies As Int32 = 2 'default value
    Private miIsArchitectPropShifting As Int32 = 2 'default value
    Private miIsResTalliesWithDP As Int32 = 2 'default value
    Private miIsArchPropChangeInFlow As Int32 = 2 'default value
    Private miIsReqRoadFrmCenterOfLane As Int32 = 2 'default value
    Private miIsPropertyTaxRecptSubmited As Int32 = 2 'default value
    Private msSurveyorNote As String
    Private msStateDetails As String
    ''' <summary>
    ''' These four flags (heritage, forest, kharland, any reservation) also start at 2, like the
    ''' marked reservation flags above, so a record created without setting them stores 2 in those
    ''' columns.
    ''' </summary>
    Private miIsPropHeritage As Int32 = 2
    Private msHeritageRemarks As String
    Private miIsPropForest As Int32 = 2
    ''' <summary>
    ''' Forest and kharland part/full values are strings, not flags, and are quoted into the SQL.
    ''' </summary>
    Private msForestPart As String
    Private msForestFull As String
    Private miIsPropKharland As Int32 = 2
    Private msIsKharlandFull As String
    Private msIsKharlandPart As String
    Private miIsAnyReservation As Int32 = 2
    Private msReservationType As String
    Private msReservationArea As String
    ''' <summary>
    ''' Double fields are joined into the SQL text by the &amp; operator, which converts them with
    ''' the current culture's number format.
    ''' </summary>
    Private mdRoadWidth As Double
    Private mdSiteMeasurement As Double
    ''' <summary>
    ''' Short rather than Int32, starting at 2; it is written to and read from the column spelled
    ''' IsDrawingVerfy.
    ''' </summary>
    Private miDrawingVerify As Short = 2
    Private mdPossessionArea As Double
    ''' <summary>
    ''' Filled only by Ini_CALRERAPlotDetails or the caller; neither write method sends it, and
    ''' UpdatePlotDetails takes its row filter from its own argument instead.
    ''' </summary>
    Private mlPlotDetailID As Long = 0
    ''' <summary>
    ''' Exposed as SiteActionID and stored in the ActionID column; GetPlotDetailsRecord filters on
    ''' its plActionID argument, not on this field.
    ''' </summary>
    Private mlActionID As Long = 0
    ''' <summary>
    ''' Kept as Short although the LandUse and LandSubUse properties take and return Long; the
    ''' setters do the narrowing.
    ''' </summary>
    Private miLandUse As Short
    Private miLandSubUse As Short
    Private mdReadyRecknorRate As Double
    Private msDeputyEnggNote As String
    Private msCityEnggNote As String
    Private msCommEnggNote As String

#End Region

#Region " Public Property "

    ''' <summary>
    ''' The read methods take the proposal ID as an argument rather than reading this property;
    ''' GetPlotDetailsRecord sets it afterwards from the loaded row.
    ''' </summary>
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property AreaZone() As String
        Get
            Return msAreaZone
        End Get
        Set(ByVal Value As String)
            msAreaZone = Value
        End Set
    End Property

    Public Property Generating_TDR_Zone() As String
        Get
            Return msGenerating_TDR_Zone
        End Get
        Set(ByVal Value As String)
            msGenerating_TDR_Zone = Value
        End Set
    End Property

    Public Property Receiving_TDR_Zone() As String
        Get
            Return msReceiving_TDR_Zone
        End Get
        Set(ByVal Value As String)
            msReceiving_TDR_Zone = Value
        End Set
    End Property

    Public Property SEID() As Long
        Get
            Return mlSEID
        End Get
        Set(ByVal Value As Long)
            mlSEID = Value
        End Set
    End Property

    Public Property SE_Name() As String
        Get
            Return msSE_Name
        End Get
        Set(ByVal Value As String)
            msSE_Name = Value
        End Set
    End Property
    Public Property LocationType() As String
        Get
            Return msLocationType
        End Get
        Set(ByVal Value As String)
            msLocationType = Value
        End Set
    End Property
    Public Property North() As String
        Get
            Return msNorth
        End Get
        Set(ByVal Value As String)
            msNorth = Value
        End Set
    End Property
    Public Property North_Value() As String
        Get
            Return msNorth_Value
        End Get
        Set(ByVal Value As String)
            msNorth_Value = Value
        End Set
    End Property
    Public Property South() As String
        Get
            Return msSouth
        End Get
        Set(ByVal Value As String)
            msSouth = Value
        End Set
    End Property
    Public Property South_Value() As String
        Get
            Return msSouth_Value
        End Get
        Set(ByVal Value As String)
            msSouth_Value = Value
        End Set
    End Property
    Public Property West() As String
        Get
            Return msWest
        End Get
        Set(ByVal Value As String)
            msWest = Value
        End Set
    End Property
    Public Property West_Value() As String
        Get
            Return msWest_Value
        End Get
        Set(ByVal Value As String)
            msWest_Value = Value
        End Set
    End Property
    Public Property East() As String
        Get
            Return msEast
        End Get
        Set(ByVal Value As String)
            msEast = Value
        End Set
    End Property
    Public Property East_Value() As String
        Get
            Return msEast_Value
        End Get
        Set(ByVal Value As String)
            msEast_Value = Value
        End Set
    End Property

    ''' <summary>
    ''' The Int32 flag properties in this run are plain pass-throughs with no range check; any
    ''' integer the caller sets is stored and later written as is.
    ''' </summary>
    Public Property IsPlotNotInPossesion() As Int32
        Get
            Return miIsPlotNotInPossesion
        End Get
        Set(ByVal Value As Int32)
            miIsPlotNotInPossesion = Value
        End Set
    End Property
    Public Property IsPhysicallyTally() As Int32
        Get
            Return miIsPhysicallyTally
        End Get
        Set(ByVal Value As Int32)
            miIsPhysicallyTally = Value
        End Set
    End Property
    Public Property IsPlotBoundriesTally() As Int32
        Get
            Return miIsPlotBoundriesTally
        End Get
        Set(ByVal Value As Int32)
            miIsPlotBoundriesTally = Value
        End Set
    End Property
    Public Property NoOfTreesOnSite() As Int32
        Get
            Return miNoOfTreesOnSite
        End Get
        Set(ByVal Value As Int32)
            miNoOfTreesOnSite = Value
        End Set
    End Property
    Public Property NoOfTreesAffected() As Int32
        Get
            Return miNoOfTreesAffected
        End Get
        Set(ByVal Value As Int32)
            miNoOfTreesAffected = Value
        End Set
    End Property
    Public Property NoOfExistingStructures() As Int32
        Get
            Return miNoOfExistingStructures
        End Get
        Set(ByVal Value As Int32)
            miNoOfExistingStructures = Value
        End Set
    End Property
    Public Property IsStructAreaTalliesDrwg() As Int32
        Get
            Return miIsStructAreaTalliesDrwg
        End Get
        Set(ByVal Value As Int32)
            miIsStructAreaTalliesDrwg = Value
        End Set
    End Property
    Public Property StructuresDemolished() As String
        Get
            Return msStructuresDemolished
        End Get
        Set(ByVal Value As String)
            msStructuresDemolished = Value
        End Set
    End Property
    Public Property IsHighTentionLocMatchDrwg() As Int32
        Get
            Return miIsHighTentionLocMatchDrwg
        End Get
        Set(ByVal Value As Int32)
            miIsHighTentionLocMatchDrwg = Value
        End Set
    End Property
    Public Property IsDrwgTallyDPRemark() As Int32
        Get
            Return miIsDrwgTallyDPRemark
        End Get
        Set(ByVal Value As Int32)
            miIsDrwgTallyDPRemark = Value
        End Set
    End Property
    Public Property IsOccupantTenentsTallies() As Int32
        Get
            Return miIsOccupantTenentsTallies
        End Get
        Set(ByVal Value As Int32)
            miIsOccupantTenentsTallies = Value
        End Set
    End Property
    Public Property IsTreesShownCorrectly() As Int32
        Get
            Return miIsTreesShownCorrectly
        End Get
        Set(ByVal Value As Int32)
            miIsTreesShownCorrectly = Value
        End Set
    End Property
    Public Property IsPlotUnderReservation() As Int32
        Get
            Return miIsPlotUnderReservation
        End Get
        Set(ByVal Value As Int32)
            miIsPlotUnderReservation = Value
        End Set
    End Property
    Public Property NameofReservation() As String
        Get
            Return msNameofReservation
        End Get
        Set(ByVal Value As String)
            msNameofReservation = Value
        End Set
    End Property
    Public Property IsResBoundTallies() As Int32
        Get
            Return miIsResBoundTallies
        End Get
        Set(ByVal Value As Int32)
            miIsResBoundTallies = Value
        End Set
    End Property
    Public Property IsArchitectPropShifting() As Int32
        Get
            Return miIsArchitectPropShifting
        End Get
        Set(ByVal Value As Int32)
            miIsArchitectPropShifting = Value
        End Set
    End Property
    Public Property IsResTalliesWithDP() As Int32
        Get
            Return miIsResTalliesWithDP
        End Get
        Set(ByVal Value As Int32)
            miIsResTalliesWithDP = Value
        End Set
    End Property
    Public Property IsArchPropChangeInFlow() As Int32
        Get
            Return miIsArchPropChangeInFlow
        End Get
        Set(ByVal Value As Int32)
            miIsArchPropChangeInFlow = Value
        End Set
    End Property
    Public Property IsReqRoadFrmCenterOfLane() As Int32
        Get
            Return miIsReqRoadFrmCenterOfLane
        End Get
        Set(ByVal Value As Int32)
            miIsReqRoadFrmCenterOfLane = Value
        End Set
    End Property
    Public Property IsPropertyTaxRecptSubmited() As Int32
        Get
            Return miIsPropertyTaxRecptSubmited
        End Get
        Set(ByVal Value As Int32)
            miIsPropertyTaxRecptSubmited = Value
        End Set
    End Property
    Public Property SurveyorNote() As String
        Get
            Return msSurveyorNote
        End Get
        Set(ByVal Value As String)
            msSurveyorNote = Value
        End Set
    End Property
    Public Property StateDetails() As String
        Get
            Return msStateDetails
        End Get
        Set(ByVal Value As String)
            msStateDetails = Value
        End Set
    End Property
    ''' <summary>
    ''' Property, field and column names differ: IsPropertyHeritage is backed by miIsPropHeritage
    ''' and the IsPropHeritage column, and IsPropertyForest and IsPropertyKharland follow the same
    ''' pattern.
    ''' </summary>
    Public Property IsPropertyHeritage() As Int32
        Get
            Return miIsPropHeritage
        End Get
        Set(ByVal Value As Int32)
            miIsPropHeritage = Value
        End Set
    End Property
    Public Property HeritageRemarks() As String
        Get
            Return msHeritageRemarks
        End Get
        Set(ByVal Value As String)
            msHeritageRemarks = Value
        End Set
    End Property
    Public Property IsPropertyForest() As Int32
        Get
            Return miIsPropForest
        End Get
        Set(ByVal Value As Int32)
            miIsPropForest = Value
        End Set
    End Property
    ''' <summary>
    ''' Despite the Is prefix, this and IsForestFull are strings, read from and written to the
    ''' ForestPart and ForestFull columns.
    ''' </summary>
    Public Property IsForestPart() As String
        Get
            Return msForestPart
        End Get
        Set(ByVal Value As String)
            msForestPart = Value
        End Set
    End Property
    Public Property IsForestFull() As String
        Get
            Return msForestFull
        End Get
        Set(ByVal Value As String)
            msForestFull = Value
        End Set
    End Property
    Public Property IsPropertyKharland() As Int32
        Get
            Return miIsPropKharland
        End Get
        Set(ByVal Value As Int32)
            miIsPropKharland = Value
        End Set
    End Property
    ''' <summary>
    ''' Also a string despite the Is prefix; it maps to the IsKharlandPart column.
    ''' </summary>
    Public Property IsKharlandPart() As String
        Get
            Return msIsKharlandPart
        End Get
        Set(ByVal Value As String)
            msIsKharlandPart = Value
        End Set
    End Property
    Public Property IsKharlandFull() As String
        Get
            Return msIsKharlandFull
        End Get
        Set(ByVal Value As String)
            msIsKharlandFull = Value
        End Set
    End Property
    Public Property IsAnyReservation() As Int32
        Get
            Return miIsAnyReservation
        End Get
        Set(ByVal Value As Int32)
            miIsAnyReservation = Value
        End Set
    End Property
    Public Property ReservationType() As String
        Get
            Return msReservationType
        End Get
        Set(ByVal Value As String)
            msReservationType = Value
        End Set
    End Property
    Public Property ReservationArea() As String
        Get
            Return msReservationArea
        End Get
        Set(ByVal Value As String)
            msReservationArea = Value
        End Set
    End Property
    Public Property RoadWidth() As Double
        Get
            Return mdRoadWidth
        End Get
        Set(ByVal Value As Double)
            mdRoadWidth = Value
        End Set
    End Property
    Public Property SiteMeasurement() As Double
        Get
            Return mdSiteMeasurement
        End Get
        Set(ByVal Value As Double)
            mdSiteMeasurement = Value
        End Set
    End Property
    ''' <summary>
    ''' Short-typed, unlike the other flags, and backed by a field that starts at 2.
    ''' </summary>
    Public Property IsDrawingVerify() As Short
        Get
            Return miDrawingVerify
        End Get
        Set(ByVal Value As Short)
            miDrawingVerify = Value
        End Set
    End Property
    Public Property PossessionArea() As Double
        Get
            Return mdPossessionArea
        End Get
        Set(ByVal Value As Double)
            mdPossessionArea = Value
        End Set
    End Property
    ''' <summary>
    ''' Set from the PlotDetailID column on read; neither write method uses this property.
    ''' </summary>
    Public Property PlotDetailID() As Long
        Get
            Return mlPlotDetailID
        End Get
        Set(ByVal Value As Long)
            mlPlotDetailID = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mlActionID and mapped to the ActionID column, which both write methods send.
    ''' </summary>
    Public Property SiteActionID() As Long
        Get
            Return mlActionID
        End Get
        Set(ByVal Value As Long)
            mlActionID = Value
        End Set
    End Property
    ''' <summary>
    ''' Accepts a Long but narrows it with CShort, so a value outside -32768..32767 throws
    ''' OverflowException: setting 40000 throws, while 1200 is stored and read back as Long 1200.
    ''' Ini_CALRERAPlotDetails copies the column through this setter, so the same limit applies to
    ''' loaded rows.
    ''' </summary>
    Public Property LandUse() As Long
        Get
            Return miLandUse
        End Get
        Set(ByVal Value As Long)
            miLandUse = CShort(Value)
        End Set
    End Property
    ''' <summary>
    ''' Same Short narrowing as LandUse: a value beyond the Short range throws OverflowException.
    ''' </summary>
    Public Property LandSubUse() As Long
        Get
            Return miLandSubUse
        End Get
        Set(ByVal Value As Long)
            miLandSubUse = CShort(Value)
        End Set
    End Property
    Public Property ReadyRecknorRate() As Double
        Get
            Return mdReadyRecknorRate
        End Get
        Set(ByVal Value As Double)
            mdReadyRecknorRate = Value
        End Set
    End Property
    Public Property DeputyEnggNote() As String
        Get
            Return msDeputyEnggNote
        End Get
        Set(ByVal Value As String)
            msDeputyEnggNote = Value
        End Set
    End Property
    Public Property CityEnggNote() As String
        Get
            Return msCityEnggNote
        End Get
        Set(ByVal Value As String)
            msCityEnggNote = Value
        End Set
    End Property
    Public Property CommEnggNote() As String
        Get
            Return msCommEnggNote
        End Get
        Set(ByVal Value As String)
            msCommEnggNote = Value
        End Set
    End Property

#End Region

#Region " Public Function "

    ''' <summary>
    ''' Rewrites every stored column from the current fields for rows whose ProposalID equals this
    ''' object's ProposalID, optionally narrowed to one PlotDetailID. With no declared return type,
    ''' the result is an Object: mlProposalID on success, or -1 after a failure that has been rolled
    ''' back and logged. Example: ProposalID 57 with plPlotDetailID 0 updates every plot-detail row
    ''' of proposal 57; passing 9 limits it to PlotDetailID 9 within proposal 57.
    ''' </summary>
    Public Function UpdatePlotDetails(Optional ByVal plPlotDetailID As Long = 0)
        Dim lsSQL As String
        Dim lbValue As Boolean

        Try
            ' The Boolean from BeginTrans is kept and passed unchanged to CommitTrans on success
            ' or RollBackTrans on failure.
            lbValue = BeginTrans(TCDataSource)

            ' Each assignment ends with a comma except the last one (CommEnggNote), because the
            ' WHERE clause follows it directly; adding a column after it means moving the comma.
            lsSQL = "UPDATE BPTMC_PlotDetails SET "
            ' Text fields go through GetQuote before concatenation, while numeric fields are
            ' appended bare.
            lsSQL = lsSQL & " AreaZone =  " & GetQuote(msAreaZone) & "," & vbCrLf
            lsSQL = lsSQL & " Generating_TDR_Zone =  " & GetQuote(msGenerating_TDR_Zone) & "," & vbCrLf
            lsSQL = lsSQL & " Receiving_TDR_Zone =  " & GetQuote(msReceiving_TDR_Zone) & "," & vbCrLf
            lsSQL = lsSQL & " SEID =  " & mlSEID & "," & vbCrLf
            lsSQL = lsSQL & " SE_Name =  " & GetQuote(msSE_Name) & "," & vbCrLf
            lsSQL = lsSQL & " LocationType = " & GetQuote(msLocationType) & "," & vbCrLf
            lsSQL = lsSQL & " North =  " & GetQuote(msNorth) & "," & vbCrLf
            lsSQL = lsSQL & " North_Value =  " & GetQuote(msNorth_Value) & "," & vbCrLf
            lsSQL = lsSQL & " South =  " & GetQuote(msSouth) & "," & vbCrLf
            lsSQL = lsSQL & " South_Value =  " & GetQuote(msSouth_Value) & "," & vbCrLf
            lsSQL = lsSQL & " West =  " & GetQuote(msWest) & "," & vbCrLf
            lsSQL = lsSQL & " West_Value =  " & GetQuote(msWest_Value) & "," & vbCrLf
            lsSQL = lsSQL & " East =  " & GetQuote(msEast) & "," & vbCrLf
            lsSQL = lsSQL & " East_Value =  " & GetQuote(msEast_Value) & "," & vbCrLf

            ' Flags and counts are concatenated as plain integers in the order of the fields.
            lsSQL = lsSQL & " IsPlotNotInPossesion =  " & miIsPlotNotInPossesion & "," & vbCrLf
            lsSQL = lsSQL & " IsPhysicallyTally =  " & miIsPhysicallyTally & "," & vbCrLf
            lsSQL = lsSQL & " IsPlotBoundriesTally =  " & miIsPlotBoundriesTally & "," & vbCrLf
            lsSQL = lsSQL & " NoOfTreesOnSite =  " & miNoOfTreesOnSite & "," & vbCrLf
            lsSQL = lsSQL & " NoOfTreesAffected =  " & miNoOfTreesAffected & "," & vbCrLf
            lsSQL = lsSQL & " NoOfExistingStructures =  " & miNoOfExistingStructures & "," & vbCrLf
            lsSQL = lsSQL & " IsStructAreaTalliesDrwg =  " & miIsStructAreaTalliesDrwg & "," & vbCrLf
            lsSQL = lsSQL & " StructuresDemolished =  " & GetQuote(msStructuresDemolished) & "," & vbCrLf
            lsSQL = lsSQL & " IsHighTentionLocMatchDrwg =  " & miIsHighTentionLocMatchDrwg & ","

            lsSQL = lsSQL & " IsDrwgTallyDPRemark =  " & miIsDrwgTallyDPRemark & "," & vbCrLf
            lsSQL = lsSQL & " IsTreesShownCorrectly = " & miIsTreesShownCorrectly & "," & vbCrLf
            lsSQL = lsSQL & " IsOccupantTenentsTallies =  " & miIsOccupantTenentsTallies & "," & vbCrLf
            lsSQL = lsSQL & " IsPlotUnderReservation =  " & miIsPlotUnderReservation & "," & vbCrLf
            lsSQL = lsSQL & " NameofReservation =  " & GetQuote(msNameofReservation) & "," & vbCrLf
            lsSQL = lsSQL & " IsResBoundTallies =  " & miIsResBoundTallies & "," & vbCrLf
            lsSQL = lsSQL & " IsArchitectPropShifting =  " & miIsArchitectPropShifting & "," & vbCrLf
            lsSQL = lsSQL & " IsResTalliesWithDP =  " & miIsResTalliesWithDP & "," & vbCrLf
            lsSQL = lsSQL & " IsArchPropChangeInFlow =  " & miIsArchPropChangeInFlow & "," & vbCrLf
            lsSQL = lsSQL & " IsReqRoadFrmCenterOfLane =  " & miIsReqRoadFrmCenterOfLane & "," & vbCrLf
            lsSQL = lsSQL & " IsPropertyTaxRecptSubmited =  " & miIsPropertyTaxRecptSubmited & "," & vbCrLf
            lsSQL = lsSQL & " SurveyorNote =  " & GetQuote(msSurveyorNote) & "," & vbCrLf
            lsSQL = lsSQL & " StateDetails =  " & GetQuote(msStateDetails) & "," & vbCrLf
            lsSQL = lsSQL & " IsPropHeritage =  " & miIsPropHeritage & "," & vbCrLf
            lsSQL = lsSQL & " HeritageRemarks =  " & GetQuote(msHeritageRemarks) & "," & vbCrLf
            lsSQL = lsSQL & " IsPropForest =  " & miIsPropForest & "," & vbCrLf
            lsSQL = lsSQL & " ForestFull =  " & GetQuote(msForestFull) & "," & vbCrLf
            lsSQL = lsSQL & " ForestPart =  " & GetQuote(msForestPart) & "," & vbCrLf
            lsSQL = lsSQL & " IsPropKharland =  " & miIsPropKharland & "," & vbCrLf
            lsSQL = lsSQL & " IsKharlandFull =  " & GetQuote(msIsKharlandFull) & "," & vbCrLf
            lsSQL = lsSQL & " IsKharlandPart =  " & GetQuote(msIsKharlandPart) & "," & vbCrLf
            lsSQL = lsSQL & " IsAnyReservation =  " & miIsAnyReservation & "," & vbCrLf
            lsSQL = lsSQL & " ReservationType =  " & GetQuote(msReservationType) & "," & vbCrLf
            lsSQL = lsSQL & " ReservationArea =  " & GetQuote(msReservationArea) & "," & vbCrLf
            lsSQL = lsSQL & " RoadWidth =  " & mdRoadWidth & "," & vbCrLf
            lsSQL = lsSQL & " SiteMeasurement =  " & mdSiteMeasurement & "," & vbCrLf

            ' The column name is spelled IsDrawingVerfy, the same spelling used by the INSERT, the
            ' SELECT and Ini_CALRERAPlotDetails; all of them must stay in step.
            lsSQL = lsSQL & " IsDrawingVerfy =  " & CStr(miDrawingVerify) & "," & vbCrLf
            lsSQL = lsSQL & " PossessionArea =  " & mdPossessionArea & "," & vbCrLf
            ' ActionID is rewritten from mlActionID, so an object loaded and then saved keeps its
            ' action ID unless SiteActionID is changed in between.
            lsSQL = lsSQL & " ActionID =  " & mlActionID & "," & vbCrLf
            lsSQL = lsSQL & " LandUse = " & CStr(miLandUse) & "," & vbCrLf
            lsSQL = lsSQL & " LandSubUse = " & CStr(miLandSubUse) & "," & vbCrLf
            lsSQL = lsSQL & " ReadyRecknorRate = " & mdReadyRecknorRate & "," & vbCrLf
            lsSQL = lsSQL & " DeputyEnggNote = " & GetQuote(msDeputyEnggNote) & "," & vbCrLf
            lsSQL = lsSQL & " CityEnggNote = " & GetQuote(msCityEnggNote) & "," & vbCrLf
            lsSQL = lsSQL & " CommEnggNote = " & GetQuote(msCommEnggNote)

            ' The filter reads the ProposalID property, which returns the same field as the
            ' mlProposalID returned on success.
            lsSQL = lsSQL & " WHERE ProposalID = " & ProposalID
            ' A zero plPlotDetailID, the default, adds no filter, so every row of the proposal
            ' receives identical values.
            If plPlotDetailID <> 0 Then lsSQL = lsSQL & " And PlotDetailID = " & plPlotDetailID

            ' UpdateData is called with the same TCDataSource passed to BeginTrans; any exception
            ' it throws skips the commit and goes to the Catch.
            UpdateData(lsSQL, TCDataSource)

            CommitTrans(lbValue, TCDataSource)

            ' The return is the proposal ID, not a row count, so the caller cannot tell how many
            ' rows matched, including none.
            UpdatePlotDetails = mlProposalID
        Catch Ex As Exception
            ' If BeginTrans itself threw, lbValue still holds its default False when handed to
            ' RollBackTrans.
            RollBackTrans(lbValue, TCDataSource)
            UpdatePlotDetails = -1
            ' Failures are logged with today's date, a fixed namespace string, the class and
            ' method names and the exception message, then swallowed; only the -1 reports them.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAPlotDetails", "UpdatePlotDetails", Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Inserts one new row built from every field except PlotDetailID, inside its own transaction,
    ''' and returns mlProposalID or -1 like UpdatePlotDetails. The new row's PlotDetailID is not
    ''' read back, so mlPlotDetailID is unchanged after the call.
    ''' </summary>
    Public Function CreatePlotDetails()
        Dim lsSQL As String
        Dim lbValue As Boolean

        Try
            lbValue = BeginTrans(TCDataSource)


            ' The column list and VALUES list are matched by position, 59 names and 59 values, in
            ' an order that differs from the UPDATE (LocationType comes fifteenth, right after
            ' East_Value). Adding or moving a column means editing both lists at the same
            ' position.
            lsSQL = "INSERT INTO BPTMC_PlotDetails(" & vbCrLf
            lsSQL = lsSQL & " ProposalID , AreaZone, Generating_TDR_Zone, Receiving_TDR_Zone, " & vbCrLf
            lsSQL = lsSQL & " SEID, SE_Name, North, North_Value, South, South_Value, " & vbCrLf
            lsSQL = lsSQL & " West, West_Value, East, East_Value , LocationType, " & vbCrLf
            lsSQL = lsSQL & " IsPlotNotInPossesion, IsPhysicallyTally, IsPlotBoundriesTally, " & vbCrLf
            lsSQL = lsSQL & " NoOfTreesOnSite, NoOfTreesAffected, NoOfExistingStructures, " & vbCrLf
            lsSQL = lsSQL & " IsStructAreaTalliesDrwg, StructuresDemolished, IsHighTentionLocMatchDrwg, " & vbCrLf
            lsSQL = lsSQL & " IsDrwgTallyDPRemark, IsOccupantTenentsTallies ,  IsTreesShownCorrectly, " & vbCrLf
            lsSQL = lsSQL & " IsPlotUnderReservation, NameofReservation, IsResBoundTallies, IsArchitectPropShifting, " & vbCrLf
            lsSQL = lsSQL & " IsResTalliesWithDP, IsArchPropChangeInFlow, IsReqRoadFrmCenterOfLane, IsPropertyTaxRecptSubmited, "
            lsSQL = lsSQL & " SurveyorNote, StateDetails,IsPropHeritage,HeritageRemarks, " & vbCrLf
            lsSQL = lsSQL & " IsPropForest,ForestFull,ForestPart,IsPropKharland,IsKharlandFull,IsKharlandPart, " & vbCrLf
            lsSQL = lsSQL & " IsAnyReservation,ReservationType,ReservationArea,RoadWidth,SiteMeasurement,IsDrawingVerfy,PossessionArea,ActionID, " & vbCrLf
            lsSQL = lsSQL & " LandUse, LandSubUse, ReadyRecknorRate ,DeputyEnggNote, CityEnggNote, CommEnggNote "
            lsSQL = lsSQL & ") " & vbCrLf
            lsSQL = lsSQL & " VALUES("
            ' Values begin with ProposalID and the three zone strings, the first four names in the
            ' column list.
            lsSQL = lsSQL & mlProposalID & ", " & GetQuote(msAreaZone) & "," & GetQuote(msGenerating_TDR_Zone) & "," & vbCrLf
            lsSQL = lsSQL & GetQuote(msReceiving_TDR_Zone) & "," & mlSEID & "," & vbCrLf
            lsSQL = lsSQL & GetQuote(msSE_Name) & "," & GetQuote(msNorth) & "," & vbCrLf
            lsSQL = lsSQL & GetQuote(msNorth_Value) & "," & GetQuote(msSouth) & "," & vbCrLf
            lsSQL = lsSQL & GetQuote(msSouth_Value) & "," & GetQuote(msWest) & "," & vbCrLf
            lsSQL = lsSQL & GetQuote(msWest_Value) & "," & GetQuote(msEast) & "," & vbCrLf
            lsSQL = lsSQL & GetQuote(msEast_Value) & "," & GetQuote(msLocationType) & "," & vbCrLf

            ' Flags and counts continue in column order; IsPlotNotInPossesion and
            ' IsPhysicallyTally here are values 16 and 17, matching the first two names on the
            ' IsPlotNotInPossesion column line.
            lsSQL = lsSQL & miIsPlotNotInPossesion & "," & miIsPhysicallyTally & "," & vbCrLf
            lsSQL = lsSQL & miIsPlotBoundriesTally & "," & miNoOfTreesOnSite & "," & vbCrLf
            lsSQL = lsSQL & miNoOfTreesAffected & "," & miNoOfExistingStructures & "," & vbCrLf
            lsSQL = lsSQL & miIsStructAreaTalliesDrwg & "," & GetQuote(msStructuresDemolished) & "," & vbCrLf
            lsSQL = lsSQL & miIsHighTentionLocMatchDrwg & "," & miIsDrwgTallyDPRemark & "," & vbCrLf

            lsSQL = lsSQL & miIsOccupantTenentsTallies & "," & miIsTreesShownCorrectly & "," & vbCrLf
            lsSQL = lsSQL & miIsPlotUnderReservation & "," & GetQuote(msNameofReservation) & "," & vbCrLf
            lsSQL = lsSQL & miIsResBoundTallies & "," & miIsArchitectPropShifting & "," & vbCrLf
            lsSQL = lsSQL & miIsResTalliesWithDP & "," & miIsArchPropChangeInFlow & "," & vbCrLf
            lsSQL = lsSQL & miIsReqRoadFrmCenterOfLane & "," & miIsPropertyTaxRecptSubmited & "," & vbCrLf
            lsSQL = lsSQL & GetQuote(msSurveyorNote) & "," & GetQuote(msStateDetails) & "," & vbCrLf
            lsSQL = lsSQL & miIsPropHeritage & "," & GetQuote(msHeritageRemarks) & ","
            lsSQL = lsSQL & miIsPropForest & "," & GetQuote(msForestFull) & "," & GetQuote(msForestPart) & "," & vbCrLf
            lsSQL = lsSQL & miIsPropKharland & "," & GetQuote(msIsKharlandFull) & "," & GetQuote(msIsKharlandPart) & "," & vbCrLf
            ' Values 46 to 50: IsAnyReservation, ReservationType, ReservationArea, RoadWidth and
            ' SiteMeasurement, the first five names on the eight-name column line.
            lsSQL = lsSQL & miIsAnyReservation & "," & GetQuote(msReservationType) & "," & GetQuote(msReservationArea) & "," & mdRoadWidth & "," & mdSiteMeasurement & "," & vbCrLf
            ' Values 51 to 56: IsDrawingVerfy, PossessionArea and ActionID close the eight-name
            ' column line, then LandUse, LandSubUse and ReadyRecknorRate open the last one; the
            ' three notes that follow make 59.
            lsSQL = lsSQL & CStr(miDrawingVerify) & "," & mdPossessionArea & "," & mlActionID & "," & CStr(miLandUse) & "," & CStr(miLandSubUse) & "," & mdReadyRecknorRate & "," & vbCrLf
            lsSQL = lsSQL & GetQuote(msDeputyEnggNote) & "," & GetQuote(msCityEnggNote) & "," & GetQuote(msCommEnggNote)

            lsSQL = lsSQL & ")" & vbCrLf

            ' AddData is called with the statement and the same TCDataSource passed to BeginTrans;
            ' CommitTrans is reached only if it does not throw.
            AddData(lsSQL, "CALRERA_PlotDetails", TCDataSource)
            CommitTrans(lbValue, TCDataSource)

            ' Returns the proposal ID, not the PlotDetailID of the inserted row.
            CreatePlotDetails = mlProposalID
        Catch Ex As Exception
            RollBackTrans(lbValue, TCDataSource)
            CreatePlotDetails = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAPlotDetails", "CreatePlotDetails", Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Loads one plot-detail row into this object. The filter is always ProposalID, with
    ''' PlotDetailID and ActionID added only when nonzero. If several rows match, only row 0 is
    ''' copied, and with no ORDER BY the database decides which row that is; if none match, every
    ''' field keeps its earlier value. No return type is declared and nothing is assigned to the
    ''' function name, so it returns Nothing; exceptions are logged and rethrown.
    ''' </summary>
    Public Function GetPlotDetailsRecord(ByVal plProposalID As Long, Optional ByVal plPlotDetailID As Long = 0, Optional ByVal plActionID As Long = 0, Optional ByVal psDataSource As String = TCDataSource)
        Dim lsSQL As String
        Dim lodsPlotDetail As New DataSet

        Try

            ' The selected columns must include every name Ini_CALRERAPlotDetails reads; a name
            ' dropped here makes DataRow.Item throw there.
            lsSQL = "SELECT   PlotDetailID, ProposalID , AreaZone, Generating_TDR_Zone, Receiving_TDR_Zone, " & vbCrLf
            lsSQL = lsSQL & " SEID, SE_Name, LocationType, North, North_Value, South, South_Value, " & vbCrLf
            lsSQL = lsSQL & " West, West_Value, East, East_Value , " & vbCrLf
            lsSQL = lsSQL & " IsPlotNotInPossesion, IsPhysicallyTally, IsPlotBoundriesTally, " & vbCrLf
            lsSQL = lsSQL & " NoOfTreesOnSite, NoOfTreesAffected, NoOfExistingStructures, " & vbCrLf
            lsSQL = lsSQL & " IsStructAreaTalliesDrwg, StructuresDemolished, IsHighTentionLocMatchDrwg, " & vbCrLf
            lsSQL = lsSQL & " IsDrwgTallyDPRemark, IsOccupantTenentsTallies , IsTreesShownCorrectly, " & vbCrLf
            lsSQL = lsSQL & " IsPlotUnderReservation, NameofReservation, IsResBoundTallies, IsArchitectPropShifting, " & vbCrLf
            lsSQL = lsSQL & " IsResTalliesWithDP, IsArchPropChangeInFlow, IsReqRoadFrmCenterOfLane, IsPropertyTaxRecptSubmited, " & vbCrLf
            lsSQL = lsSQL & " SurveyorNote,StateDetails,IsPropHeritage,HeritageRemarks, " & vbCrLf
            lsSQL = lsSQL & " IsPropForest,ForestFull,ForestPart,IsPropKharland,IsKharlandFull,IsKharlandPart, " & vbCrLf
            lsSQL = lsSQL & " IsAnyReservation,ReservationType,ReservationArea,RoadWidth,SiteMeasurement,IsDrawingVerfy,PossessionArea,ActionID, " & vbCrLf
            lsSQL = lsSQL & " LandUse, LandSubUse, ReadyRecknorRate,DeputyEnggNote, CityEnggNote, CommEnggNote  "
            lsSQL = lsSQL & " FROM BPTMC_PlotDetails WHERE ProposalID = " & plProposalID
            ' Example: plProposalID 57, plPlotDetailID 0 and plActionID 3 give WHERE ProposalID =
            ' 57 And ActionID = 3.
            If plPlotDetailID <> 0 Then lsSQL = lsSQL & " And PlotDetailID = " & plPlotDetailID
            If plActionID <> 0 Then lsSQL = lsSQL & " And ActionID = " & plActionID


            ' GetData is given psDataSource, which defaults to TCDataSource, so a caller can read
            ' the record from another source.
            lodsPlotDetail = GetData(lsSQL, , , psDataSource)

            ' Only the first table's row count is checked before row 0 is copied.
            If lodsPlotDetail.Tables(0).Rows.Count > 0 Then
                Ini_CALRERAPlotDetails(lodsPlotDetail.Tables(0).Rows(0))
            End If

        Catch Ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAPlotDetails", "GetPlotDetailsRecord", Ex.Message)
            ' Unlike the write methods and GetAllPlotDetails, this method passes failures on to
            ' the caller after logging, so a failed cast in Ini_CALRERAPlotDetails surfaces as an
            ' exception.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Runs the same SELECT and filters as GetPlotDetailsRecord, but always against TCDataSource.
    ''' It returns the DataSet with every matching row and leaves this object's fields untouched.
    ''' </summary>
    Public Function GetAllPlotDetails(ByVal plProposalID As Long, Optional ByVal plPlotDetailID As Long = 0, Optional ByVal plActionID As Long = 0) As DataSet
        Dim lsSQL As String
        Dim lodsPlotDetail As New DataSet

        Try

            lsSQL = "SELECT   PlotDetailID, ProposalID , AreaZone, Generating_TDR_Zone, Receiving_TDR_Zone, " & vbCrLf
            lsSQL = lsSQL & " SEID, SE_Name, LocationType, North, North_Value, South, South_Value, " & vbCrLf
            lsSQL = lsSQL & " West, West_Value, East, East_Value , " & vbCrLf
            lsSQL = lsSQL & " IsPlotNotInPossesion, IsPhysicallyTally, IsPlotBoundriesTally, " & vbCrLf
            lsSQL = lsSQL & " NoOfTreesOnSite, NoOfTreesAffected, NoOfExistingStructures, " & vbCrLf
            lsSQL = lsSQL & " IsStructAreaTalliesDrwg, StructuresDemolished, IsHighTentionLocMatchDrwg, " & vbCrLf
            lsSQL = lsSQL & " IsDrwgTallyDPRemark, IsOccupantTenentsTallies , IsTreesShownCorrectly, " & vbCrLf
            lsSQL = lsSQL & " IsPlotUnderReservation, NameofReservation, IsResBoundTallies, IsArchitectPropShifting, " & vbCrLf
            lsSQL = lsSQL & " IsResTalliesWithDP, IsArchPropChangeInFlow, IsReqRoadFrmCenterOfLane, IsPropertyTaxRecptSubmited, " & vbCrLf
            lsSQL = lsSQL & " SurveyorNote,StateDetails,IsPropHeritage,HeritageRemarks, " & vbCrLf
            lsSQL = lsSQL & " IsPropForest,ForestFull,ForestPart,IsPropKharland,IsKharlandFull,IsKharlandPart, " & vbCrLf
            lsSQL = lsSQL & " IsAnyReservation,ReservationType,ReservationArea,RoadWidth,SiteMeasurement,IsDrawingVerfy,PossessionArea,ActionID, " & vbCrLf
            lsSQL = lsSQL & " LandUse, LandSubUse, ReadyRecknorRate,DeputyEnggNote, CityEnggNote, CommEnggNote  "
            lsSQL = lsSQL & " FROM BPTMC_PlotDetails WHERE ProposalID = " & plProposalID
            If plPlotDetailID <> 0 Then lsSQL = lsSQL & " And PlotDetailID = " & plPlotDetailID
            If plActionID <> 0 Then lsSQL = lsSQL & " And ActionID = " & plActionID

            lodsPlotDetail = GetData(lsSQL, , , TCDataSource)

            Return lodsPlotDetail

        Catch Ex As Exception
            ' On failure the error is logged and not rethrown, and control falls off the end of
            ' the function, so the caller gets Nothing and must check for it before reading
            ' Tables.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAPlotDetails", "GetAllPlotDetails", Ex.Message)
        End Try

    End Function

#End Region

#Region "Internal Function"

    ''' <summary>
    ''' Copies one row into the object through the public setters, so LandUse and LandSubUse apply
    ''' their Short narrowing here too. Each CType needs its column present and non-null, because a
    ''' DBNull value cannot be converted to String, Long, Int32, Double or Short and throws
    ''' InvalidCastException. Friend scope lets other classes in the assembly fill an instance from
    ''' a row they already hold.
    ''' </summary>
    Friend Sub Ini_CALRERAPlotDetails(ByVal pyDataRow As DataRow)

        ' The ActionID column is copied into SiteActionID, which sets mlActionID.
        Me.PlotDetailID = CType(pyDataRow.Item("PlotDetailID"), Long)
        Me.SiteActionID = CType(pyDataRow.Item("ActionID"), Long)
        Me.ProposalID = CType(pyDataRow.Item("ProposalID"), Long)
        Me.AreaZone = CType(pyDataRow.Item("AreaZone"), String)
        Me.Generating_TDR_Zone = CType(pyDataRow.Item("Generating_TDR_Zone"), String)
        Me.Receiving_TDR_Zone = CType(pyDataRow.Item("Receiving_TDR_Zone"), String)
        Me.SEID = CType(pyDataRow.Item("SEID"), Long)
        Me.SE_Name = CType(pyDataRow.Item("SE_Name"), String)
        Me.LocationType = CType(pyDataRow.Item("LocationType"), String)
        Me.North = CType(pyDataRow.Item("North"), String)
        Me.North_Value = CType(pyDataRow.Item("North_Value"), String)
        Me.South = CType(pyDataRow.Item("South"), String)
        Me.South_Value = CType(pyDataRow.Item("South_Value"), String)
        Me.West = CType(pyDataRow.Item("West"), String)
        Me.West_Value = CType(pyDataRow.Item("West_Value"), String)
        Me.East = CType(pyDataRow.Item("East"), String)
        Me.East_Value = CType(pyDataRow.Item("East_Value"), String)
        Me.IsPlotNotInPossesion = CType(pyDataRow.Item("IsPlotNotInPossesion"), Int32)
        Me.IsPhysicallyTally = CType(pyDataRow.Item("IsPhysicallyTally"), Int32)
        Me.IsPlotBoundriesTally = CType(pyDataRow.Item("IsPlotBoundriesTally"), Int32)
        Me.NoOfTreesOnSite = CType(pyDataRow.Item("NoOfTreesOnSite"), Int32)
        Me.NoOfTreesAffected = CType(pyDataRow.Item("NoOfTreesAffected"), Int32)
        Me.NoOfExistingStructures = CType(pyDataRow.Item("NoOfExistingStructures"), Int32)
        Me.IsStructAreaTalliesDrwg = CType(pyDataRow.Item("IsStructAreaTalliesDrwg"), Int32)
        Me.StructuresDemolished = CType(pyDataRow.Item("StructuresDemolished"), String)
        Me.IsHighTentionLocMatchDrwg = CType(pyDataRow.Item("IsHighTentionLocMatchDrwg"), Int32)
        Me.IsDrwgTallyDPRemark = CType(pyDataRow.Item("IsDrwgTallyDPRemark"), Int32)
        Me.IsOccupantTenentsTallies = CType(pyDataRow.Item("IsOccupantTenentsTallies"), Int32)
        Me.IsTreesShownCorrectly = CType(pyDataRow.Item("IsTreesShownCorrectly"), Int32)
        Me.IsPlotUnderReservation = CType(pyDataRow.Item("IsPlotUnderReservation"), Int32)
        Me.NameofReservation = CType(pyDataRow.Item("NameofReservation"), String)
        Me.IsResBoundTallies = CType(pyDataRow.Item("IsResBoundTallies"), Int32)
        Me.IsArchitectPropShifting = CType(pyDataRow.Item("IsArchitectPropShifting"), Int32)
        Me.IsResTalliesWithDP = CType(pyDataRow.Item("IsResTalliesWithDP"), Int32)
        Me.IsArchPropChangeInFlow = CType(pyDataRow.Item("IsArchPropChangeInFlow"), Int32)
        Me.IsReqRoadFrmCenterOfLane = CType(pyDataRow.Item("IsReqRoadFrmCenterOfLane"), Int32)
        Me.IsPropertyTaxRecptSubmited = CType(pyDataRow.Item("IsPropertyTaxRecptSubmited"), Int32)
        Me.SurveyorNote = CType(pyDataRow.Item("SurveyorNote"), String)
        Me.StateDetails = CType(pyDataRow.Item("StateDetails"), String)
        ' From here, column names and property names differ: IsPropHeritage feeds
        ' IsPropertyHeritage, ForestFull feeds IsForestFull, and IsPropKharland feeds
        ' IsPropertyKharland.
        Me.IsPropertyHeritage = CType(pyDataRow.Item("IsPropHeritage"), Int32)
        Me.HeritageRemarks = CType(pyDataRow.Item("HeritageRemarks"), String)
        Me.IsPropertyForest = CType(pyDataRow.Item("IsPropForest"), Int32)
        Me.IsForestFull = CType(pyDataRow.Item("ForestFull"), String)
        Me.IsForestPart = CType(pyDataRow.Item("ForestPart"), String)
        Me.IsPropertyKharland = CType(pyDataRow.Item("IsPropKharland"), Int32)
        Me.IsKharlandFull = CType(pyDataRow.Item("IsKharlandFull"), String)
        Me.IsKharlandPart = CType(pyDataRow.Item("IsKharlandPart"), String)
        Me.IsAnyReservation = CType(pyDataRow.Item("IsAnyReservation"), Int32)
        Me.ReservationType = CType(pyDataRow.Item("ReservationType"), String)
        Me.ReservationArea = CType(pyDataRow.Item("ReservationArea"), String)
        Me.RoadWidth = CType(pyDataRow.Item("RoadWidth"), Double)
        Me.SiteMeasurement = CType(pyDataRow.Item("SiteMeasurement"), Double)
        ' The column spelling IsDrawingVerfy must match the SELECT, and the Short cast throws for
        ' stored values outside the Short range.
        Me.IsDrawingVerify = CType(pyDataRow.Item("IsDrawingVerfy"), Short)
        Me.PossessionArea = CType(pyDataRow.Item("PossessionArea"), Double)
        ' The value is converted to Long first and then narrowed to Short by the setter, so a
        ' stored 40000 passes CType but fails in the setter.
        Me.LandUse = CType(pyDataRow.Item("LandUse"), Long)
        Me.LandSubUse = CType(pyDataRow.Item("LandSubUse"), Long)
        Me.ReadyRecknorRate = CType(pyDataRow.Item("ReadyRecknorRate"), Double)
        Me.DeputyEnggNote = CType(pyDataRow.Item("DeputyEnggNote"), String)
        Me.CityEnggNote = CType(pyDataRow.Item("CityEnggNote"), String)
        Me.CommEnggNote = CType(pyDataRow.Item("CommEnggNote"), String)
    End Sub

#End Region

End Class
