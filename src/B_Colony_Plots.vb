' Maps one row of the B_Colony_Plots table onto an object and moves it to and from the database as
' SQL text built at run time. Each private field backs one public property and one table column.
' Save writes them all as a new row and keeps the generated PlotID, Update rewrites them by
' PlotID, and GetPlotDetails or GetPlotDetailByProposalID load them back through Ini_PlotDetails.
' The other methods work on rows by key and leave the object's fields alone: they relink a
' proposal to a plot, set the active flag, delete or detach a plot, test a name for uniqueness
' within a colony, and list a colony's plots. Errors go to ErrorLog; Update rethrows them, and the
' other methods swallow them, with Save and DetachPlotDetails reporting failure as -1 and False.
Imports System.Text
Imports System.Data
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
''' <summary>
''' One instance holds a single plot's column values. When a column is added or renamed, the field,
''' the property, both column lists in Save, the SET list in Update, both Get queries and
''' Ini_PlotDetails must all change together, because each of them names the columns explicitly.
''' </summary>
Public Class B_Colony_Plots
    ''' <summary>
    ''' Zero until Save or a successful lookup sets it. Both Get methods reset it to 0 when no row
    ''' matches, so callers can test PlotID after loading, and Update uses it as the key of the row
    ''' it rewrites.
    ''' </summary>
    Dim miPlotID As Int32
    Dim miProposalId As Int32
    Dim miLandUse As Int32
    Dim miLandSubUse As Int32
    Dim miAreaZone As Int32
    Dim mdGenerating_TDR_Zone As Double
    Dim mdReceiving_TDR_Zone As Double
    Dim msPlotName As String
    Dim mdPlotArea As Double
    Dim mdTotalBuiltupArea As Double
    Dim mdCoverage As Double
    Dim mdMeansofAccessWidth As Double
    Dim mdAmenityArea As Double
    Dim mdRecreationalArea As Double
    Dim mdCommonParking As Double
    Dim mdTotalCarpetArea As Double
    Dim mdPlinthArea As Double
    Dim mdProposedFAR As Double
    Dim miVerifiedFlag As Int16
    ''' <summary>
    ''' Passed through GetQuote by Save and Update. An instance that never had it set writes Date's
    ''' default value.
    ''' </summary>
    Dim mdtVerifiedOn As Date
    Dim miVerifiedByID As Int32
    ''' <summary>
    ''' Int16 copy of the ActivePlot column. UpdateSetActivePlot and DetachPlotDetails change that
    ''' column by key from an enActivePlot argument, so the values they write are 1 and 0.
    ''' </summary>
    Dim miActivePlot As Int16
    Dim miIsTypeDesignPlot As Int32
    Dim miisAdditionalParkingCheckReq As Int16
    Dim miLocationType As Int32
    Dim msNorth As String
    Dim msNorth_Value As String
    Dim msSouth As String
    Dim msSouth_Value As String
    Dim msWest As String
    Dim msWest_Value As String
    Dim msEast As String
    Dim msEast_Value As String
    Dim miIsPlotInschema As Int16
    ''' <summary>
    ''' Save and Update write any value of 0 or less as SQL NULL, and both Get queries read NULL
    ''' back through Isnull as 0. A plot without a colony therefore reads back with ColonyID 0,
    ''' whatever non-positive value it was saved with.
    ''' </summary>
    Dim miColonyID As Int32
    Dim mdReadyRecValue As Double
    Dim mdRoadWidth As Double
    Dim miAerodrometype As Int32
    Dim miAero_Distance As Int32
    Dim mdPermissibleFSI As Double
    Dim mdExistingFSI As Double
    Dim msTPSchemeNo As String
    Dim miIsCornerPlot As Int16
    Dim mdCornerRadius As Double
    Dim mdPlotLength As Double
    Dim mdPlotBreadth As Double
    Dim mdFrontMargin As Double
    Dim mdRearMargin As Double
    Dim mdSide1Margin As Double
    Dim mdSide2Margin As Double
    ''' <summary>
    ''' Backs the PlotType property, which is typed Double although this field is Int32.
    ''' GetListOfPlots filters the PlotType column with enPlotType values.
    ''' </summary>
    Dim miPlotType As Int32
    Dim mdSide1Front As Double
    Dim mdSide2Front As Double
    Dim miPlotCategory As Int32
    Dim miPlotSubCategory As Int32
    ''' <summary>
    ''' Written by Save and Update. UpdateSetActivePlot changes the column by key only when it is
    ''' given a non-blank status.
    ''' </summary>
    Dim msPlotStatus As String
    Dim mdAdditionalFSI As Double
    Dim mdOriginalPLotArea As Double
    Dim mdFinalPlotArea As Double
    Dim miIsSiteAffect_RoadWidening As Int16
    Dim miIsAffectedLand_HandOverFree As Int16
    Dim miIsAffectedLand_NotHandOver As Int16
    Dim miIsApplicant_HandOverLand As Int16
    Dim miIsAffectedLand_LA As Int16
    Dim miProposedLocation As Int16
    Dim miCommRoadID As Int32
    Dim miPublicRoadID As Int32
    Dim mdProposedRoadWidth As Double
    Dim miAeroDistFunnel As Int16
    Dim miAeroDistTransitionalArea As Int16
    Dim msPlotAddress As String
    ''' <summary>
    ''' Values written to the ActivePlot column by UpdateSetActivePlot and DetachPlotDetails.
    ''' DActive (0) is the default DetachPlotDetails applies when it unlinks a colony plot.
    ''' </summary>
    Public Enum enActivePlot
        Active = 1
        DActive = 0
    End Enum
    ''' <summary>
    ''' Filter values for GetListOfPlots. Its default of -1 is neither member, and that method
    ''' treats any negative value as "no type filter".
    ''' </summary>
    Public Enum enPlotType
        Plot = 0
        Colony = 1
    End Enum
#Region " Property Get & Set "
    ''' <summary>
    ''' Ini_PlotDetails sets this through the property, and Update uses its value in the WHERE
    ''' clause, so it must name an existing row before Update is called.
    ''' </summary>
    Public Property PlotID() As Int32
        Get
            Return miPlotID
        End Get
        Set(ByVal Value As Int32)
            miPlotID = Value
        End Set
    End Property

    Public Property ProposalId() As Int32
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Int32)
            miProposalId = Value
        End Set
    End Property

    Public Property LandUse() As Int32
        Get
            Return miLandUse
        End Get
        Set(ByVal Value As Int32)
            miLandUse = Value
        End Set
    End Property

    Public Property LandSubUse() As Int32
        Get
            Return miLandSubUse
        End Get
        Set(ByVal Value As Int32)
            miLandSubUse = Value
        End Set
    End Property
    Public Property AreaZone() As Int32
        Get
            Return miAreaZone
        End Get
        Set(ByVal Value As Int32)
            miAreaZone = Value
        End Set
    End Property
    Public Property Generating_TDR_Zone() As Double
        Get
            Return mdGenerating_TDR_Zone
        End Get
        Set(ByVal Value As Double)
            mdGenerating_TDR_Zone = Value
        End Set
    End Property
    Public Property Receiving_TDR_Zone() As Double
        Get
            Return mdReceiving_TDR_Zone
        End Get
        Set(ByVal Value As Double)
            mdReceiving_TDR_Zone = Value
        End Set
    End Property

    Public Property PlotName() As String
        Get
            Return msPlotName
        End Get
        Set(ByVal Value As String)
            msPlotName = Value
        End Set
    End Property

    Public Property PlotArea() As Double
        Get
            Return mdPlotArea
        End Get
        Set(ByVal Value As Double)
            mdPlotArea = Value
        End Set
    End Property

    Public Property TotalBuiltupArea() As Double
        Get
            Return mdTotalBuiltupArea
        End Get
        Set(ByVal Value As Double)
            mdTotalBuiltupArea = Value
        End Set
    End Property

    Public Property Coverage() As Double
        Get
            Return mdCoverage
        End Get
        Set(ByVal Value As Double)
            mdCoverage = Value
        End Set
    End Property

    Public Property MeansofAccessWidth() As Double
        Get
            Return mdMeansofAccessWidth
        End Get
        Set(ByVal Value As Double)
            mdMeansofAccessWidth = Value
        End Set
    End Property

    Public Property AmenityArea() As Double
        Get
            Return mdAmenityArea
        End Get
        Set(ByVal Value As Double)
            mdAmenityArea = Value
        End Set
    End Property

    Public Property RecreationalArea() As Double
        Get
            Return mdRecreationalArea
        End Get
        Set(ByVal Value As Double)
            mdRecreationalArea = Value
        End Set
    End Property

    Public Property CommonParking() As Double
        Get
            Return mdCommonParking
        End Get
        Set(ByVal Value As Double)
            mdCommonParking = Value
        End Set
    End Property

    Public Property TotalCarpetArea() As Double
        Get
            Return mdTotalCarpetArea
        End Get
        Set(ByVal Value As Double)
            mdTotalCarpetArea = Value
        End Set
    End Property

    Public Property PlinthArea() As Double
        Get
            Return mdPlinthArea
        End Get
        Set(ByVal Value As Double)
            mdPlinthArea = Value
        End Set
    End Property

    Public Property ProposedFAR() As Double
        Get
            Return mdProposedFAR
        End Get
        Set(ByVal Value As Double)
            mdProposedFAR = Value
        End Set
    End Property

    Public Property VerifiedFlag() As Int16
        Get
            Return miVerifiedFlag
        End Get
        Set(ByVal Value As Int16)
            miVerifiedFlag = Value
        End Set
    End Property

    Public Property VerifiedOn() As Date
        Get
            Return mdtVerifiedOn
        End Get
        Set(ByVal Value As Date)
            mdtVerifiedOn = Value
        End Set
    End Property

    Public Property VerifiedByID() As Int32
        Get
            Return miVerifiedByID
        End Get
        Set(ByVal Value As Int32)
            miVerifiedByID = Value
        End Set
    End Property

    Public Property ActivePlot() As Int16
        Get
            Return miActivePlot
        End Get
        Set(ByVal Value As Int16)
            miActivePlot = Value
        End Set
    End Property

    Public Property IsTypeDesignPlot() As Int32
        Get
            Return miIsTypeDesignPlot
        End Get
        Set(ByVal Value As Int32)
            miIsTypeDesignPlot = Value
        End Set
    End Property

    Public Property isAdditionalParkingCheckReq() As Int16
        Get
            Return miisAdditionalParkingCheckReq
        End Get
        Set(ByVal Value As Int16)
            miisAdditionalParkingCheckReq = Value
        End Set
    End Property

    Public Property LocationType() As Int32
        Get
            Return miLocationType
        End Get
        Set(ByVal Value As Int32)
            miLocationType = Value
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

    Public Property IsPlotInschema() As Int16
        Get
            Return miIsPlotInschema
        End Get
        Set(ByVal Value As Int16)
            miIsPlotInschema = Value
        End Set
    End Property

    Public Property ColonyID() As Int32
        Get
            Return miColonyID
        End Get
        Set(ByVal Value As Int32)
            miColonyID = Value
        End Set
    End Property

    Public Property ReadyRecValue() As Double
        Get
            Return mdReadyRecValue
        End Get
        Set(ByVal Value As Double)
            mdReadyRecValue = Value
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

    Public Property Aerodrometype() As Int32
        Get
            Return miAerodrometype
        End Get
        Set(ByVal Value As Int32)
            miAerodrometype = Value
        End Set
    End Property

    Public Property Aero_Distance() As Int32
        Get
            Return miAero_Distance
        End Get
        Set(ByVal Value As Int32)
            miAero_Distance = Value
        End Set
    End Property

    Public Property PermissibleFSI() As Double
        Get
            Return mdPermissibleFSI
        End Get
        Set(ByVal Value As Double)
            mdPermissibleFSI = Value
        End Set
    End Property

    Public Property ExistingFSI() As Double
        Get
            Return mdExistingFSI
        End Get
        Set(ByVal Value As Double)
            mdExistingFSI = Value
        End Set
    End Property

    Public Property TPSchemeNo() As String
        Get
            Return msTPSchemeNo
        End Get
        Set(ByVal Value As String)
            msTPSchemeNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the Int16 field as Int32. A value outside -32768 to 32767 raises an
    ''' OverflowException in this setter, before anything reaches the database.
    ''' </summary>
    Public Property IsCornerPlot() As Int32
        Get
            Return miIsCornerPlot
        End Get
        Set(ByVal Value As Int32)
            miIsCornerPlot = Value
        End Set
    End Property

    Public Property CornerRadius() As Double
        Get
            Return mdCornerRadius
        End Get
        Set(ByVal Value As Double)
            mdCornerRadius = Value
        End Set
    End Property

    Public Property PlotLength() As Double
        Get
            Return mdPlotLength
        End Get
        Set(ByVal Value As Double)
            mdPlotLength = Value
        End Set
    End Property

    Public Property PlotBreadth() As Double
        Get
            Return mdPlotBreadth
        End Get
        Set(ByVal Value As Double)
            mdPlotBreadth = Value
        End Set
    End Property

    Public Property FrontMargin() As Double
        Get
            Return mdFrontMargin
        End Get
        Set(ByVal Value As Double)
            mdFrontMargin = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores a Double into the Int32 field, so fractional input is rounded by VB's conversion to
    ''' the nearest whole number, with halves going to the even number: 2.5 is stored as 2 and 3.5
    ''' as 4. The getter returns that whole number as a Double.
    ''' </summary>
    Public Property PlotType() As Double
        Get
            Return miPlotType
        End Get
        Set(ByVal Value As Double)
            miPlotType = Value
        End Set
    End Property

    Public Property RearMargin() As Double
        Get
            Return mdRearMargin
        End Get
        Set(ByVal Value As Double)
            mdRearMargin = Value
        End Set
    End Property

    Public Property Side1Margin() As Double
        Get
            Return mdSide1Margin
        End Get
        Set(ByVal Value As Double)
            mdSide1Margin = Value
        End Set
    End Property

    Public Property Side2Margin() As Double
        Get
            Return mdSide2Margin
        End Get
        Set(ByVal Value As Double)
            mdSide2Margin = Value
        End Set
    End Property

    Public Property Side1Front() As Double
        Get
            Return mdSide1Front
        End Get
        Set(ByVal Value As Double)
            mdSide1Front = Value
        End Set
    End Property

    Public Property Side2Front() As Double
        Get
            Return mdSide2Front
        End Get
        Set(ByVal Value As Double)
            mdSide2Front = Value
        End Set
    End Property

    Public Property PlotCategory() As Int32
        Get
            Return miPlotCategory
        End Get
        Set(ByVal Value As Int32)
            miPlotCategory = Value
        End Set
    End Property

    Public Property PlotSubCategory() As Int32
        Get
            Return miPlotSubCategory
        End Get
        Set(ByVal Value As Int32)
            miPlotSubCategory = Value
        End Set
    End Property

    Public Property PlotStatus() As String
        Get
            Return msPlotStatus
        End Get
        Set(ByVal Value As String)
            msPlotStatus = Value
        End Set
    End Property

    Public Property AdditionalFSI() As Double
        Get
            Return mdAdditionalFSI
        End Get
        Set(ByVal Value As Double)
            mdAdditionalFSI = Value
        End Set
    End Property

    Public Property OriginalPLotArea() As Double
        Get
            Return mdOriginalPLotArea
        End Get
        Set(ByVal Value As Double)
            mdOriginalPLotArea = Value
        End Set
    End Property

    Public Property FinalPlotArea() As Double
        Get
            Return mdFinalPlotArea
        End Get
        Set(ByVal Value As Double)
            mdFinalPlotArea = Value
        End Set
    End Property

    Public Property IsSiteAffect_RoadWidening() As Int16
        Get
            Return miIsSiteAffect_RoadWidening
        End Get
        Set(ByVal Value As Int16)
            miIsSiteAffect_RoadWidening = Value
        End Set
    End Property

    Public Property IsAffectedLand_HandOverFree() As Int16
        Get
            Return miIsAffectedLand_HandOverFree
        End Get
        Set(ByVal Value As Int16)
            miIsAffectedLand_HandOverFree = Value
        End Set
    End Property

    Public Property IsAffectedLand_NotHandOver() As Int16
        Get
            Return miIsAffectedLand_NotHandOver
        End Get
        Set(ByVal Value As Int16)
            miIsAffectedLand_NotHandOver = Value
        End Set
    End Property

    Public Property IsApplicant_HandOverLand() As Int16
        Get
            Return miIsApplicant_HandOverLand
        End Get
        Set(ByVal Value As Int16)
            miIsApplicant_HandOverLand = Value
        End Set
    End Property

    Public Property IsAffectedLand_LA() As Int16
        Get
            Return miIsAffectedLand_LA
        End Get
        Set(ByVal Value As Int16)
            miIsAffectedLand_LA = Value
        End Set
    End Property

    ''' <summary>
    ''' Like IsCornerPlot, this exposes an Int16 field as Int32, so the setter overflows on values
    ''' outside the Int16 range.
    ''' </summary>
    Public Property ProposedLocation() As Int32
        Get
            Return miProposedLocation
        End Get
        Set(ByVal Value As Int32)
            miProposedLocation = Value
        End Set
    End Property

    Public Property CommRoadID() As Int32
        Get
            Return miCommRoadID
        End Get
        Set(ByVal Value As Int32)
            miCommRoadID = Value
        End Set
    End Property

    Public Property PublicRoadID() As Int32
        Get
            Return miPublicRoadID
        End Get
        Set(ByVal Value As Int32)
            miPublicRoadID = Value
        End Set
    End Property

    Public Property ProposedRoadWidth() As Double
        Get
            Return mdProposedRoadWidth
        End Get
        Set(ByVal Value As Double)
            mdProposedRoadWidth = Value
        End Set
    End Property

    Public Property AeroDistFunnel() As Int16
        Get
            Return miAeroDistFunnel
        End Get
        Set(ByVal Value As Int16)
            miAeroDistFunnel = Value
        End Set
    End Property

    Public Property AeroDistTransitionalArea() As Int16
        Get
            Return miAeroDistTransitionalArea
        End Get
        Set(ByVal Value As Int16)
            miAeroDistTransitionalArea = Value
        End Set
    End Property

    Public Property PlotAddress() As String
        Get
            Return msPlotAddress
        End Get
        Set(ByVal Value As String)
            msPlotAddress = Value
        End Set
    End Property
#End Region


    ''' Function to Save plots detail 
    ''' </summary>
    ''' <returns> Returns the new PlotID if succesfull, else -1</returns>
    ''' <remarks> </remarks>
    ''' <history>
    ''' 	[  ]	27/04/2008	Created
    ''' </history>
    Public Function Save()
        ' Builds one INSERT whose column list and value list are matched by position. A column
        ' added on one side and not at the same place on the other shifts every later value into
        ' the wrong column. PlotID is not in the list, so the key comes from the database and is
        ' read back from AddData.
        Dim lsSql As New StringBuilder
        Dim mlCommit As Boolean
        Try
            ' The values follow the column order exactly. Strings, VerifiedOn and PlotArea go
            ' through GetQuote, and the other numbers are concatenated as their text form.
            lsSql.Append(" Insert Into B_Colony_Plots ").Append(" (ProposalId,LandUse,LandSubUse,AreaZone,Generating_TDR_Zone,Receiving_TDR_Zone,PlotName,PlotArea,") _
                                                    .Append(" TotalBuiltupArea,Coverage,MeansofAccessWidth,AmenityArea,RecreationalArea,CommonParking,") _
                                                    .Append(" TotalCarpetArea,PlinthArea,ProposedFAR,VerifiedFlag,VerifiedOn,VerifiedByID,ActivePlot,") _
                                                    .Append(" IsTypeDesignPlot,isAdditionalParkingCheckReq,LocationType,North,North_Value,South,South_Value,") _
                                                    .Append(" West,West_Value,East,East_Value,IsPlotInschema,ColonyID,ReadyRecValue,RoadWidth,Aerodrometype,") _
                                                    .Append(" Aero_Distance,PermissibleFSI,ExistingFSI,TPSchemeNo,IsCornerPlot,CornerRadius,PlotLength,PlotBreadth,") _
                                                    .Append(" FrontMargin,RearMargin,Side1Margin,Side2Margin,PlotType,Side1Front,Side2Front,PlotCategory,PlotSubCategory,PlotStatus,") _
                                                    .Append(" AdditionalFSI,OriginalPLotArea, FinalPlotArea, IsSiteAffect_RoadWidening, IsAffectedLand_HandOverFree, IsAffectedLand_NotHandOver,") _
                                                    .Append(" IsApplicant_HandOverLand,IsAffectedLand_LA, ProposedLocation,CommRoadID,PublicRoadID,ProposedRoadWidth, AeroDistFunnel, AeroDistTransitionalArea, PlotAddress").Append(")").Append(" Values (").Append(miProposalId & ",") _
                                                    .Append(miLandUse & ", ").Append(miLandSubUse & ",").Append(miAreaZone & ",") _
                                                    .Append(mdGenerating_TDR_Zone & ",").Append(mdReceiving_TDR_Zone & ",") _
                                                    .Append(GetQuote(msPlotName) & ",").Append(GetQuote(mdPlotArea) & ",") _
                                                    .Append(mdTotalBuiltupArea & ",").Append(mdCoverage & ",") _
                                                    .Append(mdMeansofAccessWidth & ",").Append(mdAmenityArea & ",") _
                                                    .Append(mdRecreationalArea & ",").Append(mdCommonParking & ",") _
                                                    .Append(mdTotalCarpetArea & ",").Append(mdPlinthArea & ",") _
                                                    .Append(mdProposedFAR & ",").Append(miVerifiedFlag & ",") _
                                                    .Append(GetQuote(mdtVerifiedOn) & ",").Append(miVerifiedByID & ",") _
                                                    .Append(miActivePlot & ",").Append(miIsTypeDesignPlot & ",") _
                                                    .Append(miisAdditionalParkingCheckReq & ",").Append(miLocationType & ",") _
                                                    .Append(GetQuote(msNorth) & ",")



            ' Continues the value list from North_Value through IsPlotInschema. The trailing ", "
            ' is there because ColonyID is appended next.
            lsSql.Append(GetQuote(msNorth_Value) & ",").Append(GetQuote(msSouth) & ",") _
                .Append(GetQuote(msSouth_Value) & ",").Append(GetQuote(msWest) & ",") _
                .Append(GetQuote(msWest_Value) & ",").Append(GetQuote(msEast) & ",") _
                .Append(GetQuote(msEast_Value) & "," & miIsPlotInschema & ", ")
            ' A ColonyID of 14 appends "14, ", while 0 or -1 appends "NULL, ". The Get queries
            ' later turn that NULL back into 0.
            If (miColonyID > 0) Then

                lsSql.Append(miColonyID & ", ")
            Else
                lsSql.Append("NULL, ")
            End If

            lsSql.Append(mdReadyRecValue & ",").Append(mdRoadWidth & ",") _
                .Append(miAerodrometype & ",").Append(miAero_Distance & ",") _
                .Append(mdPermissibleFSI & ",").Append(mdExistingFSI & ",") _
                .Append(GetQuote(msTPSchemeNo) & ",").Append(miIsCornerPlot & ",") _
                .Append(mdCornerRadius & ",").Append(mdPlotLength & ",") _
                .Append(mdPlotBreadth & ",").Append(mdFrontMargin & " ,") _
                .Append(mdRearMargin & ",").Append(mdSide1Margin & ",") _
                .Append(mdSide2Margin & ",").Append(miPlotType & " , ")

            ' Each Append ends with a comma except the one for FinalPlotArea, which is why the
            ' next block starts with a leading comma.
            lsSql.Append(mdSide1Front & ",") _
                .Append(mdSide2Front & ",").Append(miPlotCategory & ",") _
                .Append(miPlotSubCategory & ",").Append(GetQuote(msPlotStatus) & ",") _
                .Append(mdAdditionalFSI & ",").Append(mdOriginalPLotArea & ",").Append(mdFinalPlotArea)


            ' The road-widening and hand-over flags follow FinalPlotArea in the same order as in
            ' the column list.
            lsSql.Append("," & miIsSiteAffect_RoadWidening & "," & miIsAffectedLand_HandOverFree & "," & miIsAffectedLand_NotHandOver & "," & miIsApplicant_HandOverLand)

            ' The final values, ending with PlotAddress, match the tail of the column list, and no
            ' comma follows the last value.
            lsSql.Append("," & miIsAffectedLand_LA & "," & miProposedLocation & "," & miCommRoadID & "," & miPublicRoadID & "," & mdProposedRoadWidth & "," & miAeroDistFunnel & "," & miAeroDistTransitionalArea & "," & GetQuote(msPlotAddress))

            ' Closes the VALUES list; the statement is complete only after this Append.
            lsSql.Append(")")

            ' The flag returned by BeginTrans is kept in mlCommit and handed unchanged to
            ' CommitTrans, or to RollBackTrans on failure.
            mlCommit = BeginTrans()
            ' AddData's result becomes both the field and the return value. After a successful
            ' Save the same object can therefore be passed to Update without reloading.
            miPlotID = AddData(lsSql.ToString(), "B_Colony_Plots")
            CommitTrans(mlCommit)
            Return miPlotID
        Catch ex As Exception
            ' Any exception, including one raised while building the text, is logged and followed
            ' by RollBackTrans with whatever mlCommit holds, which is False if BeginTrans was
            ' never reached. Save then returns -1. If the failure came after AddData returned,
            ' miPlotID keeps the new value.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Colony_Plots", "SavePlotDetails", ex.Message)
            RollBackTrans(mlCommit)
            Return -1
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function to get plots detail from PlotID.
    ''' </summary>
    ''' <remarks> </remarks>
    ''' <history>
    ''' 	[ 1/05/2008	Created
    ''' </history>
    Public Function GetPlotDetails(ByVal miPlotID As Int32, Optional ByVal miProposalId As Int32 = 0, Optional ByVal psDataSource As String = "TCDataSource")
        ' The parameters share their names with the fields and hide them here, so miPlotID and
        ' miProposalId in this method are the arguments, and the field has to be reached through
        ' Me. The SELECT names every column Ini_PlotDetails reads, with ColonyID wrapped in Isnull
        ' so a NULL loads as 0.
        Dim lsSql As New StringBuilder
        Dim lodsPlotDetail As DataSet
        Try
            lsSql.Append(" Select PlotID,ProposalId,LandUse,LandSubUse,AreaZone,Generating_TDR_Zone,Receiving_TDR_Zone,") _
               .Append(" PlotName,PlotArea,TotalBuiltupArea,Coverage,MeansofAccessWidth,AmenityArea,RecreationalArea,CommonParking,") _
               .Append(" TotalCarpetArea,PlinthArea,ProposedFAR,VerifiedFlag,VerifiedOn,VerifiedByID,ActivePlot,IsTypeDesignPlot,") _
               .Append(" isAdditionalParkingCheckReq,LocationType,North,North_Value,South,South_Value,West,West_Value,East,East_Value,") _
               .Append(" IsPlotInschema,Isnull(ColonyID,0) as ColonyID,ReadyRecValue,RoadWidth,Aerodrometype,Aero_Distance,PermissibleFSI,ExistingFSI,TPSchemeNo,") _
               .Append(" IsCornerPlot,CornerRadius,PlotLength,PlotBreadth,FrontMargin,RearMargin,Side1Margin,Side2Margin,PlotType,Side1Front,Side2Front,PlotCategory,") _
               .Append(" PlotSubCategory, PlotStatus, AdditionalFSI,OriginalPLotArea, FinalPlotArea, IsSiteAffect_RoadWidening, IsAffectedLand_HandOverFree,  ") _
               .Append(" IsAffectedLand_NotHandOver, IsApplicant_HandOverLand, IsAffectedLand_LA,ProposedLocation,CommRoadID,PublicRoadID,ProposedRoadWidth, AeroDistFunnel, AeroDistTransitionalArea, PlotAddress").Append(" From  B_Colony_Plots Where 1=1 AND PlotId = ").Append(miPlotID)
            ' The proposal filter is added only when miProposalId is nonzero. A call with (8, 0)
            ' matches on PlotId 8 alone. A call with (8, 3) also requires ProposalId 3, so plot 8
            ' linked to another proposal is treated as not found.
            If miProposalId <> 0 Then
                lsSql = lsSql.Append(" AND ProposalId = ").Append(miProposalId)
            End If
            ' psDataSource defaults to TCDataSource and is passed as GetData's fourth argument.
            ' The other two positions are left at GetData's own defaults.
            lodsPlotDetail = GetData(lsSql.ToString(), , , psDataSource)
            ' Rows.Count is used as a Boolean, so any nonzero count is True. Only the first row is
            ' loaded.
            If lodsPlotDetail.Tables(0).Rows.Count Then
                Ini_PlotDetails(lodsPlotDetail.Tables(0).Rows(0))
            Else
                ' Me is required here, because a bare miPlotID would assign the parameter. Only
                ' PlotID is reset, so an object reused for a lookup that finds nothing still
                ' carries the other values of the plot it held before.
                Me.miPlotID = 0
            End If
        Catch ex As Exception
            ' The error is logged and not rethrown. The function returns no value on any path, so
            ' callers judge the result from PlotID and the properties.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Colony_Plots", "GetPlotDetailsById", ex.Message)
        Finally
            ' The DataSet can be disposed here because Ini_PlotDetails has already assigned its
            ' values into the fields.
            If lodsPlotDetail IsNot Nothing Then lodsPlotDetail.Dispose()
            lodsPlotDetail = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function to get plots detail from ProposalId.
    ''' </summary>
    ''' <remarks> </remarks>
    ''' <history>
    ''' 	[ 1/05/2008	Created
    ''' </history>
    Public Function GetPlotDetailByProposalID(ByVal miProposalId As Int32, Optional ByVal psDataSource As String = "TCDataSource")
        ' Uses the same column list as GetPlotDetails but selects by ProposalId alone. If several
        ' rows carry the proposal, only the first row returned is loaded, and without an ORDER BY
        ' the database decides which row that is. After UpdatePlotProposalId has run for a
        ' proposal, at most one row carries it.
        Dim lsSql As New StringBuilder
        Dim lodsPlotDetail As DataSet
        Try
            lsSql.Append(" Select PlotID,ProposalId,LandUse,LandSubUse,AreaZone,Generating_TDR_Zone,Receiving_TDR_Zone,") _
               .Append(" PlotName,PlotArea,TotalBuiltupArea,Coverage,MeansofAccessWidth,AmenityArea,RecreationalArea,CommonParking,") _
               .Append(" TotalCarpetArea,PlinthArea,ProposedFAR,VerifiedFlag,VerifiedOn,VerifiedByID,ActivePlot,IsTypeDesignPlot,") _
               .Append(" isAdditionalParkingCheckReq,LocationType,North,North_Value,South,South_Value,West,West_Value,East,East_Value,") _
               .Append(" IsPlotInschema,Isnull(ColonyID,0) as ColonyID,ReadyRecValue,RoadWidth,Aerodrometype,Aero_Distance,PermissibleFSI,ExistingFSI,TPSchemeNo,") _
               .Append(" IsCornerPlot,CornerRadius,PlotLength,PlotBreadth,FrontMargin,RearMargin,Side1Margin,Side2Margin,PlotType,Side1Front,Side2Front,PlotCategory,") _
               .Append(" PlotSubCategory, PlotStatus, AdditionalFSI,OriginalPLotArea, FinalPlotArea, IsSiteAffect_RoadWidening, IsAffectedLand_HandOverFree,  ") _
               .Append(" IsAffectedLand_NotHandOver, IsApplicant_HandOverLand, IsAffectedLand_LA,ProposedLocation,CommRoadID,PublicRoadID,ProposedRoadWidth, AeroDistFunnel, AeroDistTransitionalArea, PlotAddress").Append(" From  B_Colony_Plots Where 1=1 AND ProposalId = ").Append(miProposalId)
            lodsPlotDetail = GetData(lsSql.ToString(), , , psDataSource)
            If lodsPlotDetail.Tables(0).Rows.Count Then
                Ini_PlotDetails(lodsPlotDetail.Tables(0).Rows(0))
            Else
                ' No parameter hides the field in this method, so this resets the object's PlotID.
                miPlotID = 0
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Colony_Plots", "GetPlotDetailByProposalID", ex.Message)
        Finally
            If lodsPlotDetail IsNot Nothing Then lodsPlotDetail.Dispose()
            lodsPlotDetail = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This function is used to initialize the values to the properties of the class 
    ''' form the given datarow.
    ''' </summary>
    ''' <param name="pyDataRow">DataRow which holds the plot details.</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	[ 25/04/2008]	Created
    ''' </history>
    Friend Sub Ini_PlotDetails(ByVal pyDataRow As DataRow)
        ' Each column value is converted implicitly to its property's type. A DBNull in any column
        ' raises an InvalidCastException part way through, leaving the properties above it already
        ' overwritten; of the columns read here, only ColonyID is wrapped in Isnull by both
        ' queries. A column missing from the row makes the indexer throw. Because the method is
        ' Friend, it can be called only from within the same assembly.
        PlotID = pyDataRow("PlotID")
        ProposalId = pyDataRow("ProposalId")
        LandUse = pyDataRow("LandUse")
        LandSubUse = pyDataRow("LandSubUse")
        AreaZone = pyDataRow("AreaZone")
        Generating_TDR_Zone = pyDataRow("Generating_TDR_Zone")
        Receiving_TDR_Zone = pyDataRow("Receiving_TDR_Zone")
        PlotName = pyDataRow("PlotName")
        PlotArea = pyDataRow("PlotArea")
        TotalBuiltupArea = pyDataRow("TotalBuiltupArea")
        Coverage = pyDataRow("Coverage")
        MeansofAccessWidth = pyDataRow("MeansofAccessWidth")
        AmenityArea = pyDataRow("AmenityArea")
        RecreationalArea = pyDataRow("RecreationalArea")
        CommonParking = pyDataRow("CommonParking")
        TotalCarpetArea = pyDataRow("TotalCarpetArea")
        PlinthArea = pyDataRow("PlinthArea")
        ProposedFAR = pyDataRow("ProposedFAR")
        VerifiedFlag = pyDataRow("VerifiedFlag")
        VerifiedOn = pyDataRow("VerifiedOn")
        VerifiedByID = pyDataRow("VerifiedByID")
        ActivePlot = pyDataRow("ActivePlot")
        IsTypeDesignPlot = pyDataRow("IsTypeDesignPlot")
        isAdditionalParkingCheckReq = pyDataRow("isAdditionalParkingCheckReq")
        LocationType = pyDataRow("LocationType")
        North = pyDataRow("North")
        North_Value = pyDataRow("North_Value")
        South = pyDataRow("South")
        South_Value = pyDataRow("South_Value")
        West = pyDataRow("West")
        West_Value = pyDataRow("West_Value")
        East = pyDataRow("East")
        East_Value = pyDataRow("East_Value")
        IsPlotInschema = pyDataRow("IsPlotInschema")
        East_Value = pyDataRow("East_Value")
        ' This arrives as 0 when the stored ColonyID is NULL, so a reloaded object keeps the "no
        ' colony" meaning that Save and Update write back as NULL.
        ColonyID = pyDataRow("ColonyID")
        ReadyRecValue = pyDataRow("ReadyRecValue")
        RoadWidth = pyDataRow("RoadWidth")
        Aerodrometype = pyDataRow("Aerodrometype")
        Aero_Distance = pyDataRow("Aero_Distance")
        PermissibleFSI = pyDataRow("PermissibleFSI")
        ExistingFSI = pyDataRow("ExistingFSI")
        TPSchemeNo = pyDataRow("TPSchemeNo")
        IsCornerPlot = pyDataRow("IsCornerPlot")
        CornerRadius = pyDataRow("CornerRadius")
        PlotLength = pyDataRow("PlotLength")
        PlotBreadth = pyDataRow("PlotBreadth")
        FrontMargin = pyDataRow("FrontMargin")
        RearMargin = pyDataRow("RearMargin")
        Side1Margin = pyDataRow("Side1Margin")
        Side2Margin = pyDataRow("Side2Margin")
        ' Goes through the Double PlotType property, which stores the value in the Int32 field.
        PlotType = pyDataRow("PlotType")
        Side1Front = pyDataRow("Side1Front")
        Side2Front = pyDataRow("Side2Front")
        PlotCategory = pyDataRow("PlotCategory")
        PlotSubCategory = pyDataRow("PlotSubCategory")
        PlotStatus = pyDataRow("PlotStatus")
        AdditionalFSI = pyDataRow("AdditionalFSI")
        OriginalPLotArea = pyDataRow("OriginalPLotArea")
        FinalPlotArea = pyDataRow("FinalPlotArea")
        IsSiteAffect_RoadWidening = pyDataRow("IsSiteAffect_RoadWidening")
        IsAffectedLand_HandOverFree = pyDataRow("IsAffectedLand_HandOverFree")
        IsAffectedLand_NotHandOver = pyDataRow("IsAffectedLand_NotHandOver")
        IsApplicant_HandOverLand = pyDataRow("IsApplicant_HandOverLand")
        IsAffectedLand_LA = pyDataRow("IsAffectedLand_LA")
        ProposedLocation = pyDataRow("ProposedLocation")
        CommRoadID = pyDataRow("CommRoadID")
        PublicRoadID = pyDataRow("PublicRoadID")
        ProposedRoadWidth = pyDataRow("ProposedRoadWidth")
        AeroDistFunnel = pyDataRow("AeroDistFunnel")
        AeroDistTransitionalArea = pyDataRow("AeroDistTransitionalArea")
        PlotAddress = pyDataRow("PlotAddress")

    End Sub
    Public Function Update()
        ' Rewrites every column except ProposalId and PlotID in the row whose PlotID equals this
        ' object's PlotID. The proposal link is changed only by UpdatePlotProposalId or
        ' DetachPlotDetails. Load the object with a Get method or Save it first, so that PlotID
        ' names the intended row.
        Dim lsSql As New System.Text.StringBuilder
        Try

            ' Every SET item, including the last one for AdditionalFSI, ends with a comma because
            ' ColonyID is always appended next. Strings and VerifiedOn go through
            ' clsFunctions.GetQuote, and numbers are appended directly. PlotStatus and
            ' AdditionalFSI are read from their fields, which hold the same values as their
            ' properties.
            lsSql.Append(" Update B_Colony_Plots set  ").Append("  LandUse = ").Append(LandUse).Append(",").Append("  LandSubUse = ").Append(LandSubUse).Append(",").Append("  AreaZone	= ").Append(AreaZone).Append(",").Append("  Generating_TDR_Zone= ").Append(Generating_TDR_Zone).Append(",").Append("  Receiving_TDR_Zone = ").Append(Receiving_TDR_Zone).Append(",").Append("  PlotName	= ").Append(clsFunctions.GetQuote(PlotName)).Append(",").Append("  PlotArea	= ").Append(PlotArea).Append(",").Append("  TotalBuiltupArea	= ").Append(TotalBuiltupArea).Append(",").Append("  Coverage	= ").Append(Coverage).Append(",").Append("  MeansofAccessWidth	= ").Append(MeansofAccessWidth).Append(",").Append("  AmenityArea = ").Append(AmenityArea).Append(",").Append("  RecreationalArea	= ").Append(RecreationalArea).Append(",").Append("  CommonParking 	= ").Append(CommonParking).Append(",").Append("  TotalCarpetArea	= ").Append(TotalCarpetArea).Append(",").Append("	PlinthArea	= ").Append(PlinthArea).Append(",").Append("	ProposedFAR	= ").Append(ProposedFAR).Append(",").Append("	VerifiedFlag	= ").Append(VerifiedFlag).Append(",").Append("	VerifiedOn	= ").Append(clsFunctions.GetQuote(VerifiedOn)).Append(",").Append("	VerifiedByID	= ").Append(VerifiedByID).Append(",").Append("	ActivePlot	= ").Append(ActivePlot).Append(",").Append("	IsTypeDesignPlot	= ").Append(IsTypeDesignPlot).Append(",").Append("	isAdditionalParkingCheckReq = ").Append(isAdditionalParkingCheckReq).Append(",").Append("	LocationType	= ").Append(LocationType).Append(",").Append("	North	= ").Append(clsFunctions.GetQuote(North)).Append(",").Append("	North_Value = ").Append(clsFunctions.GetQuote(North_Value)).Append(",").Append("	South	= ").Append(clsFunctions.GetQuote(South)).Append(",").Append("	South_Value	= ").Append(clsFunctions.GetQuote(South_Value)).Append(",").Append("	West	= ").Append(clsFunctions.GetQuote(West)).Append(",").Append("	West_Value = ").Append(clsFunctions.GetQuote(West_Value)).Append(",").Append("	East = ").Append(clsFunctions.GetQuote(East)).Append(",").Append("	East_Value	= ").Append(clsFunctions.GetQuote(East_Value)).Append(",").Append("	IsPlotInschema = ").Append(IsPlotInschema).Append(",").Append("	ReadyRecValue	= ").Append(ReadyRecValue).Append(",").Append("	RoadWidth	= ").Append(RoadWidth).Append(",").Append("	Aerodrometype	= ").Append(Aerodrometype).Append(",").Append("	Aero_Distance	= ").Append(Aero_Distance).Append(",").Append("	PermissibleFSI	= ").Append(PermissibleFSI).Append(",").Append("	TPSchemeNo	= ").Append(clsFunctions.GetQuote(TPSchemeNo)).Append(",").Append("	IsCornerPlot	= ").Append(IsCornerPlot).Append(",").Append("	CornerRadius	= ").Append(CornerRadius).Append(",").Append("	PlotLength	= ").Append(PlotLength).Append(",").Append("	PlotBreadth	= ").Append(PlotBreadth).Append(",").Append("	FrontMargin	= ").Append(FrontMargin).Append(",").Append("	RearMargin	= ").Append(RearMargin).Append(",").Append("	Side1Margin	= ").Append(Side1Margin).Append(",").Append("	Side2Margin	= ").Append(Side2Margin).Append(",").Append("	PlotType	= ").Append(PlotType).Append(",").Append("	Side1Front	= ").Append(Side1Front).Append(",").Append("	Side2Front 	= ").Append(Side2Front).Append(",").Append("	PlotCategory 	= ").Append(PlotCategory).Append(",").Append("	PlotSubCategory	= ").Append(PlotSubCategory).Append(",").Append("	PlotStatus	= ").Append(clsFunctions.GetQuote(msPlotStatus)).Append(",").Append("	ExistingFSI	= ").Append(ExistingFSI).Append(",").Append("	OriginalPLotArea	= ").Append(OriginalPLotArea).Append(",").Append("	FinalPlotArea	= ").Append(FinalPlotArea).Append(",").Append("	IsSiteAffect_RoadWidening	= ").Append(IsSiteAffect_RoadWidening).Append(",").Append("	IsAffectedLand_HandOverFree	= ").Append(IsAffectedLand_HandOverFree).Append(",").Append("	IsAffectedLand_NotHandOver	= ").Append(IsAffectedLand_NotHandOver).Append(",").Append("	IsApplicant_HandOverLand	= ").Append(IsApplicant_HandOverLand).Append(",").Append("	IsAffectedLand_LA	= ").Append(IsAffectedLand_LA).Append(",").Append("	ProposedLocation	= ").Append(ProposedLocation).Append(",").Append("	CommRoadID	= ").Append(CommRoadID).Append(",") _
                .Append("	PublicRoadID	= ").Append(PublicRoadID).Append(",").Append("	ProposedRoadWidth	= ").Append(ProposedRoadWidth).Append(",").Append("	AeroDistTransitionalArea	= ").Append(AeroDistTransitionalArea).Append(",").Append("	AeroDistFunnel	= ").Append(AeroDistFunnel).Append(",").Append("	PlotAddress	= ").Append(clsFunctions.GetQuote(PlotAddress)).Append(",") _
                .Append("	AdditionalFSI	= ").Append(mdAdditionalFSI).Append(",")

            ' Uses the same rule as Save: a ColonyID of 0 or less is written as NULL.
            If (miColonyID > 0) Then

                lsSql.Append("	ColonyID	= ").Append(ColonyID)

            Else
                lsSql.Append("	ColonyID	= NULL ")

            End If
            ' The WHERE clause comes last, straight after the ColonyID item, which carries no
            ' trailing comma.
            lsSql.Append(" where PlotID   = ").Append(PlotID)

            ' Runs as a single UpdateData call without BeginTrans or CommitTrans.
            UpdateData(lsSql.ToString(), "TCDataSource")
        Catch ex As Exception
            ' Unlike Save, Update logs the error and then rethrows it, so the caller sees the
            ' exception.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Colony_Plots", "Update", ex.Message)
            Throw ex
        Finally
            lsSql = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Function to update plots with Proposal Id as variable .
    ''' </summary>
    ''' <remarks> </remarks>
    ''' <history>
    ''' 	[ 4/05/2008]	Created
    ''' </history>
    Public Function UpdatePlotProposalId(ByVal miPlotID As Int32, ByVal miProposalId As Int32)

        ' Moves a proposal link onto one plot in two statements, and their order matters. Example:
        ' plots 5 and 7 carry ProposalId 12, and the call is (9, 12). The first statement sets 5
        ' and 7 to 0, then the second sets plot 9 to 12. In the reverse order, the clearing
        ' statement would also unlink plot 9.
        Dim lsSql As New StringBuilder
        Dim mlCommit As Boolean
        Try
            ' The same data source name is used for BeginTrans, CommitTrans and RollBackTrans, and
            ' the mlCommit flag from BeginTrans is passed to each of them.
            mlCommit = BeginTrans("DataSource")

            ' With miProposalId 0, this statement touches only rows that already hold 0, and the
            ' second statement then sets plot miPlotID to 0.
            lsSql.Append(" Update B_Colony_Plots set ") _
                      .Append(" ProposalId  = 0") _
                      .Append(" where ProposalId =  ").Append(miProposalId)

            UpdateData(lsSql.ToString(), "TCDataSource")

            ' A fresh builder keeps the first statement's text out of the second.
            lsSql = New StringBuilder
            lsSql.Append(" Update B_Colony_Plots set ") _
                       .Append(" ProposalId  = ").Append(miProposalId) _
                       .Append(" where PlotID =  ").Append(miPlotID)

            UpdateData(lsSql.ToString(), "TCDataSource")

            CommitTrans(mlCommit, "DataSource")
        Catch ex As Exception
            ' The error is logged, RollBackTrans is called and nothing is rethrown. The function
            ' has no return value, so callers cannot tell failure from success.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Colony_Plots", "UpdatePlotProposalId", ex.Message)
            RollBackTrans(mlCommit, "DataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function to update ActivePlot Flag as the variable .
    ''' </summary>
    ''' <remarks> </remarks>
    ''' <history>
    ''' 	[ 4/05/2008]	Created
    ''' </history>
    Public Function UpdateSetActivePlot(ByVal miPlotID As Int32, ByVal miActivePlot As enActivePlot, Optional ByVal psPlotStatus As String = "")
        ' Sets ActivePlot, and optionally PlotStatus, on the row with the given PlotID; nothing
        ' else in the row or the object changes.
        Dim lsSql As New StringBuilder
        Dim mlCommit As Boolean
        Try
            mlCommit = BeginTrans("DataSource")
            ' Trim makes a whitespace-only status count as blank. A status of "  " updates
            ' ActivePlot alone and leaves PlotStatus as stored, while any non-blank text sets both
            ' columns in one statement.
            If Trim(psPlotStatus) <> "" Then
                lsSql.Append(" Update B_Colony_Plots set ") _
                              .Append(" ActivePlot  = ").Append(miActivePlot).Append(",").Append(" PlotStatus  = ").Append(GetQuote(psPlotStatus)) _
                              .Append(" where PlotID =  ").Append(miPlotID)
            Else
                lsSql.Append(" Update B_Colony_Plots set ") _
                                                .Append(" ActivePlot  = ").Append(miActivePlot) _
                                                .Append(" where PlotID =  ").Append(miPlotID)
            End If
            ' Both branches run the same UpdateData call, and the statement text is the only
            ' difference between them.
            UpdateData(lsSql.ToString(), "TCDataSource")
            CommitTrans(mlCommit, "DataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Colony_Plots", "UpdateSetActivePlot", ex.Message)
            RollBackTrans(mlCommit, "DataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function to delete data From B_Colony_Plots Table
    ''' </summary>
    ''' <remarks> </remarks>
    ''' <history>
    ''' </history>
    Public Function DeleteByProposalID(ByVal miPlotID As Int32)
        ' Deletes the single row whose PlotID equals the argument, whatever its ColonyID or
        ' ProposalId. DetachPlotDetails, by contrast, deletes only plots that have no colony.
        Dim lsSql As String
        Dim mlCommit As Boolean
        Try
            mlCommit = BeginTrans()

            lsSql = " Delete From B_Colony_Plots where PlotID = " & miPlotID
            ' Runs between BeginTrans and CommitTrans with default arguments. On failure the error
            ' is logged, RollBackTrans is called and nothing is rethrown.
            DeleteData(lsSql.ToString, "TCDataSource")
            CommitTrans(mlCommit)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Colony_Plots", "DeleteByProposalID", ex.Message)
            RollBackTrans(mlCommit)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This function is used to check whether Plot Name is Unique or not.
    ''' </summary>
    ''' <returns>True or False</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	01.05.2008	Created
    ''' </history>
    Public Function CheckForUniquePlotName(ByVal StrValue As String, ByVal BlnMendatort As Boolean, ByVal iColonyId As Integer) As Boolean
        ' Returns True when no plot in colony iColonyId already has the name, compared after
        ' upper-casing both sides. Example: colony 3 holds "Plot A1"; StrValue "plot a1" becomes
        ' "PLOT A1", matches, and the result is False. When BlnMendatort is True, the query always
        ' runs, even for an empty name.
        Try
            Dim lsSQL As New System.Text.StringBuilder
            Dim rsPlotID As New DataSet
            If BlnMendatort = True Then
                ' The filter compares ColonyID for equality, so plots whose ColonyID is NULL never
                ' match and never count as duplicates. GetData is called with its default source
                ' arguments.
                lsSQL.Append("Select PlotName From B_Colony_Plots  Where ColonyID=" & iColonyId & " And upper(PlotName) = ").Append(GetQuote(UCase(StrValue)))
                rsPlotID = GetData(lsSQL.ToString)

                If rsPlotID.Tables(0).Rows.Count <= 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                ' When the name is optional, a blank or whitespace-only value is accepted without
                ' querying.
                If Len(Trim(StrValue)) > 0 Then
                    lsSQL.Append("Select PlotName From B_Colony_Plots Where ColonyID=" & iColonyId & " And upper(PlotName) = ").Append(GetQuote(UCase(StrValue)))
                    rsPlotID = GetData(lsSQL.ToString)

                    If rsPlotID.Tables(0).Rows.Count <= 0 Then
                        Return True
                    Else
                        Return False
                    End If

                Else
                    Return True
                End If
            End If
        Catch ex As Exception
            ' After logging, execution leaves the function without a Return, so a Boolean function
            ' yields False, and the name is reported as not unique.
            ErrorLog(Today, "RALNETEC.BPAMS", "B_Colony_Plots", "CheckForUniquePlotName", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This function is used to get list of Plots for Listing based on the Plot Type.
    ''' </summary>
    ''' <returns>Resultant dataset.</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	03.05.2008	Created
    ''' </history>
    Public Function GetListOfPlots(ByVal piColonyID As Int32, Optional ByVal psSortBy As String = "", Optional ByVal psOrderBy As String = "ASC", Optional ByVal psPlotName As String = "", Optional ByVal iPlotType As enPlotType = -1) As DataSet
        ' Left-joins Person on VerifiedByID, so plots with no matching person are still listed.
        ' Their Name column is a single space instead of NULL.
        Dim lsSql As String
        Dim lodsPlotList As DataSet
        Try
            lsSql = "SELECT * , IsNull (P.Name, ' ') as Name From B_Colony_Plots CP Left Outer Join Person P On P.PersonID=CP.VerifiedByID Where CP.ColonyID = " & piColonyID
            ' The default of -1 skips the filter. Plot (0) and Colony (1) restrict the list to
            ' that PlotType.
            If iPlotType >= 0 Then
                lsSql = lsSql & " And PlotType=" & iPlotType
            End If
            If psPlotName <> "" Then
                ' Single quotes are doubled before the text is placed inside the LIKE pattern, so
                ' A'1 becomes 'A''1'. Any % or _ in psPlotName still acts as a LIKE wildcard.
                lsSql = lsSql & " And PlotName Like '%" & Replace(psPlotName, "'", "''") & "%'"
            End If

            ' Anything other than DESC, ignoring case and surrounding spaces, is replaced with
            ' ASC. An accepted value such as "desc " is kept exactly as passed.
            If UCase(Trim(psOrderBy)) <> "DESC" Then
                psOrderBy = "ASC"
            End If
            ' The sort text is used only if it consists of word characters, dots, commas,
            ' whitespace and square brackets; otherwise no ORDER BY is added. If the text already
            ' ends in ASC or DESC after whitespace, psOrderBy is not added: "PlotName desc" with
            ' ASC gives "Order By PlotName desc", and "PlotName" with DESC gives "Order By
            ' PlotName DESC".
            If Trim(psSortBy) <> "" AndAlso System.Text.RegularExpressions.Regex.IsMatch(psSortBy, "^[\w\.\,\s\[\]]+$") Then
                lsSql = lsSql & " Order By  " & psSortBy & If(System.Text.RegularExpressions.Regex.IsMatch(psSortBy, "\s(ASC|DESC)\s*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase), "", " " & psOrderBy)
            End If

            ' The caller owns the returned DataSet. Clearing the local variable in Finally does
            ' not affect the reference already returned. On an exception the function logs it and
            ' returns Nothing.
            lodsPlotList = GetData(lsSql, , , "TCDataSource")
            Return lodsPlotList
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_Colony_Plots", "GetListOfPlots", ex.Message)
        Finally
            lodsPlotList = Nothing
        End Try
    End Function

#Region "Complete process"
    ''' <summary>
    ''' Function to detach plot details.
    ''' </summary>
    ''' <returns>True if succesfull else False</returns>
    ''' <remarks> </remarks>
    ''' <history>
    ''' 	[ 06/05/2008]	Created
    ''' </history>
    Public Function DetachPlotDetails(ByVal miPlotID As Int32, ByVal miProposalId As Int32, Optional ByVal miActivePlot As enActivePlot = enActivePlot.DActive) As Boolean
        ' mlCommit first holds the flag from BeginTrans and is later reused as the return value.
        Dim lsSql As String
        Dim mlCommit As Boolean = False
        Dim liColonyId As Int32 = 0
        Dim lodsPlotCheck As DataSet
        Try
            mlCommit = BeginTrans("DataSource")
            ' Looks up the plot's colony first. A missing row and a NULL ColonyId both yield 0.
            lsSql = "Select IsNull(ColonyId,0) as ColonyId From B_Colony_Plots Where PlotId=" & miPlotID
            lodsPlotCheck = GetData(lsSql, , , "TCDataSource")
            If lodsPlotCheck.Tables(0).Rows.Count > 0 Then
                liColonyId = CInt(lodsPlotCheck.Tables(0).Rows(0).Item("ColonyId"))
            Else
                liColonyId = 0
            End If

            ' A plot without a colony is deleted outright, while a colony plot is kept and only
            ' unlinked. Example: plot 9 with colony 0 is deleted. Plot 9 with colony 4 and
            ' ProposalId 12, called with (9, 12), gets ProposalID 0 and ActivePlot 0.
            If liColonyId = 0 Then
                'Delete the plot details
                lsSql = "Delete From B_Colony_Plots Where PlotId=" & miPlotID
                DeleteData(lsSql, "TCDataSource")
            Else
                'Update the plot details
                lsSql = "Update B_Colony_Plots Set ProposalID=0, ActivePlot=" & miActivePlot & " Where PlotId=" & miPlotID & " And ProposalId=" & miProposalId
                ' The WHERE also requires the given ProposalId, so calling (9, 13) on a plot
                ' linked to 12 changes no row. The method still commits and returns True.
                UpdateData(lsSql, "TCDataSource")
            End If
            CommitTrans(mlCommit, "DataSource")
            ' Set only after CommitTrans has returned, so True means both the lookup and the
            ' delete or update finished without an exception.
            mlCommit = True
            Return mlCommit
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Colony_Plots", "DetachPlotDetails", ex.Message)
            ' RollBackTrans receives mlCommit as BeginTrans set it, or False if BeginTrans itself
            ' failed. The method then returns False.
            RollBackTrans(mlCommit, "DataSource")
            Return False
        Finally
            lsSql = Nothing
        End Try
    End Function

#End Region

End Class
