Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

''' <summary>
''' Holds one record of the B_Project_AnnexureA2 table in memory and moves it to and from the
''' database. Each private field matches a column of the same name. Save inserts the fields as a new
''' row, and GetByProposalID fills them from a stored row. Update rewrites every column of the row
''' whose ProposalID equals mlProposalID, and DeleteByProposalID removes the rows for a given id.
''' Adding a column means touching five places together: the field, the INSERT column and value
''' lists, the SELECT list, Ini_B_Project_AnnexureA2 and the UPDATE SET list.
''' </summary>
Public Class B_Project_AnnexureA2
    ''' <summary>
    ''' Key of the record and the only field that steers which row is touched. Save replaces it with
    ''' whatever AddData returns. GetByProposalID sets it to 0 when no row matches. Update uses it
    ''' as its WHERE value, and it is the one column Update never rewrites.
    ''' </summary>
    Private mlProposalID As Long
    ''' <summary>
    ''' The Double fields are written into SQL text unquoted by the &amp; operator. For example,
    ''' 120.5 appears in the statement as 120.5 and 0 appears as 0.
    ''' </summary>
    Private mdProposalPlintArea As Double
    Private mdProposalFloorArea As Double
    ''' <summary>
    ''' The mi-prefixed Integer fields, including every Is… flag, are also concatenated as bare
    ''' numbers. The code puts no range on them, so whatever integer a caller sets is stored.
    ''' </summary>
    Private miIsDevRightsProposed As Integer
    ''' <summary>
    ''' The ms-prefixed String fields are passed through GetQuote with False in both Save and Update
    ''' before joining the statement, unlike the numeric fields around them.
    ''' </summary>
    Private msStateDevRights As String
    ''' <summary>
    ''' Declared Double, so a fractional value set by a caller is stored as given, even though the
    ''' other counts in this class are Integer.
    ''' </summary>
    Private mdTotalNoOfTenements As Double
    ''' <summary>
    ''' One of three free-text remark fields (SectionRemarks3, 4 and 5). Each is handled like every
    ''' other String field: quoted through GetQuote on write, converted from the row on read.
    ''' </summary>
    Private msSectionRemarks3 As String
    ''' <summary>
    ''' Distance values such as this one are plain Doubles with no unit or range check anywhere in
    ''' the class.
    ''' </summary>
    Private mdDistanceFrmCenterLine As Double
    Private miIsComplyProviAppendixN As Integer
    Private miIsTwoOrMoreWings As Integer
    Private miIsOpenSpaceSeperateForWing As Integer
    ''' <summary>
    ''' The inner and outer dimension pairs here and the depth pairs near the end of the list belong
    ''' together, but the code stores them as four independent columns.
    ''' </summary>
    Private mdDimentionOfInnerChowk As Double
    Private mdDimentionOfOuterChowk As Double
    Private miIsDependForLightVentilation As Integer
    Private miIsDimentionRequiredForWing As Integer
    Private miIsBldgHeightGreater16Mtr As Integer
    Private miIsProvisionOfLifts As Integer
    ''' <summary>
    ''' The lift details (type, capacity, count, doors, fire lift) are stored whatever the value of
    ''' miIsProvisionOfLifts. No field here depends on another when saving.
    ''' </summary>
    Private msTypeOfLift As String
    Private miLiftsPassengerCapacity As Integer
    Private miNoOfLifts As Integer
    Private msTypeOfDoors As String
    Private msDetailsOfFireLift As String
    Private miIsBldgPruviewRegulation15 As Integer
    Private miIsFireProtectConformAppendixO As Integer
    Private msSectionRemarks4 As String
    Private miIsServePassageToBldg As Integer
    Private mdWidthOfMeansOfAccess As Double
    Private msNoAccessRightOfWay As String
    ''' <summary>
    ''' Declared Integer despite its ms prefix, so Save and Update write it unquoted, and
    ''' Ini_B_Project_AnnexureA2 converts its column to Integer.
    ''' </summary>
    Private msAttachNecessaryPlansDoc As Integer
    Private mdProposalClearHeight As Double
    Private miIsPavedDrainedKeptFree As Integer
    Private mdProposalHeights As Double
    Private miIsCalculatedFSI As Integer
    Private mdProposedHeightCompoundWall As Double
    Private miIsAtJunction As Integer
    Private miIsInComplianceReg133 As Integer
    Private miIsPropUnderRegulation75 As Integer
    Private miIsComplyWithRequirement75 As Integer
    Private miIsInAirPortZone As Integer
    Private miIsNocForHeight As Integer
    ''' <summary>
    ''' The text fields from here to msMaterialForConstructAnyOther all pass through GetQuote, so
    ''' each needs a matching character column in the table.
    ''' </summary>
    Private msCommomConvAntenaForTV As String
    Private msDetailsNotComplyDCRulesReason As String
    Private miIsPlinthLvlIsAboveSurrGrndLvl As Integer
    Private miIsAnyFillingReq As Integer
    Private mdLevelOfFillings As Double
    Private msLevelAboveSurrndRoad As String
    Private mdHeightOfPlinthAboveSurrnd As Double
    Private msMaterialForConstructionRoofs As String
    Private msMaterialForConstructionFloors As String
    Private msMaterialForConstructionWalls As String
    Private msMaterialForConstructionColumn As String
    Private msMaterialForConstructionBeams As String
    Private msMaterialForConstructAnyOther As String
    ''' <summary>
    ''' The four existing-fixture counts are Integer and written unquoted, in the same order in
    ''' every SQL list.
    ''' </summary>
    Private miNoOfWaterClosetExisting As Integer
    Private miNoOfBathsExisting As Integer
    Private miNoOfUrinalsExisting As Integer
    Private miNoOfKitchenExisting As Integer
    Private msSourceOfWaterForConst As String
    Private mdDistanceFromSewer As Double
    Private mdLandForStackingMaterial As Double
    Private msSectionRemarks5 As String
    ''' <summary>
    ''' The CheckList and ManualObjection fields are Long, written as plain numbers like
    ''' mlProposalID.
    ''' </summary>
    Private mlCheckList1 As Long
    Private mlCheckList2 As Long
    ''' <summary>
    ''' A String despite naming a page number, so it is quoted through GetQuote rather than written
    ''' as a number.
    ''' </summary>
    Private msDocumentPageNo As String
    Private mlManualObjection1 As Long
    Private mlManualObjection2 As Long
    ''' <summary>
    ''' These last three fields come at the end of every column list, SELECT list and SET list. A
    ''' new field appended after them keeps the existing positional pairing in Save intact.
    ''' </summary>
    Private mdDepthOfInnerChowk As Double
    Private mdDepthOfOuterChowk As Double
    Private mdBasementArea As Double

    ''' <summary>
    ''' Ini_B_Project_AnnexureA2 assigns through this setter, so a value read from the row lands in
    ''' mlProposalID before any other property is set.
    ''' </summary>
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    ''' <summary>
    ''' Every property from here down is a pass-through to its field. Ini_B_Project_AnnexureA2
    ''' writes through these setters, so a check added to a setter also runs while a row is loaded.
    ''' Save and Update read the fields directly and skip the getters.
    ''' </summary>
    Public Property ProposalPlintArea() As Double
        Get
            Return mdProposalPlintArea
        End Get
        Set(ByVal Value As Double)
            mdProposalPlintArea = Value
        End Set
    End Property
    Public Property ProposalFloorArea() As Double
        Get
            Return mdProposalFloorArea
        End Get
        Set(ByVal Value As Double)
            mdProposalFloorArea = Value
        End Set
    End Property
    ''' <summary>
    ''' Integer flag with no conversion. A caller sees exactly the stored integer, and Save writes
    ''' exactly what was set.
    ''' </summary>
    Public Property IsDevRightsProposed() As Integer
        Get
            Return miIsDevRightsProposed
        End Get
        Set(ByVal Value As Integer)
            miIsDevRightsProposed = Value
        End Set
    End Property
    Public Property StateDevRights() As String
        Get
            Return msStateDevRights
        End Get
        Set(ByVal Value As String)
            msStateDevRights = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the Double as stored, so a whole count read from the table comes back as a Double
    ''' such as 12.0.
    ''' </summary>
    Public Property TotalNoOfTenements() As Double
        Get
            Return mdTotalNoOfTenements
        End Get
        Set(ByVal Value As Double)
            mdTotalNoOfTenements = Value
        End Set
    End Property
    Public Property SectionRemarks3() As String
        Get
            Return msSectionRemarks3
        End Get
        Set(ByVal Value As String)
            msSectionRemarks3 = Value
        End Set
    End Property
    Public Property DistanceFrmCenterLine() As Double
        Get
            Return mdDistanceFrmCenterLine
        End Get
        Set(ByVal Value As Double)
            mdDistanceFrmCenterLine = Value
        End Set
    End Property
    Public Property IsComplyProviAppendixN() As Integer
        Get
            Return miIsComplyProviAppendixN
        End Get
        Set(ByVal Value As Integer)
            miIsComplyProviAppendixN = Value
        End Set
    End Property
    Public Property IsTwoOrMoreWings() As Integer
        Get
            Return miIsTwoOrMoreWings
        End Get
        Set(ByVal Value As Integer)
            miIsTwoOrMoreWings = Value
        End Set
    End Property
    Public Property IsOpenSpaceSeperateForWing() As Integer
        Get
            Return miIsOpenSpaceSeperateForWing
        End Get
        Set(ByVal Value As Integer)
            miIsOpenSpaceSeperateForWing = Value
        End Set
    End Property
    Public Property DimentionOfInnerChowk() As Double
        Get
            Return mdDimentionOfInnerChowk
        End Get
        Set(ByVal Value As Double)
            mdDimentionOfInnerChowk = Value
        End Set
    End Property
    Public Property DimentionOfOuterChowk() As Double
        Get
            Return mdDimentionOfOuterChowk
        End Get
        Set(ByVal Value As Double)
            mdDimentionOfOuterChowk = Value
        End Set
    End Property
    Public Property IsDependForLightVentilation() As Integer
        Get
            Return miIsDependForLightVentilation
        End Get
        Set(ByVal Value As Integer)
            miIsDependForLightVentilation = Value
        End Set
    End Property
    Public Property IsDimentionRequiredForWing() As Integer
        Get
            Return miIsDimentionRequiredForWing
        End Get
        Set(ByVal Value As Integer)
            miIsDimentionRequiredForWing = Value
        End Set
    End Property
    Public Property IsBldgHeightGreater16Mtr() As Integer
        Get
            Return miIsBldgHeightGreater16Mtr
        End Get
        Set(ByVal Value As Integer)
            miIsBldgHeightGreater16Mtr = Value
        End Set
    End Property
    Public Property IsProvisionOfLifts() As Integer
        Get
            Return miIsProvisionOfLifts
        End Get
        Set(ByVal Value As Integer)
            miIsProvisionOfLifts = Value
        End Set
    End Property
    Public Property TypeOfLift() As String
        Get
            Return msTypeOfLift
        End Get
        Set(ByVal Value As String)
            msTypeOfLift = Value
        End Set
    End Property
    Public Property LiftsPassengerCapacity() As Integer
        Get
            Return miLiftsPassengerCapacity
        End Get
        Set(ByVal Value As Integer)
            miLiftsPassengerCapacity = Value
        End Set
    End Property
    ''' <summary>
    ''' Independent of LiftsPassengerCapacity; the class does not multiply or cross-check the two.
    ''' </summary>
    Public Property NoOfLifts() As Integer
        Get
            Return miNoOfLifts
        End Get
        Set(ByVal Value As Integer)
            miNoOfLifts = Value
        End Set
    End Property
    Public Property TypeOfDoors() As String
        Get
            Return msTypeOfDoors
        End Get
        Set(ByVal Value As String)
            msTypeOfDoors = Value
        End Set
    End Property
    Public Property DetailsOfFireLift() As String
        Get
            Return msDetailsOfFireLift
        End Get
        Set(ByVal Value As String)
            msDetailsOfFireLift = Value
        End Set
    End Property
    Public Property IsBldgPruviewRegulation15() As Integer
        Get
            Return miIsBldgPruviewRegulation15
        End Get
        Set(ByVal Value As Integer)
            miIsBldgPruviewRegulation15 = Value
        End Set
    End Property
    Public Property IsFireProtectConformAppendixO() As Integer
        Get
            Return miIsFireProtectConformAppendixO
        End Get
        Set(ByVal Value As Integer)
            miIsFireProtectConformAppendixO = Value
        End Set
    End Property
    Public Property SectionRemarks4() As String
        Get
            Return msSectionRemarks4
        End Get
        Set(ByVal Value As String)
            msSectionRemarks4 = Value
        End Set
    End Property
    Public Property IsServePassageToBldg() As Integer
        Get
            Return miIsServePassageToBldg
        End Get
        Set(ByVal Value As Integer)
            miIsServePassageToBldg = Value
        End Set
    End Property
    Public Property WidthOfMeansOfAccess() As Double
        Get
            Return mdWidthOfMeansOfAccess
        End Get
        Set(ByVal Value As Double)
            mdWidthOfMeansOfAccess = Value
        End Set
    End Property
    Public Property NoAccessRightOfWay() As String
        Get
            Return msNoAccessRightOfWay
        End Get
        Set(ByVal Value As String)
            msNoAccessRightOfWay = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the Integer field whose name carries an ms prefix; the property type and the field
    ''' type agree as Integer.
    ''' </summary>
    Public Property AttachNecessaryPlansDoc() As Integer
        Get
            Return msAttachNecessaryPlansDoc
        End Get
        Set(ByVal Value As Integer)
            msAttachNecessaryPlansDoc = Value
        End Set
    End Property
    Public Property ProposalClearHeight() As Double
        Get
            Return mdProposalClearHeight
        End Get
        Set(ByVal Value As Double)
            mdProposalClearHeight = Value
        End Set
    End Property
    Public Property IsPavedDrainedKeptFree() As Integer
        Get
            Return miIsPavedDrainedKeptFree
        End Get
        Set(ByVal Value As Integer)
            miIsPavedDrainedKeptFree = Value
        End Set
    End Property
    Public Property ProposalHeights() As Double
        Get
            Return mdProposalHeights
        End Get
        Set(ByVal Value As Double)
            mdProposalHeights = Value
        End Set
    End Property
    Public Property IsCalculatedFSI() As Integer
        Get
            Return miIsCalculatedFSI
        End Get
        Set(ByVal Value As Integer)
            miIsCalculatedFSI = Value
        End Set
    End Property
    Public Property ProposedHeightCompoundWall() As Double
        Get
            Return mdProposedHeightCompoundWall
        End Get
        Set(ByVal Value As Double)
            mdProposedHeightCompoundWall = Value
        End Set
    End Property
    Public Property IsAtJunction() As Integer
        Get
            Return miIsAtJunction
        End Get
        Set(ByVal Value As Integer)
            miIsAtJunction = Value
        End Set
    End Property
    Public Property IsInComplianceReg133() As Integer
        Get
            Return miIsInComplianceReg133
        End Get
        Set(ByVal Value As Integer)
            miIsInComplianceReg133 = Value
        End Set
    End Property
    Public Property IsPropUnderRegulation75() As Integer
        Get
            Return miIsPropUnderRegulation75
        End Get
        Set(ByVal Value As Integer)
            miIsPropUnderRegulation75 = Value
        End Set
    End Property
    Public Property IsComplyWithRequirement75() As Integer
        Get
            Return miIsComplyWithRequirement75
        End Get
        Set(ByVal Value As Integer)
            miIsComplyWithRequirement75 = Value
        End Set
    End Property
    Public Property IsInAirPortZone() As Integer
        Get
            Return miIsInAirPortZone
        End Get
        Set(ByVal Value As Integer)
            miIsInAirPortZone = Value
        End Set
    End Property
    Public Property IsNocForHeight() As Integer
        Get
            Return miIsNocForHeight
        End Get
        Set(ByVal Value As Integer)
            miIsNocForHeight = Value
        End Set
    End Property
    Public Property CommomConvAntenaForTV() As String
        Get
            Return msCommomConvAntenaForTV
        End Get
        Set(ByVal Value As String)
            msCommomConvAntenaForTV = Value
        End Set
    End Property
    Public Property DetailsNotComplyDCRulesReason() As String
        Get
            Return msDetailsNotComplyDCRulesReason
        End Get
        Set(ByVal Value As String)
            msDetailsNotComplyDCRulesReason = Value
        End Set
    End Property
    Public Property IsPlinthLvlIsAboveSurrGrndLvl() As Integer
        Get
            Return miIsPlinthLvlIsAboveSurrGrndLvl
        End Get
        Set(ByVal Value As Integer)
            miIsPlinthLvlIsAboveSurrGrndLvl = Value
        End Set
    End Property
    Public Property IsAnyFillingReq() As Integer
        Get
            Return miIsAnyFillingReq
        End Get
        Set(ByVal Value As Integer)
            miIsAnyFillingReq = Value
        End Set
    End Property
    Public Property LevelOfFillings() As Double
        Get
            Return mdLevelOfFillings
        End Get
        Set(ByVal Value As Double)
            mdLevelOfFillings = Value
        End Set
    End Property
    Public Property LevelAboveSurrndRoad() As String
        Get
            Return msLevelAboveSurrndRoad
        End Get
        Set(ByVal Value As String)
            msLevelAboveSurrndRoad = Value
        End Set
    End Property
    Public Property HeightOfPlinthAboveSurrnd() As Double
        Get
            Return mdHeightOfPlinthAboveSurrnd
        End Get
        Set(ByVal Value As Double)
            mdHeightOfPlinthAboveSurrnd = Value
        End Set
    End Property
    Public Property MaterialForConstructionRoofs() As String
        Get
            Return msMaterialForConstructionRoofs
        End Get
        Set(ByVal Value As String)
            msMaterialForConstructionRoofs = Value
        End Set
    End Property
    Public Property MaterialForConstructionFloors() As String
        Get
            Return msMaterialForConstructionFloors
        End Get
        Set(ByVal Value As String)
            msMaterialForConstructionFloors = Value
        End Set
    End Property
    Public Property MaterialForConstructionWalls() As String
        Get
            Return msMaterialForConstructionWalls
        End Get
        Set(ByVal Value As String)
            msMaterialForConstructionWalls = Value
        End Set
    End Property
    Public Property MaterialForConstructionColumn() As String
        Get
            Return msMaterialForConstructionColumn
        End Get
        Set(ByVal Value As String)
            msMaterialForConstructionColumn = Value
        End Set
    End Property
    Public Property MaterialForConstructionBeams() As String
        Get
            Return msMaterialForConstructionBeams
        End Get
        Set(ByVal Value As String)
            msMaterialForConstructionBeams = Value
        End Set
    End Property
    Public Property MaterialForConstructAnyOther() As String
        Get
            Return msMaterialForConstructAnyOther
        End Get
        Set(ByVal Value As String)
            msMaterialForConstructAnyOther = Value
        End Set
    End Property
    Public Property NoOfWaterClosetExisting() As Integer
        Get
            Return miNoOfWaterClosetExisting
        End Get
        Set(ByVal Value As Integer)
            miNoOfWaterClosetExisting = Value
        End Set
    End Property
    Public Property NoOfBathsExisting() As Integer
        Get
            Return miNoOfBathsExisting
        End Get
        Set(ByVal Value As Integer)
            miNoOfBathsExisting = Value
        End Set
    End Property
    Public Property NoOfUrinalsExisting() As Integer
        Get
            Return miNoOfUrinalsExisting
        End Get
        Set(ByVal Value As Integer)
            miNoOfUrinalsExisting = Value
        End Set
    End Property
    Public Property NoOfKitchenExisting() As Integer
        Get
            Return miNoOfKitchenExisting
        End Get
        Set(ByVal Value As Integer)
            miNoOfKitchenExisting = Value
        End Set
    End Property
    Public Property SourceOfWaterForConst() As String
        Get
            Return msSourceOfWaterForConst
        End Get
        Set(ByVal Value As String)
            msSourceOfWaterForConst = Value
        End Set
    End Property
    Public Property DistanceFromSewer() As Double
        Get
            Return mdDistanceFromSewer
        End Get
        Set(ByVal Value As Double)
            mdDistanceFromSewer = Value
        End Set
    End Property
    Public Property LandForStackingMaterial() As Double
        Get
            Return mdLandForStackingMaterial
        End Get
        Set(ByVal Value As Double)
            mdLandForStackingMaterial = Value
        End Set
    End Property
    Public Property SectionRemarks5() As String
        Get
            Return msSectionRemarks5
        End Get
        Set(ByVal Value As String)
            msSectionRemarks5 = Value
        End Set
    End Property
    ''' <summary>
    ''' Long-typed like ProposalID, and written unquoted in Save and Update.
    ''' </summary>
    Public Property CheckList1() As Long
        Get
            Return mlCheckList1
        End Get
        Set(ByVal Value As Long)
            mlCheckList1 = Value
        End Set
    End Property
    Public Property CheckList2() As Long
        Get
            Return mlCheckList2
        End Get
        Set(ByVal Value As Long)
            mlCheckList2 = Value
        End Set
    End Property
    ''' <summary>
    ''' A String property, so page text is kept as text rather than forced into a number.
    ''' </summary>
    Public Property DocumentPageNo() As String
        Get
            Return msDocumentPageNo
        End Get
        Set(ByVal Value As String)
            msDocumentPageNo = Value
        End Set
    End Property
    Public Property ManualObjection1() As Long
        Get
            Return mlManualObjection1
        End Get
        Set(ByVal Value As Long)
            mlManualObjection1 = Value
        End Set
    End Property
    Public Property ManualObjection2() As Long
        Get
            Return mlManualObjection2
        End Get
        Set(ByVal Value As Long)
            mlManualObjection2 = Value
        End Set
    End Property
    Public Property DepthOfInnerChowk() As Double
        Get
            Return mdDepthOfInnerChowk
        End Get
        Set(ByVal Value As Double)
            mdDepthOfInnerChowk = Value
        End Set
    End Property
    Public Property DepthOfOuterChowk() As Double
        Get
            Return mdDepthOfOuterChowk
        End Get
        Set(ByVal Value As Double)
            mdDepthOfOuterChowk = Value
        End Set
    End Property
    ''' <summary>
    ''' The last property, paired with the last column in every SQL list in this class.
    ''' </summary>
    Public Property BasementArea() As Double
        Get
            Return mdBasementArea
        End Get
        Set(ByVal Value As Double)
            mdBasementArea = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts the current field values as a new row inside a transaction. It has no As clause, so
    ''' it returns Object: the value AddData hands back (also stored in mlProposalID) on success, or
    ''' -1 after any exception. The column list and the Values list are matched only by position.
    ''' </summary>
    Public Function Save()
        ' Receives BeginTrans's result and is handed back to CommitTrans or RollBackTrans. If the
        ' exception comes while the SQL is built, before BeginTrans runs, it still holds its
        ' default False when RollBackTrans gets it.
        Dim lobjTrans As Boolean
        Dim lstrSQL As New StringBuilder

        Try

            ' The Nth name in the column list takes the Nth value after "Values (", so a change to
            ' one list needs the same change at the same place in the other. Numbers join through
            ' &, so mdProposalPlintArea = 120.5 contributes "120.5," and miNoOfLifts = 2
            ' contributes "2,". Strings go through GetQuote first.
            lstrSQL.Append(" Insert Into B_Project_AnnexureA2 " & _
                                " (ProposalID, ProposalPlintArea, " & _
                                "ProposalFloorArea, IsDevRightsProposed, StateDevRights, " & _
                                "TotalNoOfTenements, SectionRemarks3, DistanceFrmCenterLine, " & _
                                "IsComplyProviAppendixN, IsTwoOrMoreWings, " & _
                                "IsOpenSpaceSeperateForWing, DimentionOfInnerChowk, " & _
                                "DimentionOfOuterChowk, IsDependForLightVentilation, IsDimentionRequiredForWing, " & _
                                "IsBldgHeightGreater16Mtr, IsProvisionOfLifts, TypeOfLift, " & _
                                "LiftsPassengerCapacity, NoOfLifts, TypeOfDoors, " & _
                                "DetailsOfFireLift, IsBldgPruviewRegulation15, IsFireProtectConformAppendixO, " & _
                                "SectionRemarks4, IsServePassageToBldg, WidthOfMeansOfAccess, " & _
                                "NoAccessRightOfWay, AttachNecessaryPlansDoc, ProposalClearHeight, " & _
                                "IsPavedDrainedKeptFree, ProposalHeights, IsCalculatedFSI, ProposedHeightCompoundWall, " & _
                                "IsAtJunction, IsInComplianceReg133, IsPropUnderRegulation75, IsComplyWithRequirement75, " & _
                                "IsInAirPortZone, IsNocForHeight, CommomConvAntenaForTV, " & _
                                "DetailsNotComplyDCRulesReason, IsPlinthLvlIsAboveSurrGrndLvl, IsAnyFillingReq, " & _
                                "LevelOfFillings, LevelAboveSurrndRoad, HeightOfPlinthAboveSurrnd, " & _
                                "MaterialForConstructionRoofs, MaterialForConstructionFloors, MaterialForConstructionWalls, " & _
                                "MaterialForConstructionColumn, MaterialForConstructionBeams, " & _
                                "MaterialForConstructAnyOther, NoOfWaterClosetExisting, " & _
                                "NoOfBathsExisting, NoOfUrinalsExisting, NoOfKitchenExisting, " & _
                                "SourceOfWaterForConst, DistanceFromSewer, LandForStackingMaterial, " & _
                                "SectionRemarks5, CheckList1, CheckList2, " & _
                                "DocumentPageNo, ManualObjection1, ManualObjection2, " & _
                                "DepthOfInnerChowk, DepthOfOuterChowk, BasementArea)" & _
                                " Values (" & _
                                mlProposalID & "," & _
                                mdProposalPlintArea & "," & _
                                mdProposalFloorArea & "," & _
                                miIsDevRightsProposed & "," & _
                                GetQuote(msStateDevRights, False) & "," & _
                                mdTotalNoOfTenements & "," & _
                                GetQuote(msSectionRemarks3, False) & "," & _
                                mdDistanceFrmCenterLine & "," & _
                                miIsComplyProviAppendixN & "," & _
                                miIsTwoOrMoreWings & "," & _
                                miIsOpenSpaceSeperateForWing & "," & _
                                mdDimentionOfInnerChowk & "," & _
                                mdDimentionOfOuterChowk & "," & _
                                miIsDependForLightVentilation & "," & _
                                miIsDimentionRequiredForWing & "," & _
                                miIsBldgHeightGreater16Mtr & "," & _
                                miIsProvisionOfLifts & "," & _
                                GetQuote(msTypeOfLift, False) & "," & _
                                miLiftsPassengerCapacity & "," & _
                                miNoOfLifts & "," & _
                                GetQuote(msTypeOfDoors, False) & "," & _
                                GetQuote(msDetailsOfFireLift, False) & "," & _
                                miIsBldgPruviewRegulation15 & "," & _
                                miIsFireProtectConformAppendixO & "," & _
                                GetQuote(msSectionRemarks4, False) & "," & _
                                miIsServePassageToBldg & "," & _
                                mdWidthOfMeansOfAccess & "," & _
                                GetQuote(msNoAccessRightOfWay, False) & "," & _
                                msAttachNecessaryPlansDoc & "," & _
                                mdProposalClearHeight & "," & _
                                miIsPavedDrainedKeptFree & "," & _
                                mdProposalHeights & "," & _
                                miIsCalculatedFSI & "," & _
                                mdProposedHeightCompoundWall & "," & _
                                miIsAtJunction & "," & _
                                miIsInComplianceReg133 & "," & _
                                miIsPropUnderRegulation75 & "," & _
                                miIsComplyWithRequirement75 & "," & _
                                miIsInAirPortZone & "," & _
                                miIsNocForHeight & "," & _
                                GetQuote(msCommomConvAntenaForTV, False) & "," & _
                                GetQuote(msDetailsNotComplyDCRulesReason, False) & "," & _
                                miIsPlinthLvlIsAboveSurrGrndLvl & "," & _
                                miIsAnyFillingReq & "," & _
                                mdLevelOfFillings & "," & _
                                GetQuote(msLevelAboveSurrndRoad, False) & "," & _
                                mdHeightOfPlinthAboveSurrnd & "," & _
                                GetQuote(msMaterialForConstructionRoofs, False) & "," & _
                                GetQuote(msMaterialForConstructionFloors, False) & "," & _
                                GetQuote(msMaterialForConstructionWalls, False) & "," & _
                                GetQuote(msMaterialForConstructionColumn, False) & "," & _
                                GetQuote(msMaterialForConstructionBeams, False) & "," & _
                                GetQuote(msMaterialForConstructAnyOther, False) & "," & _
                                miNoOfWaterClosetExisting & "," & _
                                miNoOfBathsExisting & "," & _
                                miNoOfUrinalsExisting & "," & _
                                miNoOfKitchenExisting & "," & _
                                GetQuote(msSourceOfWaterForConst, False) & "," & _
                                mdDistanceFromSewer & "," & _
                                mdLandForStackingMaterial & "," & _
                                GetQuote(msSectionRemarks5, False) & "," & _
                                mlCheckList1 & "," & _
                                mlCheckList2 & "," & _
                                GetQuote(msDocumentPageNo, False) & "," & _
                                mlManualObjection1 & "," & _
                                mlManualObjection2 & "," & _
                                mdDepthOfInnerChowk & "," & _
                                mdDepthOfOuterChowk & "," & _
                                mdBasementArea & ")")

            ' The transaction starts only after the whole statement text is built, so an error
            ' while building it never happens inside an open transaction.
            lobjTrans = BeginTrans("TCDataSource")
            ' AddData is given the SQL, the table name and the data source name. Its return value
            ' overwrites mlProposalID, so after a successful Save the ProposalID property holds
            ' that value rather than the one that went into the INSERT.
            mlProposalID = AddData(lstrSQL.ToString, "B_Project_AnnexureA2", "TCDataSource", Nothing)
            ' The commit runs only after AddData has returned without throwing. If the commit
            ' itself throws, mlProposalID has already been replaced even though the catch block
            ' returns -1.
            CommitTrans(lobjTrans, "TCDataSource")

            ' Returns the same value now held in mlProposalID, boxed as Object because the
            ' function has no declared type.
            Return mlProposalID
        Catch ex As Exception
            ' Assigning to the function name sets the result without leaving the block. Since no
            ' Return follows, Save ends with -1 after Finally runs, and callers tell failure apart
            ' by comparing with -1. If AddData threw, mlProposalID keeps its value from before the
            ' call.
            Save = -1
            ' The failure is logged with today's date and the method name, and the exception is
            ' not rethrown; the -1 result is the only signal to the caller.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Project_AnnexureA2", "Save", ex.Message)
            ' Rollback runs after the log entry and gets the same flag that BeginTrans returned,
            ' or False if BeginTrans never ran.
            RollBackTrans(lobjTrans, "TCDataSource")

        Finally
            ' Drops the builder reference once the statement has been used or abandoned, on both
            ' the success and the failure path.
            lstrSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the stored row for the given id into this object's fields. It returns Object and never
    ''' assigns a result, so callers learn the outcome by reading ProposalID afterwards: the loaded
    ''' id on success, 0 when no row matched. If an exception occurs, the fields are left as far as
    ''' loading got.
    ''' </summary>
    Public Function GetByProposalID(ByVal miProposalID As Integer)
        Dim lstrSQL As New StringBuilder
        ' Declared without New, so it stays Nothing if GetData throws. The Finally block checks
        ' for that before disposing.
        Dim lobjDataSet As DataSet

        Try

            ' The SELECT names must match the keys Ini_B_Project_AnnexureA2 reads, or the row
            ' lookup by name fails. Every row returned has the same ProposalID, so the ORDER BY
            ' does not decide which of several matching rows comes first; that is up to the
            ' database.
            lstrSQL.Append(" select  ProposalID, ProposalPlintArea," & _
                                " ProposalFloorArea, IsDevRightsProposed, StateDevRights," & _
                                " TotalNoOfTenements, SectionRemarks3, DistanceFrmCenterLine," & _
                                " IsComplyProviAppendixN, IsTwoOrMoreWings," & _
                                " IsOpenSpaceSeperateForWing, DimentionOfInnerChowk, " & _
                                "DimentionOfOuterChowk, IsDependForLightVentilation, IsDimentionRequiredForWing, " & _
                                "IsBldgHeightGreater16Mtr, IsProvisionOfLifts, TypeOfLift, " & _
                                "LiftsPassengerCapacity, NoOfLifts, TypeOfDoors, " & _
                                "DetailsOfFireLift, IsBldgPruviewRegulation15, IsFireProtectConformAppendixO," & _
                                " SectionRemarks4, IsServePassageToBldg, WidthOfMeansOfAccess," & _
                                " NoAccessRightOfWay, AttachNecessaryPlansDoc, ProposalClearHeight," & _
                                " IsPavedDrainedKeptFree, ProposalHeights, IsCalculatedFSI, ProposedHeightCompoundWall," & _
                                " IsAtJunction, IsInComplianceReg133, IsPropUnderRegulation75, IsComplyWithRequirement75," & _
                                " IsInAirPortZone, IsNocForHeight, CommomConvAntenaForTV, " & _
                                "DetailsNotComplyDCRulesReason, IsPlinthLvlIsAboveSurrGrndLvl, IsAnyFillingReq," & _
                                " LevelOfFillings, LevelAboveSurrndRoad, HeightOfPlinthAboveSurrnd, " & _
                                "MaterialForConstructionRoofs, MaterialForConstructionFloors, MaterialForConstructionWalls," & _
                                " MaterialForConstructionColumn, MaterialForConstructionBeams, " & _
                                "MaterialForConstructAnyOther, NoOfWaterClosetExisting, " & _
                                "NoOfBathsExisting, NoOfUrinalsExisting, NoOfKitchenExisting," & _
                                " SourceOfWaterForConst, DistanceFromSewer, LandForStackingMaterial," & _
                                " SectionRemarks5, CheckList1, CheckList2," & _
                                " DocumentPageNo, ManualObjection1, ManualObjection2,DepthOfInnerChowk,DepthOfOuterChowk, BasementArea " & _
                                " From B_Project_AnnexureA2  " & _
                                " Where ProposalID = " & miProposalID & _
                            " Order By ProposalID DESC ")

            ' The query result comes back as a DataSet, and only its first table is examined.
            lobjDataSet = GetData(lstrSQL.ToString, "", Nothing, "TCDataSource", Nothing)

            ' Only the first row is copied, so extra rows for the same ProposalID are ignored.
            If lobjDataSet.Tables(0).Rows.Count <> 0 Then
                Ini_B_Project_AnnexureA2(lobjDataSet.Tables(0).Rows(0))
            Else
                ' Marks "not found" by zeroing the id only. Every other field keeps whatever it
                ' held before, so a reused object still carries the previous record's values;
                ' check ProposalID before trusting them.
                mlProposalID = 0
            End If

        Catch ex As Exception
            ' Exceptions are logged and swallowed. If Ini_B_Project_AnnexureA2 threw partway
            ' through, the properties before the failing column are already updated and the rest
            ' are not, and mlProposalID may already hold the new id.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Project_AnnexureA1", "GetByProposalID", ex.Message)
        Finally
            ' Disposes the DataSet only when GetData actually produced one, so a failure before
            ' the assignment does not cause a second exception here.
            If Not lobjDataSet Is Nothing Then
                lobjDataSet.Dispose()
            End If
            lobjDataSet = Nothing
            lstrSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies one DataRow into this object column by column, through the property setters. Each
    ''' right-hand side is an Object converted implicitly to the property's type. A DBNull in any
    ''' column cannot be converted to String, Integer, Long or Double, so it throws and stops the
    ''' copy at that column with earlier ones already set. A key missing from the row's table throws
    ''' too. Being Friend, it lets other code in the assembly fill an object from a row it fetched
    ''' itself.
    ''' </summary>
    Friend Sub Ini_B_Project_AnnexureA2(ByVal pyDataRow As DataRow)
        ' Set first, so even a load that fails at a later column has already recorded which record
        ' was being read.
        ProposalID = pyDataRow("ProposalID")
        ProposalPlintArea = pyDataRow("ProposalPlintArea")
        ProposalFloorArea = pyDataRow("ProposalFloorArea")
        IsDevRightsProposed = pyDataRow("IsDevRightsProposed")
        StateDevRights = pyDataRow("StateDevRights")
        TotalNoOfTenements = pyDataRow("TotalNoOfTenements")
        ' String columns such as this are converted from the row's Object value; only a non-null
        ' value converts without error.
        SectionRemarks3 = pyDataRow("SectionRemarks3")
        DistanceFrmCenterLine = pyDataRow("DistanceFrmCenterLine")
        IsComplyProviAppendixN = pyDataRow("IsComplyProviAppendixN")
        IsTwoOrMoreWings = pyDataRow("IsTwoOrMoreWings")
        IsOpenSpaceSeperateForWing = pyDataRow("IsOpenSpaceSeperateForWing")
        DimentionOfInnerChowk = pyDataRow("DimentionOfInnerChowk")
        DimentionOfOuterChowk = pyDataRow("DimentionOfOuterChowk")
        IsDependForLightVentilation = pyDataRow("IsDependForLightVentilation")
        IsDimentionRequiredForWing = pyDataRow("IsDimentionRequiredForWing")
        IsBldgHeightGreater16Mtr = pyDataRow("IsBldgHeightGreater16Mtr")
        IsProvisionOfLifts = pyDataRow("IsProvisionOfLifts")
        TypeOfLift = pyDataRow("TypeOfLift")
        LiftsPassengerCapacity = pyDataRow("LiftsPassengerCapacity")
        NoOfLifts = pyDataRow("NoOfLifts")
        TypeOfDoors = pyDataRow("TypeOfDoors")
        DetailsOfFireLift = pyDataRow("DetailsOfFireLift")
        IsBldgPruviewRegulation15 = pyDataRow("IsBldgPruviewRegulation15")
        IsFireProtectConformAppendixO = pyDataRow("IsFireProtectConformAppendixO")
        SectionRemarks4 = pyDataRow("SectionRemarks4")
        IsServePassageToBldg = pyDataRow("IsServePassageToBldg")
        WidthOfMeansOfAccess = pyDataRow("WidthOfMeansOfAccess")
        NoAccessRightOfWay = pyDataRow("NoAccessRightOfWay")
        ' Converted to Integer to match the property, so the column must hold a whole number that
        ' fits an Integer.
        AttachNecessaryPlansDoc = pyDataRow("AttachNecessaryPlansDoc")
        ProposalClearHeight = pyDataRow("ProposalClearHeight")
        IsPavedDrainedKeptFree = pyDataRow("IsPavedDrainedKeptFree")
        ProposalHeights = pyDataRow("ProposalHeights")
        IsCalculatedFSI = pyDataRow("IsCalculatedFSI")
        ProposedHeightCompoundWall = pyDataRow("ProposedHeightCompoundWall")
        IsAtJunction = pyDataRow("IsAtJunction")
        IsInComplianceReg133 = pyDataRow("IsInComplianceReg133")
        IsPropUnderRegulation75 = pyDataRow("IsPropUnderRegulation75")
        IsComplyWithRequirement75 = pyDataRow("IsComplyWithRequirement75")
        IsInAirPortZone = pyDataRow("IsInAirPortZone")
        IsNocForHeight = pyDataRow("IsNocForHeight")
        CommomConvAntenaForTV = pyDataRow("CommomConvAntenaForTV")
        DetailsNotComplyDCRulesReason = pyDataRow("DetailsNotComplyDCRulesReason")
        IsPlinthLvlIsAboveSurrGrndLvl = pyDataRow("IsPlinthLvlIsAboveSurrGrndLvl")
        IsAnyFillingReq = pyDataRow("IsAnyFillingReq")
        LevelOfFillings = pyDataRow("LevelOfFillings")
        LevelAboveSurrndRoad = pyDataRow("LevelAboveSurrndRoad")
        HeightOfPlinthAboveSurrnd = pyDataRow("HeightOfPlinthAboveSurrnd")
        MaterialForConstructionRoofs = pyDataRow("MaterialForConstructionRoofs")
        MaterialForConstructionFloors = pyDataRow("MaterialForConstructionFloors")
        MaterialForConstructionWalls = pyDataRow("MaterialForConstructionWalls")
        MaterialForConstructionColumn = pyDataRow("MaterialForConstructionColumn")
        MaterialForConstructionBeams = pyDataRow("MaterialForConstructionBeams")
        MaterialForConstructAnyOther = pyDataRow("MaterialForConstructAnyOther")
        NoOfWaterClosetExisting = pyDataRow("NoOfWaterClosetExisting")
        NoOfBathsExisting = pyDataRow("NoOfBathsExisting")
        NoOfUrinalsExisting = pyDataRow("NoOfUrinalsExisting")
        NoOfKitchenExisting = pyDataRow("NoOfKitchenExisting")
        SourceOfWaterForConst = pyDataRow("SourceOfWaterForConst")
        DistanceFromSewer = pyDataRow("DistanceFromSewer")
        LandForStackingMaterial = pyDataRow("LandForStackingMaterial")
        SectionRemarks5 = pyDataRow("SectionRemarks5")
        ' The Long properties accept any integral column value in Long range through the same
        ' implicit conversion.
        CheckList1 = pyDataRow("CheckList1")
        CheckList2 = pyDataRow("CheckList2")
        DocumentPageNo = pyDataRow("DocumentPageNo")
        ManualObjection1 = pyDataRow("ManualObjection1")
        ManualObjection2 = pyDataRow("ManualObjection2")
        DepthOfInnerChowk = pyDataRow("DepthOfInnerChowk")
        DepthOfOuterChowk = pyDataRow("DepthOfOuterChowk")
        ' The final assignment. A row that reaches this line without error has every property set
        ' from the database.
        BasementArea = pyDataRow("BasementArea")
    End Sub

    ''' <summary>
    ''' Rewrites every column except ProposalID for the row identified by mlProposalID. It sets that
    ''' id first through Save, GetByProposalID or the property. After a not-found load, mlProposalID
    ''' is 0 and the statement targets ProposalID = 0. Unlike Save and DeleteByProposalID, it opens
    ''' no transaction, and it rethrows errors instead of returning a marker, so callers must catch
    ''' them.
    ''' </summary>
    Public Function Update()
        Dim lstrSQL As New StringBuilder

        Try
            ' The SET pairs are matched by name, not position, so order here is free, but each
            ' column must be joined with its own field. For example, mdProposalPlintArea = 120.5
            ' yields "ProposalPlintArea =  120.5,". The last pair, BasementArea, has no trailing
            ' comma because the WHERE clause follows.
            lstrSQL.Append(" Update B_Project_AnnexureA2  set  " & _
                                                        "ProposalPlintArea =  " & mdProposalPlintArea & "," & _
                                                            "ProposalFloorArea =  " & mdProposalFloorArea & "," & _
                                                            "IsDevRightsProposed =  " & miIsDevRightsProposed & "," & _
                                                            "StateDevRights =  " & GetQuote(msStateDevRights, False) & "," & _
                                                            "TotalNoOfTenements =  " & mdTotalNoOfTenements & "," & _
                                                        "SectionRemarks3 =  " & GetQuote(msSectionRemarks3, False) & "," & _
                                                            "DistanceFrmCenterLine =  " & mdDistanceFrmCenterLine & "," & _
                                                            "IsComplyProviAppendixN =  " & miIsComplyProviAppendixN & "," & _
                                                            "IsTwoOrMoreWings =  " & miIsTwoOrMoreWings & "," & _
                                                        "IsOpenSpaceSeperateForWing =  " & miIsOpenSpaceSeperateForWing & "," & _
                                                            "DimentionOfInnerChowk =  " & mdDimentionOfInnerChowk & "," & _
                                                            "DimentionOfOuterChowk =  " & mdDimentionOfOuterChowk & "," & _
                                                            "IsDependForLightVentilation =  " & miIsDependForLightVentilation & "," & _
                                                            "IsDimentionRequiredForWing =  " & miIsDimentionRequiredForWing & "," & _
                                                        "IsBldgHeightGreater16Mtr =  " & miIsBldgHeightGreater16Mtr & "," & _
                                                            "IsProvisionOfLifts =  " & miIsProvisionOfLifts & "," & _
                                                            "TypeOfLift =  " & GetQuote(msTypeOfLift, False) & "," & _
                                                            "LiftsPassengerCapacity =  " & miLiftsPassengerCapacity & "," & _
                                                            "NoOfLifts =  " & miNoOfLifts & "," & _
                                                        "TypeOfDoors =  " & GetQuote(msTypeOfDoors, False) & "," & _
                                                            "DetailsOfFireLift =  " & GetQuote(msDetailsOfFireLift, False) & "," & _
                                                            "IsBldgPruviewRegulation15 =  " & miIsBldgPruviewRegulation15 & "," & _
                                                            "IsFireProtectConformAppendixO =  " & miIsFireProtectConformAppendixO & "," & _
                                                        "SectionRemarks4 =  " & GetQuote(msSectionRemarks4, False) & "," & _
                                                            "IsServePassageToBldg =  " & miIsServePassageToBldg & "," & _
                                                            "WidthOfMeansOfAccess =  " & mdWidthOfMeansOfAccess & "," & _
                                                        "NoAccessRightOfWay =  " & GetQuote(msNoAccessRightOfWay, False) & "," & _
                                                            "AttachNecessaryPlansDoc =  " & msAttachNecessaryPlansDoc & "," & _
                                                            "ProposalClearHeight =  " & mdProposalClearHeight & "," & _
                                                        "IsPavedDrainedKeptFree =  " & miIsPavedDrainedKeptFree & "," & _
                                                            "ProposalHeights =  " & mdProposalHeights & "," & _
                                                            "IsCalculatedFSI =  " & miIsCalculatedFSI & "," & _
                                                            "ProposedHeightCompoundWall =  " & mdProposedHeightCompoundWall & "," & _
                                                        "IsAtJunction =  " & miIsAtJunction & "," & _
                                                            "IsInComplianceReg133 =  " & miIsInComplianceReg133 & "," & _
                                                            "IsPropUnderRegulation75 =  " & miIsPropUnderRegulation75 & "," & _
                                                            "IsComplyWithRequirement75 =  " & miIsComplyWithRequirement75 & "," & _
                                                        "IsInAirPortZone =  " & miIsInAirPortZone & "," & _
                                                            "IsNocForHeight =  " & miIsNocForHeight & "," & _
                                                            "CommomConvAntenaForTV =  " & GetQuote(msCommomConvAntenaForTV, False) & "," & _
                                                        "DetailsNotComplyDCRulesReason =  " & GetQuote(msDetailsNotComplyDCRulesReason, False) & "," & _
                                                            "IsPlinthLvlIsAboveSurrGrndLvl =  " & miIsPlinthLvlIsAboveSurrGrndLvl & "," & _
                                                            "IsAnyFillingReq =  " & miIsAnyFillingReq & "," & _
                                                            "LevelOfFillings =  " & mdLevelOfFillings & "," & _
                                                        "LevelAboveSurrndRoad =  " & GetQuote(msLevelAboveSurrndRoad, False) & "," & _
                                                            "HeightOfPlinthAboveSurrnd =  " & mdHeightOfPlinthAboveSurrnd & "," & _
                                                            "MaterialForConstructionRoofs =  " & GetQuote(msMaterialForConstructionRoofs, False) & "," & _
                                                        "MaterialForConstructionFloors =  " & GetQuote(msMaterialForConstructionFloors, False) & "," & _
                                                            "MaterialForConstructionWalls =  " & GetQuote(msMaterialForConstructionWalls, False) & "," & _
                                                            "MaterialForConstructionColumn =  " & GetQuote(msMaterialForConstructionColumn, False) & "," & _
                                                        "MaterialForConstructionBeams =  " & GetQuote(msMaterialForConstructionBeams, False) & "," & _
                                                            "MaterialForConstructAnyOther =  " & GetQuote(msMaterialForConstructAnyOther, False) & "," & _
                                                            "NoOfWaterClosetExisting =  " & miNoOfWaterClosetExisting & "," & _
                                                            "NoOfBathsExisting =  " & miNoOfBathsExisting & "," & _
                                                        "NoOfUrinalsExisting =  " & miNoOfUrinalsExisting & "," & _
                                                            "NoOfKitchenExisting =  " & miNoOfKitchenExisting & "," & _
                                                            "SourceOfWaterForConst =  " & GetQuote(msSourceOfWaterForConst, False) & "," & _
                                                            "DistanceFromSewer =  " & mdDistanceFromSewer & "," & _
                                                        "LandForStackingMaterial =  " & mdLandForStackingMaterial & "," & _
                                                            "SectionRemarks5 =  " & GetQuote(msSectionRemarks5, False) & "," & _
                                                            "CheckList1 =  " & mlCheckList1 & "," & _
                                                            "CheckList2 =  " & mlCheckList2 & "," & _
                                                        "DocumentPageNo =  " & GetQuote(msDocumentPageNo, False) & "," & _
                                                            "ManualObjection1 =  " & mlManualObjection1 & "," & _
                                                            "ManualObjection2 =  " & mlManualObjection2 & "," & _
                                                            "DepthOfInnerChowk =  " & mdDepthOfInnerChowk & "," & _
                                                            "DepthOfOuterChowk =  " & mdDepthOfOuterChowk & "," & _
                                                            "BasementArea =  " & mdBasementArea)

            ' Appended separately and starts with a space, so it joins cleanly after the
            ' BasementArea value. This is what limits the update to a single id.
            lstrSQL.Append(" WHERE ProposalID  = " & mlProposalID)
            ' Runs the statement on the same data source name the other methods use, outside any
            ' transaction begun in this class.
            UpdateData(lstrSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Project_AnnexureA2", "Update", ex.Message)
            ' Passes the logged exception on to the caller, so a failed Update both writes a log
            ' entry and surfaces as an exception.
            Throw ex
        Finally
            lstrSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes every row whose ProposalID equals the argument, inside a transaction, and leaves
    ''' this object's fields untouched. It returns Object without assigning a result. Errors are
    ''' logged, rolled back and swallowed, so a caller cannot tell success from failure by the
    ''' return value.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miProposalID As Integer)
        Dim lobjTrans As Boolean
        Dim lstrSQL As String

        Try
            ' Here the transaction is opened before the statement is built, the reverse of the
            ' order in Save.
            lobjTrans = BeginTrans("TCDataSource")
            lstrSQL = " Delete From B_Project_AnnexureA2 where ProposalID = " & miProposalID
            ' lstrSQL is already a String, so ToString returns the same text.
            DeleteData(lstrSQL.ToString, "TCDataSource", Nothing)
            ' Committed only if DeleteData returned without throwing.
            CommitTrans(lobjTrans, "TCDataSource")
        Catch ex As Exception
            ' Logged under the name "DeleteByID", which is the text to search for in the error log
            ' for this method.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Project_AnnexureA2", "DeleteByID", ex.Message)
            ' Rolls back with the flag BeginTrans returned, or its default False if BeginTrans
            ' itself threw.
            RollBackTrans(lobjTrans, "TCDataSource")
        Finally
            ' Clears the local string on both paths; the SQL text is not kept after the call.
            lstrSQL = Nothing
        End Try
    End Function
End Class
