Option Strict Off
Option Explicit On

Imports System.Text
Imports RALNETEC.Verification
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.BPAMS.clsUtility
Partial Public Class ProposalAppendixA

#Region "Public Property"

    ''' <summary>
    ''' Backs the ProposedHeightCompoundWall column of BP_Proposal_AnnexureA2.
    ''' CreateProposalAnnexureA appends the Double without quotes, so a held value of 1.8 appears in
    ''' the VALUES list as the literal 1.8.
    ''' </summary>
    Public Property ProposedHeightCompoundWall() As Double
        Get
            Return mdProposedHeightCompoundWall
        End Get
        Set(ByVal Value As Double)
            mdProposedHeightCompoundWall = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores any Integer without checking it, and the A2 insert writes it unquoted. A
    ''' flag set to 2 or -1 therefore reaches the IsAtJunction column exactly as given.
    ''' </summary>
    Public Property IsAtJunction() As Integer
        Get
            Return miIsAtJunction
        End Get
        Set(ByVal Value As Integer)
            miIsAtJunction = Value
        End Set
    End Property

    ''' <summary>
    ''' Written to A2 right after IsAtJunction. The column list and the VALUES list in
    ''' CreateProposalAnnexureA are matched only by position, so this pair must stay in the same
    ''' place in both.
    ''' </summary>
    Public Property IsInComplianceReg133() As Integer
        Get
            Return miIsInComplianceReg133
        End Get
        Set(ByVal Value As Integer)
            miIsInComplianceReg133 = Value
        End Set
    End Property

    ''' <summary>
    ''' This flag and IsComplyWithRequirement75 are written as adjacent unquoted numbers. Nothing in
    ''' this class ties the second to the first, so both are stored as set.
    ''' </summary>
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

    ''' <summary>
    ''' IsInAirPortZone and IsNocForHeight follow the same pattern: plain Integer storage, inserted
    ''' unquoted into A2 by CreateProposalAnnexureA.
    ''' </summary>
    Public Property IsInAirPortZone() As Integer
        Get
            Return miIsInAirPortZone
        End Get
        Set(ByVal Value As Integer)
            miIsInAirPortZone = Value
        End Set
    End Property

    ''' <summary>
    ''' IsNocForHeight is the last of the consecutive unquoted Integer flags that begin with
    ''' IsAtJunction in the A2 VALUES list.
    ''' </summary>
    Public Property IsNocForHeight() As Integer
        Get
            Return miIsNocForHeight
        End Get
        Set(ByVal Value As Integer)
            miIsNocForHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' String properties are passed through GetQuote(…, False) before being placed in the A2
    ''' insert, while the numeric properties are appended as bare number text. The name is spelt
    ''' CommomConvAntenaForTV in both the property and the column.
    ''' </summary>
    Public Property CommomConvAntenaForTV() As String

        Get
            Return msCommomConvAntenaForTV
        End Get

        Set(ByVal Value As String)
            msCommomConvAntenaForTV = Value

        End Set

    End Property


    ''' <summary>
    ''' Placed in the insert right after CommomConvAntenaForTV and quoted the same way. A Nothing
    ''' value is handed to GetQuote as it is, so GetQuote's result decides what the column receives.
    ''' </summary>
    Public Property DetailsNotComplyDCRulesReason() As String

        Get
            Return msDetailsNotComplyDCRulesReason
        End Get

        Set(ByVal Value As String)
            msDetailsNotComplyDCRulesReason = Value

        End Set

    End Property

    ''' <summary>
    ''' IsPlinthLvlIsAboveSurrGrndLvl, IsAnyFillingReq and LevelOfFillings are written in that order
    ''' as three consecutive unquoted values.
    ''' </summary>
    Public Property IsPlinthLvlIsAboveSurrGrndLvl() As Integer
        Get
            Return miIsPlinthLvlIsAboveSurrGrndLvl
        End Get
        Set(ByVal Value As Integer)
            miIsPlinthLvlIsAboveSurrGrndLvl = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer flag inserted unquoted. LevelOfFillings is written whatever this flag holds, because
    ''' the insert has no condition on it.
    ''' </summary>
    Public Property IsAnyFillingReq() As Integer
        Get
            Return miIsAnyFillingReq
        End Get
        Set(ByVal Value As Integer)
            miIsAnyFillingReq = Value
        End Set
    End Property

    ''' <summary>
    ''' Double written unquoted into LevelOfFillings; a value of 0.45 goes into the SQL text as
    ''' 0.45.
    ''' </summary>
    Public Property LevelOfFillings() As Double
        Get
            Return mdLevelOfFillings
        End Get
        Set(ByVal Value As Double)
            mdLevelOfFillings = Value
        End Set
    End Property

    ''' <summary>
    ''' The neighbouring HeightOfPlinthAboveSurrnd is a Double, but this level is held as text and
    ''' is therefore quoted through GetQuote in the insert.
    ''' </summary>
    Public Property LevelAboveSurrndRoad() As String

        Get
            Return msLevelAboveSurrndRoad
        End Get

        Set(ByVal Value As String)
            msLevelAboveSurrndRoad = Value

        End Set

    End Property

    ''' <summary>
    ''' Numeric counterpart to LevelAboveSurrndRoad, appended bare right after it in the A2 VALUES
    ''' list.
    ''' </summary>
    Public Property HeightOfPlinthAboveSurrnd() As Double
        Get
            Return mdHeightOfPlinthAboveSurrnd
        End Get
        Set(ByVal Value As Double)
            mdHeightOfPlinthAboveSurrnd = Value
        End Set
    End Property


    ''' <summary>
    ''' The six MaterialForConstruction strings are written one after another in the order Roofs,
    ''' Floors, Walls, Column, Beams, AnyOther, matching the column order of the A2 insert.
    ''' Reordering one list without the other swaps the stored materials.
    ''' </summary>
    Public Property MaterialForConstructionRoofs() As String

        Get
            Return msMaterialForConstructionRoofs
        End Get

        Set(ByVal Value As String)
            msMaterialForConstructionRoofs = Value

        End Set

    End Property

    ''' <summary>
    ''' Floors is the second material value. Its quoted text lands in MaterialForConstructionFloors
    ''' only because of its position in the VALUES list.
    ''' </summary>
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


    ''' <summary>
    ''' Free-text material entry, the last of the six quoted material values before the fixture
    ''' counts.
    ''' </summary>
    Public Property MaterialForConstructAnyOther() As String

        Get
            Return msMaterialForConstructAnyOther
        End Get

        Set(ByVal Value As String)
            msMaterialForConstructAnyOther = Value

        End Set

    End Property


    ''' <summary>
    ''' The four existing-fixture counts are Integers appended unquoted. No lower bound is enforced,
    ''' so a negative count is inserted as given.
    ''' </summary>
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

    ''' <summary>
    ''' Urinals is third among the four counts (WaterCloset, Baths, Urinals, Kitchen), the same
    ''' order as their A2 columns.
    ''' </summary>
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


    ''' <summary>
    ''' Quoted text, followed in the insert by the two unquoted Doubles DistanceFromSewer and
    ''' LandForStackingMaterial.
    ''' </summary>
    Public Property SourceOfWaterForConst() As String

        Get
            Return msSourceOfWaterForConst
        End Get

        Set(ByVal Value As String)
            msSourceOfWaterForConst = Value

        End Set

    End Property

    ''' <summary>
    ''' Stored as given. CreateProposalAnnexureA reads it through the property, so a value set here
    ''' just before that call is what gets inserted.
    ''' </summary>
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

    ''' <summary>
    ''' The fifth section remark, quoted in the A2 insert. SectionRemarks1 and SectionRemarks2 go
    ''' into A1, and SectionRemarks3 and SectionRemarks4 appear earlier in this same A2 statement.
    ''' </summary>
    Public Property SectionRemarks5() As String

        Get
            Return msSectionRemarks5
        End Get

        Set(ByVal Value As String)
            msSectionRemarks5 = Value

        End Set

    End Property

    ''' <summary>
    ''' Long values such as CheckList1 and CheckList2 are appended unquoted, so 1024 is written as
    ''' the literal 1024.
    ''' </summary>
    Public Property CheckList1() As Long
        Get
            Return mlCheckList1
        End Get
        Set(ByVal Value As Long)
            mlCheckList1 = Value
        End Set
    End Property

    ''' <summary>
    ''' CheckList2 directly follows CheckList1 in both lists and is written the same way.
    ''' </summary>
    Public Property CheckList2() As Long
        Get
            Return mlCheckList2
        End Get
        Set(ByVal Value As Long)
            mlCheckList2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Although it holds a page reference, it is a String and is quoted, so an entry like 12-14 is
    ''' stored as text rather than evaluated.
    ''' </summary>
    Public Property DocumentPageNo() As String

        Get
            Return msDocumentPageNo
        End Get

        Set(ByVal Value As String)
            msDocumentPageNo = Value

        End Set

    End Property

    ''' <summary>
    ''' ManualObjection1 and ManualObjection2 are Long values written unquoted right after
    ''' DocumentPageNo.
    ''' </summary>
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

    ''' <summary>
    ''' Separate from DimentionOfInnerChowk, which is written much earlier in the same A2 insert;
    ''' each column receives its own property.
    ''' </summary>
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
    ''' BasementArea is the last Double in the A2 insert before the three location ids.
    ''' </summary>
    Public Property BasementArea() As Double
        Get
            Return mdBasementArea
        End Get
        Set(ByVal Value As Double)
            mdBasementArea = Value
        End Set
    End Property

    ''Added for Prewardcall
    Public Property PreWardID() As Integer
        Get
            ' PreWardID, PreZoneID and PreColonyID are the final three values of the A2 VALUES
            ' list, appended unquoted before the closing parenthesis.
            Return miPreWardID
        End Get
        Set(ByVal Value As Integer)
            miPreWardID = Value
        End Set
    End Property

    ''' <summary>
    ''' PreZoneID sits between PreWardID and PreColonyID in both the column list and the VALUES
    ''' list.
    ''' </summary>
    Public Property PreZoneID() As Integer
        Get
            Return miPreZoneID
        End Get
        Set(ByVal Value As Integer)
            miPreZoneID = Value
        End Set
    End Property


    Public Property PreColonyID() As Integer
        Get
            ' Stored only. This class does not check it against PreZoneID or PreWardID before it
            ' is inserted.
            Return miPreColonyID
        End Get
        Set(ByVal Value As Integer)
            miPreColonyID = Value
        End Set
    End Property
#End Region

#Region "Annexure A Proposal"


    ''' <summary>
    ''' Declared without a return type, which Option Strict Off allows, and it never assigns a
    ''' result, so callers receive Nothing on success and an exception on failure. It writes one
    ''' proposal row and then its A1 and A2 annexure rows, all keyed by the ProposalID that the
    ''' first insert returns.
    ''' </summary>
    Public Function CreateProposalAnnexureA()

        ' One builder variable is reused. It is replaced with a fresh StringBuilder before each
        ' statement, so one insert's text never carries into the next.
        Dim sSql As New Text.StringBuilder
        ' Holds what BeginTrans returns and is passed unchanged to CommitTrans or RollBackTrans,
        ' so both act on the state reported when the transaction began.
        Dim blnToBeRollBacked As Boolean

        ' The first statement fills ELLANO_TemplateProposals. In its VALUES list, VPNo feeds
        ' BCPNo, ProposalDate feeds InwardDate and CurrentStage feeds CurrentStageID. The fields
        ' msOfficeNm1, msOfficeNm2 and miProjectID are read directly rather than through
        ' properties.
        Try

            ''''Insert  statement fpr Proposal table.

            sSql.Append(" Insert Into ELLANO_TemplateProposals ").Append(" ( DocID, Title, ").Append(" CaseType, RevNo, TempNo, ").Append(" BCPNo, ProposalType, ProposedProject, ").Append(" InwardDate, AreaCode, Sector, DEID, DEName, EEID, ").Append(" EEName, PlotNo, FinalPlotNo, HissaNo, CTSNo,  ").Append(" TikaNo, GutNo, ApplicantName, ApplicantAddress, ").Append(" ArchitectType, ArchitectID, ArchitectTypeName, ").Append(" PlotArea, ProposalStatus, ApprovalDate, ActionID, ").Append(" CaseTrack, WardID, CaseDept, CaseSubType, ").Append(" PahFName, PahMName, PahLName, ").Append(" PahAddress, PahPeth, OwnerPeth, ").Append(" OwnerFName, OwnerMName, OwnerLName, OwnerAddrress,TotalFSI,ReservationID,ParentProposalID, AutoDCRRunKey, ").Append(" PropUniqueID, CurrentStageID, ProposalOtherType, FolderName, PinCode1, PinCode2, ApprovedById,IsThisForSelfUse, DeveloperName,LicenseNo, ProposalRemarks, FastTrackNo, OfficeNm1, OfficeNm2, ProjectID, ProposalSubType ").Append(" ) ").Append(" Values (").Append(DocID).Append(",").Append(GetQuote(Title, False)).Append(",").Append(GetQuote(CaseType, False)).Append(",").Append(GetQuote(RevNo, False)).Append(",").Append(GetQuote(TempNo, False)).Append(",").Append(GetQuote(VPNo, False)).Append(",").Append(GetQuote(ProposalType, False)).Append(",").Append(GetQuote(ProposedProject, False)).Append(",").Append(GetQuote(ProposalDate, False)).Append(",").Append(GetQuote(AreaCode, False)).Append(",").Append(GetQuote(Sector, False)).Append(",").Append(DEID).Append(",").Append(GetQuote(DEName, False)).Append(",").Append(EEID).Append(",").Append(GetQuote(EEName, False)).Append(",").Append(GetQuote(PlotNo, False)).Append(",").Append(GetQuote(FinalPlotNo, False)).Append(",").Append(GetQuote(HissaNo, False)).Append(",").Append(GetQuote(CTSNo, False)).Append(",").Append(GetQuote(TikaNo, False)).Append(",").Append(GetQuote(GutNo, False)).Append(",").Append(GetQuote(ApplicantName, False)).Append(",").Append(GetQuote(ApplicantAddress, False)).Append(",").Append(GetQuote(ArchitectType, False)).Append(",").Append(ArchitectID).Append(",").Append(GetQuote(ArchitectTypeName, False)).Append(",").Append(PlotArea).Append(",").Append(GetQuote(ProposalStatus, False)).Append(",").Append(GetQuote(ApprovalDate, False)).Append(",").Append(ActionID).Append(",").Append(GetQuote(CaseTrack, False)).Append(",").Append(WardID).Append(",").Append(GetQuote(CaseDept, False)).Append(",").Append(GetQuote(CaseSubType, False)).Append(",").Append(GetQuote(PahFName, False)).Append(",").Append(GetQuote(PahMName, False)).Append(",").Append(GetQuote(PahLName, False)).Append(",").Append(GetQuote(PahAddress, False)).Append(",").Append(GetQuote(PahPeth, False)).Append(",").Append(GetQuote(OwnerPeth, False)).Append(",").Append(GetQuote(OwnerFName, False)).Append(",").Append(GetQuote(OwnerMName, False)).Append(",").Append(GetQuote(OwnerLName, False)).Append(",").Append(GetQuote(OwnerAddrress, False)).Append(", ").Append(GetQuote(TotalFSI, False)).Append(", ").Append(ReservationID).Append(", ").Append(ParentProposalID).Append(", ").Append(GetQuote(AutoDCRRunKey, False)).Append(", ").Append(GetQuote(PropUniqueID, False)).Append(", ").Append(CurrentStage).Append(", ").Append(GetQuote(ProposalOtherType, False)).Append(", ").Append(GetQuote(FolderName, False)).Append(", ").Append(GetQuote(PinCode1, False)).Append(", ").Append(GetQuote(PinCode2, False)).Append(", ").Append(ApprovedById).Append(", ").Append(IsThisForSelfUse).Append(", ").Append(GetQuote(DeveloperName, False)).Append(", ").Append(GetQuote(LicenseNo, False)).Append(", ").Append(GetQuote(ProposalRemarks, False)).Append(", ").Append(GetQuote(FastTrackNo, False)).Append(", ").Append(GetQuote(msOfficeNm1, False)).Append(", ").Append(GetQuote(msOfficeNm2, False)).Append(", ").Append(miProjectID).Append(", ").Append(GetQuote(ProposalSubType, False)).Append(" ").Append(")")
            ' The transaction begins only after the first statement has been built. An exception
            ' while composing that text therefore reaches the Catch with the flag still False.
            blnToBeRollBacked = BeginTrans("DataSource")
            ''''Create Proposal
            ProposalID = AddData(sSql.ToString, "ELLANO_TemplateProposals", "TCDataSource", Nothing)

            ' AddData's result has just been stored in ProposalID, and both annexure inserts below
            ' use it as their key. If it returned 5012, the A1 and A2 rows are both written with
            ' ProposalID 5012.
            sSql = New Text.StringBuilder
            ' The tail of the A1 statement is joined with & inside Append calls instead of
            ' separate Appends. The resulting text is the same, and the values must keep the
            ' column order from IsAbuttingTwoStreet through DCRVersion.
            sSql.Append(" Insert Into BP_Proposal_AnnexureA1 ").Append(" (ProposalID, IsTallyCollRecord, PlotActualArea, ").Append(" IsULCCleareanceObtain, SectionRemarks1, IsPlansRequiredUnReg, ").Append(" IsPlotPartOfCityTraverse, StateSanctionNo, SubDivisionLayoutDate, ").Append(" PlotZone, IsBldgCategorySpecialType, IsNocCommThaneObtain, ").Append(" IsNocCollectorObtain, IsAttachedToProposal, IsWorkConnIndustry, ").Append(" DescMainAccessoryProc, MaxNumberWorkmen, TotalHPEmpPerShift, ").Append(" ProposalIndusClassification, ReferenceByLaw, ").Append(" IsProposalForRelocation, IndustryName, IndustryAddress, ").Append(" IsPropForEstablishmentNewInd, IsPropForExpansionExistInd, ").Append(" IsNocFrmDirectorOfIndEnc, IsAwayResCommZone, IsPropForServOrIndZone, ").Append(" IsPlotResForServIndustry, IsPlotResForIndutrialZone, NatureQuantumOfIndWaste, ").Append(" ProposalAverage, ProposalPescribedWidth, ProposalBldgHeight, ").Append(" AboveCenterOfStreet, NoOfExitingTenemnets, NoOfTenementsProposed, ").Append(" SectionRemarks2, IsAbuttingTwoStreet,FstStreetPescribedWidth,").Append(" FstStreetExitingWidth,HowManyTrees,NoOfTreesAffected, PreviousSanctionNo, PreviousSanctionDate, PlotLat, PlotLong, DCRVersion ) ").Append(" Values (").Append(ProposalID).Append(",").Append(IsTallyCollRecord).Append(",").Append(PlotActualArea).Append(",").Append(IsULCCleareanceObtain).Append(",").Append(GetQuote(SectionRemarks1, False)).Append(",").Append(IsPlansRequiredUnReg).Append(",").Append(IsPlotPartOfCityTraverse).Append(",").Append(GetQuote(StateSanctionNo, False)).Append(",").Append(GetQuote(SubDivisionLayoutDate, False)).Append(",").Append(GetQuote(PlotZone, False)).Append(",").Append(IsBldgCategorySpecialType).Append(",").Append(IsNocCommThaneObtain).Append(",").Append(IsNocCollectorObtain).Append(",").Append(IsAttachedToProposal).Append(",").Append(IsWorkConnIndustry).Append(",").Append(GetQuote(DescMainAccessoryProc, False)).Append(",").Append(MaxNumberWorkmen).Append(",").Append(TotalHPEmpPerShift).Append(",").Append(GetQuote(ProposalIndusClassification, False)).Append(",").Append(GetQuote(ReferenceByLaw, False)).Append(",").Append(IsProposalForRelocation).Append(",").Append(GetQuote(IndustryName, False)).Append(",").Append(GetQuote(IndustryAddress, False)).Append(",").Append(IsPropForEstablishmentNewInd).Append(",").Append(IsPropForExpansionExistInd).Append(",").Append(IsNocFrmDirectorOfIndEnc).Append(",").Append(IsAwayResCommZone).Append(",").Append(IsPropForServOrIndZone).Append(",").Append(IsPlotResForServIndustry).Append(",").Append(IsPlotResForIndutrialZone).Append(",").Append(GetQuote(NatureQuantumOfIndWaste, False)).Append(",").Append(GetQuote(ProposalAverage, False)).Append(",").Append(ProposalPescribedWidth).Append(",").Append(ProposalBldgHeight).Append(",").Append(GetQuote(AboveCenterOfStreet, False)).Append(",").Append(NoOfExitingTenemnets).Append(",").Append(NoOfTenementsProposed).Append(",").Append(GetQuote(SectionRemarks2, False)).Append(",").Append(IsAbuttingTwoStreet & "," & FstStreetPescribedWidth & "," & FstStreetExitingWidth & "," & HowManyTrees & "," & NoOfTreesAffected).Append(",").Append(GetQuote(PreviousSanctionNo, False) & "," & GetQuote(PreviousSanctionDate, False) & "," & PlotLat & "," & PlotLong & "," & GetQuote(DCRVersion, False) & ")")

            ''''Annexure A1
            ''Insert Statement for BP_Proposal_AnnexureA1
            AddData(sSql.ToString, "BP_Proposal_AnnexureA1", "TCDataSource", Nothing)

            ' Fresh builder for the A2 statement, which carries every property declared in this
            ' file's property region.
            sSql = New Text.StringBuilder

            ' Strings are quoted through GetQuote and numbers appended bare. Each entry must line
            ' up, position by position, with the column list that precedes the VALUES keyword.
            sSql.Append(" Insert Into BP_Proposal_AnnexureA2 " & " (ProposalID, ProposalPlintArea,").Append(" ProposalFloorArea, IsDevRightsProposed, StateDevRights,").Append(" TotalNoOfTenements, SectionRemarks3, DistanceFrmCenterLine,").Append(" IsComplyProviAppendixN, IsTwoOrMoreWings,").Append(" IsOpenSpaceSeperateForWing, DimentionOfInnerChowk, ").Append("DimentionOfOuterChowk, IsDependForLightVentilation, IsDimentionRequiredForWing, ").Append("IsBldgHeightGreater16Mtr, IsProvisionOfLifts, TypeOfLift, ").Append("LiftsPassengerCapacity, NoOfLifts, TypeOfDoors, ").Append("DetailsOfFireLift, IsBldgPruviewRegulation15, IsFireProtectConformAppendixO,").Append(" SectionRemarks4, IsServePassageToBldg, WidthOfMeansOfAccess,").Append(" NoAccessRightOfWay, AttachNecessaryPlansDoc, ProposalClearHeight,").Append(" IsPavedDrainedKeptFree, ProposalHeights, IsCalculatedFSI, ProposedHeightCompoundWall,").Append(" IsAtJunction, IsInComplianceReg133, IsPropUnderRegulation75, IsComplyWithRequirement75,").Append(" IsInAirPortZone, IsNocForHeight, CommomConvAntenaForTV, ").Append("DetailsNotComplyDCRulesReason, IsPlinthLvlIsAboveSurrGrndLvl, IsAnyFillingReq,").Append(" LevelOfFillings, LevelAboveSurrndRoad, HeightOfPlinthAboveSurrnd, ").Append("MaterialForConstructionRoofs, MaterialForConstructionFloors, MaterialForConstructionWalls,").Append(" MaterialForConstructionColumn, MaterialForConstructionBeams, ").Append("MaterialForConstructAnyOther, NoOfWaterClosetExisting, ").Append("NoOfBathsExisting, NoOfUrinalsExisting, NoOfKitchenExisting,").Append(" SourceOfWaterForConst, DistanceFromSewer, LandForStackingMaterial,").Append(" SectionRemarks5, CheckList1, CheckList2,").Append(" DocumentPageNo, ManualObjection1, ManualObjection2,").Append(" DepthOfInnerChowk, DepthOfOuterChowk, BasementArea, PreWardID, PreZoneID, PreColonyID)").Append(" Values (").Append(ProposalID).Append(",").Append(ProposalPlintArea).Append(",").Append(ProposalFloorArea).Append(",").Append(IsDevRightsProposed).Append(",").Append(GetQuote(StateDevRights, False)).Append(",").Append(TotalNoOfTenements).Append(",").Append(GetQuote(SectionRemarks3, False)).Append(",").Append(DistanceFrmCenterLine).Append(",").Append(IsComplyProviAppendixN).Append(",").Append(IsTwoOrMoreWings).Append(",").Append(IsOpenSpaceSeperateForWing).Append(",").Append(DimentionOfInnerChowk).Append(",").Append(DimentionOfOuterChowk).Append(",").Append(IsDependForLightVentilation).Append(",").Append(IsDimentionRequiredForWing).Append(",").Append(IsBldgHeightGreater16Mtr).Append(",").Append(IsProvisionOfLifts).Append(",").Append(GetQuote(TypeOfLift, False)).Append(",").Append(LiftsPassengerCapacity).Append(",").Append(NoOfLifts).Append(",").Append(GetQuote(TypeOfDoors, False)).Append(",").Append(GetQuote(DetailsOfFireLift, False)).Append(",").Append(IsBldgPruviewRegulation15).Append(",").Append(IsFireProtectConformAppendixO).Append(",").Append(GetQuote(SectionRemarks4, False)).Append(",").Append(IsServePassageToBldg).Append(",").Append(WidthOfMeansOfAccess).Append(",").Append(GetQuote(NoAccessRightOfWay, False)).Append(",").Append(AttachNecessaryPlansDoc).Append(",").Append(ProposalClearHeight).Append(",").Append(IsPavedDrainedKeptFree).Append(",").Append(ProposalHeights).Append(",").Append(IsCalculatedFSI).Append(",").Append(ProposedHeightCompoundWall).Append(",").Append(IsAtJunction).Append(",").Append(IsInComplianceReg133).Append(",").Append(IsPropUnderRegulation75).Append(",").Append(IsComplyWithRequirement75).Append(",").Append(IsInAirPortZone).Append(",").Append(IsNocForHeight).Append(",").Append(GetQuote(CommomConvAntenaForTV, False)).Append(",").Append(GetQuote(DetailsNotComplyDCRulesReason, False)).Append(",").Append(IsPlinthLvlIsAboveSurrGrndLvl).Append(",").Append(IsAnyFillingReq).Append(",").Append(LevelOfFillings).Append(",").Append(GetQuote(LevelAboveSurrndRoad, False)).Append(",").Append(HeightOfPlinthAboveSurrnd).Append(",").Append(GetQuote(MaterialForConstructionRoofs, False)).Append(",").Append(GetQuote(MaterialForConstructionFloors, False)).Append(",").Append(GetQuote(MaterialForConstructionWalls, False)).Append(",").Append(GetQuote(MaterialForConstructionColumn, False)).Append(",").Append(GetQuote(MaterialForConstructionBeams, False)).Append(",").Append(GetQuote(MaterialForConstructAnyOther, False)).Append(",").Append(NoOfWaterClosetExisting).Append(",").Append(NoOfBathsExisting).Append(",").Append(NoOfUrinalsExisting).Append(",").Append(NoOfKitchenExisting).Append(",").Append(GetQuote(SourceOfWaterForConst, False)).Append(",").Append(DistanceFromSewer).Append(",").Append(LandForStackingMaterial).Append(",").Append(GetQuote(SectionRemarks5, False)).Append(",").Append(CheckList1).Append(",").Append(CheckList2).Append(",").Append(GetQuote(DocumentPageNo, False)).Append(",").Append(ManualObjection1).Append(",").Append(ManualObjection2).Append(",").Append(DepthOfInnerChowk).Append(",").Append(DepthOfOuterChowk).Append(",").Append(BasementArea).Append(",").Append(PreWardID).Append(",").Append(PreZoneID).Append(",").Append(PreColonyID).Append(")")

            ' The return value of AddData is not kept for the annexure rows; only the proposal
            ' insert's result is stored.
            AddData(sSql.ToString, "BP_Proposal_AnnexureA2", "TCDataSource", Nothing)

            ' Reached only when all three inserts returned without throwing, so the proposal and
            ' both annexure rows are committed together.
            CommitTrans(blnToBeRollBacked, "DataSource")


        Catch ex As Exception
            ' Any failure in building or running the three statements lands here. The rollback
            ' uses the flag from BeginTrans, which is still False if the failure came before the
            ' transaction began.
            RollBackTrans(blnToBeRollBacked, "DataSource")
            Call ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERAProposalAppendixA", "CreateProposalAnnexureA", ex.Message)
            ' After logging, the original exception is rethrown, so callers see the failure rather
            ' than a silent Nothing.
            Throw
        Finally
            ' Runs on both paths and only drops the builder reference.
            sSql = Nothing
        End Try
    End Function

#End Region

End Class
