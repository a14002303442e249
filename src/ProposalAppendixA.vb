' Holds the answers of a building-proposal appendix form as one in-memory object. Private fields
' carry each answer, and public properties read and write them with no checks or side effects,
' apart from the conversions noted on SiteRemarks, IsAbuttingTwoStreet and CurrentStage. The
' constructor resolves two database names once per instance, and no other shown member touches a
' database. Flags starting with Is are Integer codes that mostly begin at 2, measurements and
' counts begin at 0, and text begins as Nothing. Option Strict Off lets some properties store into
' a field of a different type by implicit conversion, so a mismatch fails only at run time.
Option Strict Off
Option Explicit On
Imports JSspecializedMessage.clsspecializedMessage
Imports System.Object
Imports System.Math
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.DAL
Imports RALNETEC.Verification
Imports RALNETEC.Verification.ValidationHandler
Imports System.Data.SqlClient
Imports RALNETEC.Utility


Partial Public Class ProposalAppendixA


#Region "Vraibles"
    ''' <summary>
    ''' Backing text for the SiteRemarks property, which is typed Double. The number is kept as the
    ''' string CStr produced and is parsed back on every read.
    ''' </summary>
    Private msSiteRemarks As String
    ''' <summary>
    ''' Starts at 0 until a caller assigns an id. A value of 0 therefore means no proposal id has
    ''' been set on this instance.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Starts at 0 like ProposalID and is exposed through the DocID property.
    ''' </summary>
    Private mlDocID As Long = 0

    ''' <summary>
    ''' Exposed as PrintingFlag with a default of 1 rather than 0. Because the field is a Short, any
    ''' value must fit between -32768 and 32767.
    ''' </summary>
    Private mIPrintingFlag As Short = 1
    Private msTitle As String

    Private msCaseType As String
    ''' <summary>
    ''' Exposed under the name RevNo, not ChangeNo. It starts at 0.
    ''' </summary>
    Private miChangeNo As Integer = 0
    Private msTempNo As String
    Private msVPNo As String
    Private msProposalType As String
    Private msProposedProject As String
    ''' <summary>
    ''' Date fields given this literal start at a fixed early date. They do not start at Date's
    ''' default value.
    ''' </summary>
    Private mdtProposalDate As Date = #1/1/1900#

    ''' <summary>
    ''' Read and written by the AreaCode property, not by Sector.
    ''' </summary>
    Private msSector As String
    Private mlDEID As Long = 0
    Private msDEName As String
    Private mlEEID As Long = 0
    Private msEEName As String

    Private msPlotNo As String
    Private msFinalPlotNo As String
    Private msHissaNo As String
    Private msCTSNo As String
    Private msTikaNo As String
    Private msGutNo As String

    Private msApplicantName As String
    Private msApplicantAddress As String
    Private msArchitectType As String
    Private mlArchitectID As Long = 0
    Private msArchitectTypeName As String
    Private mdPlotArea As Double = 0

    ''' <summary>
    ''' This is the first of many Integer flags that start at 2. A flag keeps 2 until a caller
    ''' assigns something else, and no property limits the values it accepts.
    ''' </summary>
    Private miIsTallyCollRecord As Integer = 2
    Private mdPlotActualArea As Double = 0
    Private miIsULCCleareanceObtain As Integer = 2
    Private msSectionRemarks1 As String
    Private miIsPlansRequiredUnReg As Integer = 2
    Private miIsPlotPartOfCityTraverse As Integer = 2
    Private msStateSanctionNo As String
    Private mdtSubDivisionLayoutDate As Date = #1/1/1900#
    Private msPlotZone As String
    Private miIsBldgCategorySpecialType As Integer = 2
    Private miIsNocCommThaneObtain As Integer = 2
    Private miIsNocCollectorObtain As Integer = 2
    Private miIsAttachedToProposal As Integer = 2
    Private miIsWorkConnIndustry As Integer = 2

    Private msDescMainAccessoryProc As String
    Private miMaxNumberWorkmen As Integer = 0
    Private miTotalHPEmpPerShift As Integer = 0
    Private msProposalIndusClassification As String
    Private msReferenceByLaw As String
    Private miIsProposalForRelocation As Integer = 2
    Private msIndustryName As String
    Private msIndustryAddress As String
    Private miIsPropForEstablishmentNewInd As Integer = 2
    Private miIsPropForExpansionExistInd As Integer = 2
    Private miIsNocFrmDirectorOfIndEnc As Integer = 2
    Private miIsAwayResCommZone As Integer = 2
    Private miIsPropForServOrIndZone As Integer = 2

    Private miIsPlotResForServIndustry As Integer = 2
    Private miIsPlotResForIndutrialZone As Integer = 2
    Private msNatureQuantumOfIndWaste As String
    Private msProposalAverage As String

    ''' <summary>
    ''' Measurements such as widths and heights are Doubles starting at 0. Setters store negative,
    ''' fractional or NaN values unchanged.
    ''' </summary>
    Private mdProposalPescribedWidth As Double = 0
    Private mdProposalBldgHeight As Double = 0
    Private msAboveCenterOfStreet As String
    ''' <summary>
    ''' The tenement counts are Doubles, so a fractional count such as 2.5 is stored as given.
    ''' </summary>
    Private mdNoOfExitingTenemnets As Double = 0
    Private mdNoOfTenementsProposed As Double = 0

    Private msSectionRemarks2 As String
    Private msProposalStatus As String
    Private mdtApprovalDate As Date = #1/1/1900#
    ''' <summary>
    ''' This field and the next have no initializer, so they start at the language default of 0, the
    ''' same as the explicit 0 on the other Long ids.
    ''' </summary>
    Private mlActionID As Long
    Private mlParentProposalID As Long

    Private msAutoDCRRunKey As String
    Private msPropUniqueID As String

    Private miIsAbuttingTwoStreet As Integer = 2
    Private mdFstStreetPescribedWidth As Double = 0
    Private mdFstStreetExitingWidth As Double = 0
    Private mdHowManyTrees As Double = 0
    Private mdNoOfTreesAffected As Double = 0
    Private msCaseTrack As String
    Private mlWardID As Long = 0
    Private mlReservationID As Long = 0
    Private miProposalCurrentStage As Short = 0
    ''' <summary>
    ''' Starts as a single space, not Nothing. On a fresh instance
    ''' String.IsNullOrEmpty(ProposalOtherType) therefore returns False.
    ''' </summary>
    Private msProposalOtherType As String = " "

    ''' <summary>
    ''' Has no initializer, so it starts at 0.0. The TotalFSI property returns whatever was last
    ''' assigned and computes nothing.
    ''' </summary>
    Private mdTotalFSI As Double
    ''' <summary>
    ''' Read and written by the Sector property. AreaCode uses msSector instead.
    ''' </summary>
    Private msAreaCode As String
    Private msFolderName As String

    Private msPreviousSanctionNo As String
    ''' <summary>
    ''' Has no initializer, so it starts at Date.MinValue. This differs from the other date fields,
    ''' which start at the literal in their declarations.
    ''' </summary>
    Private mdtPreviousSanctionDate As Date

    ''' <summary>
    ''' Has no initializer, so it starts at 0.
    ''' </summary>
    Private miApprovedById As Integer
    Private msFastTrackNo As String
    Private mdPlotLat As Double = 0
    Private mdPlotLong As Double = 0
    Private msOfficeNm1 As String
    Private msOfficeNm2 As String

    Private miProjectID As Integer
    Private msDCRVersion As String
    Private msProposalSubType As String

    ''' <summary>
    ''' Filled in the constructor from the "DataSource" lookup and held for the life of the
    ''' instance.
    ''' </summary>
    Private msDataBaseName As String
    ''' <summary>
    ''' Filled in the constructor from the "TCDataSource" lookup, in the same way as msDataBaseName.
    ''' </summary>
    Private msTCDataBaseName As String

    Private msOwnerFName As String
    Private msOwnerMName As String
    Private msOwnerLName As String
    Private msOwnerAddrress As String
    ''' <summary>
    ''' Despite the mi prefix, this field and the next are Strings. Text such as "011001" keeps its
    ''' leading zero, which it would lose if parsed into an Integer.
    ''' </summary>
    Private miPinCode1 As String
    Private miPinCode2 As String
    ''' <summary>
    ''' Has no initializer, so it starts at 0. The Is flags around it start at 2, so a fresh
    ''' instance reports 0 here and 2 for those flags.
    ''' </summary>
    Private miIsThisForSelfUse As Integer

    Private msDeveloperName As String
    Private msLicenseNo As String
    Private msProposalRemarks As String

    Private msPahFName As String
    Private msPahMName As String
    Private msPahLName As String
    Private msPahAddress As String
    Private msPahPeth As String
    Private msOwnerPeth As String

    Private msCaseSubType As String
    Private msCaseDept As String

    ''' <summary>
    ''' Plinth and floor areas are separate Doubles starting at 0. Setting one does not change the
    ''' other.
    ''' </summary>
    Private mdProposalPlintArea As Double = 0
    Private mdProposalFloorArea As Double = 0

    ''' <summary>
    ''' Starts at 2 like the other Is flags. StateDevRights holds its related text separately, and
    ''' neither property updates the other.
    ''' </summary>
    Private miIsDevRightsProposed As Integer = 2
    Private msStateDevRights As String
    Private mdTotalNoOfTenements As Double = 0
    Private msSectionRemarks3 As String
    Private mdDistanceFrmCenterLine As Double = 0

    Private miIsComplyProviAppendixN As Integer = 2

    Private miIsTwoOrMoreWings As Integer = 2
    Private miIsOpenSpaceSeperateForWing As Integer = 2

    Private mdDimentionOfInnerChowk As Double = 0
    Private mdDimentionOfOuterChowk As Double = 0

    Private miIsDependForLightVentilation As Integer = 2
    Private miIsDimentionRequiredForWing As Integer = 2
    ''' <summary>
    ''' Starts at 2 and is stored independently of mdProposalBldgHeight. Setting a height of 20 does
    ''' not change this flag.
    ''' </summary>
    Private miIsBldgHeightGreater16Mtr As Integer = 2
    Private miIsProvisionOfLifts As Integer = 2
    Private msTypeOfLift As String
    ''' <summary>
    ''' Lift capacity and lift count are separate Integers starting at 0. No total is derived from
    ''' them.
    ''' </summary>
    Private miLiftsPassengerCapacity As Integer = 0
    Private miNoOfLifts As Integer = 0
    Private msTypeOfDoors As String
    Private msDetailsOfFireLift As String

    Private miIsBldgPruviewRegulation15 As Integer = 2
    Private miIsFireProtectConformAppendixO As Integer = 2

    Private msSectionRemarks4 As String
    Private miIsServePassageToBldg As Integer = 2
    Private mdWidthOfMeansOfAccess As Double = 0
    Private msNoAccessRightOfWay As String
    ''' <summary>
    ''' Despite the ms prefix, this field is an Integer flag starting at 2, like the mi flags. It is
    ''' exposed as AttachNecessaryPlansDoc.
    ''' </summary>
    Private msAttachNecessaryPlansDoc As Integer = 2
    Private mdProposalClearHeight As Double = 0
    Private miIsPavedDrainedKeptFree As Integer = 2
    Private mdProposalHeights As Double = 0

    ''' <summary>
    ''' Starts at 2 and is independent of mdTotalFSI. Assigning TotalFSI leaves this flag unchanged.
    ''' </summary>
    Private miIsCalculatedFSI As Integer = 2

    Private mdProposedHeightCompoundWall As Double = 0
    Private miIsAtJunction As Integer = 2
    Private miIsInComplianceReg133 As Integer = 2

    '--------------------ConditionalApproval--------3rd July 08-------------
    Private miIsPropUnderRegulation75 As Integer = 2
    ''' <summary>
    ''' Like the flag above it, each Is field in this group starts at 2.
    ''' </summary>
    Private miIsComplyWithRequirement75 As Integer = 2
    Private miIsInAirPortZone As Integer = 2
    Private miIsNocForHeight As Integer = 2

    Private msCommomConvAntenaForTV As String
    Private msDetailsNotComplyDCRulesReason As String

    ''' <summary>
    ''' These two plinth and filling flags also start at 2. The Double level and height fields that
    ''' follow start at 0.
    ''' </summary>
    Private miIsPlinthLvlIsAboveSurrGrndLvl As Integer = 2
    Private miIsAnyFillingReq As Integer = 2

    Private mdLevelOfFillings As Double = 0
    Private msLevelAboveSurrndRoad As String

    Private mdHeightOfPlinthAboveSurrnd As Double = 0

    ''' <summary>
    ''' The construction-material answers are free text with no fixed list of values. Each starts as
    ''' Nothing.
    ''' </summary>
    Private msMaterialForConstructionRoofs As String
    Private msMaterialForConstructionFloors As String
    Private msMaterialForConstructionWalls As String
    Private msMaterialForConstructionColumn As String
    Private msMaterialForConstructionBeams As String
    Private msMaterialForConstructAnyOther As String


    ''' <summary>
    ''' The existing-fixture counts are Integers starting at 0.
    ''' </summary>
    Private miNoOfWaterClosetExisting As Integer = 0
    Private miNoOfBathsExisting As Integer = 0
    Private miNoOfUrinalsExisting As Integer = 0
    Private miNoOfKitchenExisting As Integer = 0
    Private msSourceOfWaterForConst As String
    ''' <summary>
    ''' Distance and land measurements are Doubles starting at 0. Their units are set by whoever
    ''' assigns them.
    ''' </summary>
    Private mdDistanceFromSewer As Double = 0
    Private mdLandForStackingMaterial As Double = 0

    Private msSectionRemarks5 As String

    ''' <summary>
    ''' Checklist and manual-objection values are Longs starting at 0. The page reference between
    ''' them is kept as text.
    ''' </summary>
    Private mlCheckList1 As Long = 0
    Private mlCheckList2 As Long = 0
    Private msDocumentPageNo As String
    Private mlManualObjection1 As Long = 0
    Private mlManualObjection2 As Long = 0
    Private mdDepthOfInnerChowk As Double = 0
    Private mdDepthOfOuterChowk As Double = 0
    Private mdBasementArea As Double = 0

    ''' <summary>
    ''' These three Integer ids have no initializer, so they start at 0.
    ''' </summary>
    Private miPreWardID As Integer
    Private miPreZoneID As Integer
    Private miPreColonyID As Integer
    ''' <summary>
    ''' A public field, not a property, so callers read and write it directly. It starts as False.
    ''' </summary>
    Public IsBCPNoGenerated As Boolean


#End Region


    ''' <summary>
    ''' Gets the two database names as soon as an instance is built. Each instance keeps the names
    ''' resolved at that moment, even if the source they come from changes later.
    ''' </summary>
    Public Sub New()
        ' Stores the name returned for the "DataSource" key. Whatever the lookup returns,
        ' including Nothing, is stored as given.
        msDataBaseName = clsFunctions.GetDatabaseName("DataSource")
        ' Stores the name returned for the "TCDataSource" key. Because it uses a separate key, the
        ' two names can differ.
        msTCDataBaseName = clsFunctions.GetDatabaseName("TCDataSource")
    End Sub

#Region "Proeprties"
    ''' <summary>
    ''' Every property below follows one pattern. Get returns the backing field and Set stores the
    ''' value as given, with no validation and no change event.
    ''' </summary>
    Public Property PrintingFlag() As Short
        Get
            ' In Visual Basic, assigning to the property's own name inside Get sets the value that
            ' is returned. It does not call the setter.
            PrintingFlag = mIPrintingFlag
        End Get
        Set(ByVal Value As Short)
            mIPrintingFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' The owner's first, middle and last names are held in three separate strings. No property
    ''' joins them into a full name.
    ''' </summary>
    Public Property OwnerFName() As String
        Get
            OwnerFName = msOwnerFName
        End Get
        Set(ByVal Value As String)
            msOwnerFName = Value
        End Set
    End Property

    Public Property OwnerMName() As String
        Get
            OwnerMName = msOwnerMName
        End Get
        Set(ByVal Value As String)
            msOwnerMName = Value
        End Set
    End Property

    Public Property OwnerLName() As String
        Get
            OwnerLName = msOwnerLName
        End Get
        Set(ByVal Value As String)
            msOwnerLName = Value
        End Set
    End Property

    Public Property OwnerAddrress() As String
        Get
            OwnerAddrress = msOwnerAddrress
        End Get
        Set(ByVal Value As String)
            msOwnerAddrress = Value
        End Set
    End Property

    ''' <summary>
    ''' A String property over a String field, so the text is kept exactly as assigned, including
    ''' spaces and leading zeros.
    ''' </summary>
    Public Property PinCode1() As String
        Get
            PinCode1 = miPinCode1
        End Get
        Set(ByVal Value As String)
            miPinCode1 = Value
        End Set
    End Property

    Public Property PinCode2() As String
        Get
            PinCode2 = miPinCode2
        End Get
        Set(ByVal Value As String)
            miPinCode2 = Value
        End Set
    End Property

    Public Property CaseDept() As String
        Get
            CaseDept = msCaseDept
        End Get
        Set(ByVal Value As String)
            msCaseDept = Value
        End Set
    End Property

    Public Property CaseSubType() As String
        Get
            CaseSubType = msCaseSubType
        End Get
        Set(ByVal Value As String)
            msCaseSubType = Value
        End Set
    End Property

    ''' <summary>
    ''' The Pah name and address fields parallel the owner fields but are stored separately. Setting
    ''' one set does not copy to the other.
    ''' </summary>
    Public Property PahFName() As String
        Get
            PahFName = msPahFName
        End Get
        Set(ByVal Value As String)
            msPahFName = Value
        End Set
    End Property

    Public Property PahLName() As String
        Get
            PahLName = msPahLName
        End Get
        Set(ByVal Value As String)
            msPahLName = Value
        End Set
    End Property

    Public Property PahMName() As String
        Get
            PahMName = msPahMName
        End Get
        Set(ByVal Value As String)
            msPahMName = Value
        End Set
    End Property

    Public Property PahAddress() As String
        Get
            PahAddress = msPahAddress
        End Get
        Set(ByVal Value As String)
            msPahAddress = Value
        End Set
    End Property

    Public Property PahPeth() As String
        Get
            PahPeth = msPahPeth
        End Get
        Set(ByVal Value As String)
            msPahPeth = Value
        End Set
    End Property

    Public Property OwnerPeth() As String
        Get
            OwnerPeth = msOwnerPeth
        End Get
        Set(ByVal Value As String)
            msOwnerPeth = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the Long id last assigned, or 0 on a fresh instance.
    ''' </summary>
    Public Property WardID() As Long
        Get
            WardID = mlWardID
        End Get
        Set(ByVal Value As Long)
            mlWardID = Value
        End Set
    End Property

    Public Property ReservationID() As Long
        Get
            ReservationID = mlReservationID
        End Get
        Set(ByVal Value As Long)
            mlReservationID = Value
        End Set
    End Property

    Public Property CaseTrack() As String
        Get
            CaseTrack = msCaseTrack
        End Get
        Set(ByVal Value As String)
            msCaseTrack = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is a Long but its field is an Integer. A fresh instance returns 2.
    ''' </summary>
    Public Property IsAbuttingTwoStreet() As Long
        Get
            IsAbuttingTwoStreet = miIsAbuttingTwoStreet
        End Get
        Set(ByVal Value As Long)
            ' Under Option Strict Off this assignment narrows implicitly. A value of 3,000,000,000
            ' exceeds the Integer range and raises OverflowException, while a value of 1 is stored
            ' as 1.
            miIsAbuttingTwoStreet = Value
        End Set
    End Property

    ''' <summary>
    ''' The prescribed and existing widths are stored separately. No difference or comparison is
    ''' computed.
    ''' </summary>
    Public Property FstStreetPescribedWidth() As Double
        Get
            FstStreetPescribedWidth = mdFstStreetPescribedWidth
        End Get
        Set(ByVal Value As Double)
            mdFstStreetPescribedWidth = Value
        End Set
    End Property

    Public Property FstStreetExitingWidth() As Double
        Get
            FstStreetExitingWidth = mdFstStreetExitingWidth
        End Get
        Set(ByVal Value As Double)
            mdFstStreetExitingWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' The tree count and the number of affected trees are independent Doubles. Nothing checks that
    ''' the affected number is no larger than the total.
    ''' </summary>
    Public Property HowManyTrees() As Double
        Get
            HowManyTrees = mdHowManyTrees
        End Get
        Set(ByVal Value As Double)
            mdHowManyTrees = Value
        End Set
    End Property

    Public Property NoOfTreesAffected() As Double
        Get
            NoOfTreesAffected = mdNoOfTreesAffected
        End Get
        Set(ByVal Value As Double)
            mdNoOfTreesAffected = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as a Double, though the backing field is a String. Each read parses the stored text
    ''' again.
    ''' </summary>
    Public Property SiteRemarks() As Double
        Get
            ' Parses the stored text with the current culture. For example, after SiteRemarks =
            ' 12.5 under a culture that uses a decimal point, the field holds "12.5" and this
            ' returns 12.5.
            SiteRemarks = CDbl(msSiteRemarks)
        End Get
        Set(ByVal Value As Double)
            ' CStr formats using the current culture. A value set under one culture and read under
            ' another with a different decimal separator may parse to a different number or fail.
            msSiteRemarks = CStr(Value)
        End Set
    End Property

    Public Property PropUniqueID() As String
        Get
            PropUniqueID = msPropUniqueID
        End Get
        Set(ByVal Value As String)
            msPropUniqueID = Value
        End Set
    End Property

    Public Property AutoDCRRunKey() As String
        Get
            AutoDCRRunKey = msAutoDCRRunKey
        End Get
        Set(ByVal Value As String)
            msAutoDCRRunKey = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is an Integer but its field is a Short. A fresh instance returns 0.
    ''' </summary>
    Public Property CurrentStage() As Integer
        Get
            CurrentStage = miProposalCurrentStage
        End Get
        Set(ByVal Value As Integer)
            ' Narrows implicitly under Option Strict Off. Setting 40000 raises OverflowException
            ' because the Short field holds at most 32767, while setting 3 stores 3.
            miProposalCurrentStage = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a single space until a caller assigns another value.
    ''' </summary>
    Public Property ProposalOtherType() As String
        Get
            ProposalOtherType = msProposalOtherType
        End Get
        Set(ByVal Value As String)
            msProposalOtherType = Value
        End Set
    End Property


    Public Property FolderName() As String
        Get
            FolderName = msFolderName
        End Get
        Set(ByVal Value As String)
            msFolderName = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 on a fresh instance, because the field has no initializer.
    ''' </summary>
    Public Property ApprovedById() As Integer
        Get
            ApprovedById = miApprovedById
        End Get
        Set(ByVal Value As Integer)
            miApprovedById = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 until set, not the 2 that most Is properties start with.
    ''' </summary>
    Public Property IsThisForSelfUse() As Integer
        Get
            IsThisForSelfUse = miIsThisForSelfUse
        End Get
        Set(ByVal Value As Integer)
            miIsThisForSelfUse = Value
        End Set
    End Property

    Public Property DeveloperName() As String
        Get
            DeveloperName = msDeveloperName
        End Get
        Set(ByVal Value As String)
            msDeveloperName = Value
        End Set
    End Property

    Public Property LicenseNo() As String
        Get
            LicenseNo = msLicenseNo
        End Get
        Set(ByVal Value As String)
            msLicenseNo = Value
        End Set
    End Property

    Public Property ProposalRemarks() As String
        Get
            ProposalRemarks = msProposalRemarks
        End Get
        Set(ByVal Value As String)
            msProposalRemarks = Value
        End Set
    End Property

    Public Property FastTrackNo() As String
        Get
            FastTrackNo = msFastTrackNo
        End Get
        Set(ByVal Value As String)
            msFastTrackNo = Value
        End Set
    End Property

    Public Property OfficeNm1() As String
        Get
            OfficeNm1 = msOfficeNm1
        End Get
        Set(ByVal Value As String)
            msOfficeNm1 = Value
        End Set
    End Property

    Public Property OfficeNm2() As String
        Get
            OfficeNm2 = msOfficeNm2
        End Get
        Set(ByVal Value As String)
            msOfficeNm2 = Value
        End Set
    End Property

    Public Property ProjectID() As Integer
        Get
            ProjectID = miProjectID
        End Get
        Set(ByVal Value As Integer)
            miProjectID = Value
        End Set
    End Property

    Public Property ProposalSubType() As String
        Get
            ProposalSubType = msProposalSubType
        End Get
        Set(ByVal Value As String)
            msProposalSubType = Value
        End Set
    End Property


    ''' <summary>
    ''' The action id and the parent proposal id are plain Longs starting at 0. Neither is looked up
    ''' or checked.
    ''' </summary>
    Public Property ActionID() As Long
        Get
            ActionID = mlActionID
        End Get
        Set(ByVal Value As Long)
            mlActionID = Value
        End Set
    End Property

    Public Property ParentProposalID() As Long
        Get
            ParentProposalID = mlParentProposalID
        End Get
        Set(ByVal Value As Long)
            mlParentProposalID = Value
        End Set
    End Property

    ''' <summary>
    ''' The id that other data for this proposal would be keyed on. It starts at 0 until assigned.
    ''' </summary>
    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property DocID() As Long
        Get
            DocID = mlDocID
        End Get
        Set(ByVal Value As Long)
            mlDocID = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Title = msTitle
        End Get
        Set(ByVal Value As String)
            msTitle = Value
        End Set
    End Property

    Public Property CaseType() As String
        Get
            CaseType = msCaseType
        End Get
        Set(ByVal Value As String)
            msCaseType = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes miChangeNo, so RevNo is the only public way to reach that field.
    ''' </summary>
    Public Property RevNo() As Integer
        Get
            RevNo = miChangeNo
        End Get
        Set(ByVal Value As Integer)
            miChangeNo = Value
        End Set
    End Property

    Public Property TempNo() As String
        Get
            TempNo = msTempNo
        End Get
        Set(ByVal Value As String)
            msTempNo = Value
        End Set
    End Property

    Public Property VPNo() As String
        Get
            VPNo = msVPNo
        End Get
        Set(ByVal Value As String)
            msVPNo = Value
        End Set
    End Property

    Public Property ProposalType() As String
        Get
            ProposalType = msProposalType
        End Get
        Set(ByVal Value As String)
            msProposalType = Value
        End Set
    End Property

    Public Property ProposedProject() As String
        Get
            ProposedProject = msProposedProject
        End Get
        Set(ByVal Value As String)
            msProposedProject = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the initial literal date until a caller assigns a real one.
    ''' </summary>
    Public Property ProposalDate() As Date
        Get
            ProposalDate = mdtProposalDate
        End Get
        Set(ByVal Value As Date)
            mdtProposalDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores into msSector, not msAreaCode. After AreaCode = "A1", AreaCode returns "A1" and
    ''' Sector still returns whatever was last given to Sector.
    ''' </summary>
    Public Property AreaCode() As String
        Get
            AreaCode = msSector
        End Get
        Set(ByVal Value As String)
            msSector = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores into msAreaCode. Sector and AreaCode are therefore independent values, each kept in
    ''' the field named after the other.
    ''' </summary>
    Public Property Sector() As String
        Get
            Sector = msAreaCode
        End Get
        Set(ByVal Value As String)
            msAreaCode = Value
        End Set
    End Property

    ''' <summary>
    ''' The DE and EE ids and names are kept as separate pairs. Setting an id does not fill in its
    ''' name.
    ''' </summary>
    Public Property DEID() As Long
        Get
            DEID = mlDEID
        End Get
        Set(ByVal Value As Long)
            mlDEID = Value
        End Set
    End Property

    Public Property DEName() As String
        Get
            DEName = msDEName
        End Get
        Set(ByVal Value As String)
            msDEName = Value
        End Set
    End Property

    Public Property EEID() As Long
        Get
            EEID = mlEEID
        End Get
        Set(ByVal Value As Long)
            mlEEID = Value
        End Set
    End Property

    Public Property EEName() As String
        Get
            EEName = msEEName
        End Get
        Set(ByVal Value As String)
            msEEName = Value
        End Set
    End Property

    ''' <summary>
    ''' The plot, final plot, hissa, CTS, tika and gut identifiers are free text. Each one is
    ''' independent and may stay Nothing.
    ''' </summary>
    Public Property PlotNo() As String
        Get
            PlotNo = msPlotNo
        End Get
        Set(ByVal Value As String)
            msPlotNo = Value
        End Set
    End Property

    Public Property FinalPlotNo() As String
        Get
            FinalPlotNo = msFinalPlotNo
        End Get
        Set(ByVal Value As String)
            msFinalPlotNo = Value
        End Set
    End Property

    Public Property HissaNo() As String
        Get
            HissaNo = msHissaNo
        End Get
        Set(ByVal Value As String)
            msHissaNo = Value
        End Set
    End Property

    Public Property CTSNo() As String
        Get
            CTSNo = msCTSNo
        End Get
        Set(ByVal Value As String)
            msCTSNo = Value
        End Set
    End Property

    Public Property TikaNo() As String
        Get
            TikaNo = msTikaNo
        End Get
        Set(ByVal Value As String)
            msTikaNo = Value
        End Set
    End Property

    Public Property GutNo() As String
        Get
            GutNo = msGutNo
        End Get
        Set(ByVal Value As String)
            msGutNo = Value
        End Set
    End Property

    Public Property ApplicantName() As String
        Get
            ApplicantName = msApplicantName
        End Get
        Set(ByVal Value As String)
            msApplicantName = Value
        End Set
    End Property

    Public Property ApplicantAddress() As String
        Get
            ApplicantAddress = msApplicantAddress
        End Get
        Set(ByVal Value As String)
            msApplicantAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' The architect type code, its display name and the architect id are stored separately.
    ''' Nothing keeps them consistent.
    ''' </summary>
    Public Property ArchitectType() As String
        Get
            ArchitectType = msArchitectType
        End Get
        Set(ByVal Value As String)
            msArchitectType = Value
        End Set
    End Property

    Public Property ArchitectID() As Long
        Get
            ArchitectID = mlArchitectID
        End Get
        Set(ByVal Value As Long)
            mlArchitectID = Value
        End Set
    End Property

    Public Property ArchitectTypeName() As String
        Get
            ArchitectTypeName = msArchitectTypeName
        End Get
        Set(ByVal Value As String)
            msArchitectTypeName = Value
        End Set
    End Property

    ''' <summary>
    ''' PlotArea and PlotActualArea are separate Doubles. Neither is derived from the other, and
    ''' both start at 0.
    ''' </summary>
    Public Property PlotArea() As Double
        Get
            PlotArea = mdPlotArea
        End Get
        Set(ByVal Value As Double)
            mdPlotArea = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 2 on a fresh instance, like most Integer Is properties that follow.
    ''' </summary>
    Public Property IsTallyCollRecord() As Integer
        Get
            IsTallyCollRecord = miIsTallyCollRecord
        End Get
        Set(ByVal Value As Integer)
            miIsTallyCollRecord = Value
        End Set
    End Property

    Public Property PlotActualArea() As Double
        Get
            PlotActualArea = mdPlotActualArea
        End Get
        Set(ByVal Value As Double)
            mdPlotActualArea = Value
        End Set
    End Property

    Public Property IsULCCleareanceObtain() As Integer
        Get
            IsULCCleareanceObtain = miIsULCCleareanceObtain
        End Get
        Set(ByVal Value As Integer)
            miIsULCCleareanceObtain = Value
        End Set
    End Property

    Public Property SectionRemarks1() As String
        Get
            SectionRemarks1 = msSectionRemarks1
        End Get
        Set(ByVal Value As String)
            msSectionRemarks1 = Value
        End Set
    End Property

    Public Property IsPlansRequiredUnReg() As Integer
        Get
            IsPlansRequiredUnReg = miIsPlansRequiredUnReg
        End Get
        Set(ByVal Value As Integer)
            miIsPlansRequiredUnReg = Value
        End Set
    End Property

    Public Property IsPlotPartOfCityTraverse() As Integer
        Get
            IsPlotPartOfCityTraverse = miIsPlotPartOfCityTraverse
        End Get
        Set(ByVal Value As Integer)
            miIsPlotPartOfCityTraverse = Value
        End Set
    End Property

    Public Property StateSanctionNo() As String
        Get
            StateSanctionNo = msStateSanctionNo
        End Get
        Set(ByVal Value As String)
            msStateSanctionNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the initial literal date until set, like ProposalDate and ApprovalDate.
    ''' </summary>
    Public Property SubDivisionLayoutDate() As Date
        Get
            SubDivisionLayoutDate = mdtSubDivisionLayoutDate
        End Get
        Set(ByVal Value As Date)
            mdtSubDivisionLayoutDate = Value
        End Set
    End Property

    Public Property PlotZone() As String
        Get
            PlotZone = msPlotZone
        End Get
        Set(ByVal Value As String)
            msPlotZone = Value
        End Set
    End Property

    Public Property IsBldgCategorySpecialType() As Integer
        Get
            IsBldgCategorySpecialType = miIsBldgCategorySpecialType
        End Get
        Set(ByVal Value As Integer)
            miIsBldgCategorySpecialType = Value
        End Set
    End Property

    Public Property IsNocCommThaneObtain() As Integer
        Get
            IsNocCommThaneObtain = miIsNocCommThaneObtain
        End Get
        Set(ByVal Value As Integer)
            miIsNocCommThaneObtain = Value
        End Set
    End Property

    Public Property IsNocCollectorObtain() As Integer
        Get
            IsNocCollectorObtain = miIsNocCollectorObtain
        End Get
        Set(ByVal Value As Integer)
            miIsNocCollectorObtain = Value
        End Set
    End Property

    Public Property IsAttachedToProposal() As Integer
        Get
            IsAttachedToProposal = miIsAttachedToProposal
        End Get
        Set(ByVal Value As Integer)
            miIsAttachedToProposal = Value
        End Set
    End Property

    Public Property IsWorkConnIndustry() As Integer
        Get
            IsWorkConnIndustry = miIsWorkConnIndustry
        End Get
        Set(ByVal Value As Integer)
            miIsWorkConnIndustry = Value
        End Set
    End Property

    Public Property DescMainAccessoryProc() As String
        Get
            DescMainAccessoryProc = msDescMainAccessoryProc
        End Get
        Set(ByVal Value As String)
            msDescMainAccessoryProc = Value
        End Set
    End Property

    ''' <summary>
    ''' An Integer with no range check, so negative counts are stored as given.
    ''' </summary>
    Public Property MaxNumberWorkmen() As Integer
        Get
            MaxNumberWorkmen = miMaxNumberWorkmen
        End Get
        Set(ByVal Value As Integer)
            miMaxNumberWorkmen = Value
        End Set
    End Property

    Public Property TotalHPEmpPerShift() As Integer
        Get
            TotalHPEmpPerShift = miTotalHPEmpPerShift
        End Get
        Set(ByVal Value As Integer)
            miTotalHPEmpPerShift = Value
        End Set
    End Property

    Public Property ProposalIndusClassification() As String
        Get
            ProposalIndusClassification = msProposalIndusClassification
        End Get
        Set(ByVal Value As String)
            msProposalIndusClassification = Value
        End Set
    End Property

    Public Property ReferenceByLaw() As String
        Get
            ReferenceByLaw = msReferenceByLaw
        End Get
        Set(ByVal Value As String)
            msReferenceByLaw = Value
        End Set
    End Property

    Public Property IsProposalForRelocation() As Integer
        Get
            IsProposalForRelocation = miIsProposalForRelocation
        End Get
        Set(ByVal Value As Integer)
            miIsProposalForRelocation = Value
        End Set
    End Property

    Public Property IndustryName() As String
        Get
            IndustryName = msIndustryName
        End Get
        Set(ByVal Value As String)
            msIndustryName = Value
        End Set
    End Property

    Public Property IndustryAddress() As String
        Get
            IndustryAddress = msIndustryAddress
        End Get
        Set(ByVal Value As String)
            msIndustryAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' The flags for establishing a new industry and for expanding an existing one are independent.
    ''' Both can hold the same value at once.
    ''' </summary>
    Public Property IsPropForEstablishmentNewInd() As Integer
        Get
            IsPropForEstablishmentNewInd = miIsPropForEstablishmentNewInd
        End Get
        Set(ByVal Value As Integer)
            miIsPropForEstablishmentNewInd = Value
        End Set
    End Property

    Public Property IsPropForExpansionExistInd() As Integer
        Get
            IsPropForExpansionExistInd = miIsPropForExpansionExistInd
        End Get
        Set(ByVal Value As Integer)
            miIsPropForExpansionExistInd = Value
        End Set
    End Property

    Public Property IsNocFrmDirectorOfIndEnc() As Integer
        Get
            IsNocFrmDirectorOfIndEnc = miIsNocFrmDirectorOfIndEnc
        End Get
        Set(ByVal Value As Integer)
            miIsNocFrmDirectorOfIndEnc = Value
        End Set
    End Property

    Public Property IsAwayResCommZone() As Integer
        Get
            IsAwayResCommZone = miIsAwayResCommZone
        End Get
        Set(ByVal Value As Integer)
            miIsAwayResCommZone = Value
        End Set
    End Property

    Public Property IsPropForServOrIndZone() As Integer
        Get
            IsPropForServOrIndZone = miIsPropForServOrIndZone
        End Get
        Set(ByVal Value As Integer)
            miIsPropForServOrIndZone = Value
        End Set
    End Property

    Public Property IsPlotResForServIndustry() As Integer
        Get
            IsPlotResForServIndustry = miIsPlotResForServIndustry
        End Get
        Set(ByVal Value As Integer)
            miIsPlotResForServIndustry = Value
        End Set
    End Property

    Public Property IsPlotResForIndutrialZone() As Integer
        Get
            IsPlotResForIndutrialZone = miIsPlotResForIndutrialZone
        End Get
        Set(ByVal Value As Integer)
            miIsPlotResForIndutrialZone = Value
        End Set
    End Property

    Public Property NatureQuantumOfIndWaste() As String
        Get
            NatureQuantumOfIndWaste = msNatureQuantumOfIndWaste
        End Get
        Set(ByVal Value As String)
            msNatureQuantumOfIndWaste = Value
        End Set
    End Property

    Public Property ProposalAverage() As String
        Get
            ProposalAverage = msProposalAverage
        End Get
        Set(ByVal Value As String)
            msProposalAverage = Value
        End Set
    End Property


    ''' <summary>
    ''' Stores the width as given. It is not compared with FstStreetPescribedWidth.
    ''' </summary>
    Public Property ProposalPescribedWidth() As Double
        Get
            ProposalPescribedWidth = mdProposalPescribedWidth
        End Get
        Set(ByVal Value As Double)
            mdProposalPescribedWidth = Value
        End Set
    End Property

    Public Property ProposalBldgHeight() As Double
        Get
            ProposalBldgHeight = mdProposalBldgHeight
        End Get
        Set(ByVal Value As Double)
            mdProposalBldgHeight = Value
        End Set
    End Property

    Public Property AboveCenterOfStreet() As String
        Get
            AboveCenterOfStreet = msAboveCenterOfStreet
        End Get
        Set(ByVal Value As String)
            msAboveCenterOfStreet = Value
        End Set
    End Property

    ''' <summary>
    ''' An existing-tenement count typed as Double. It is independent of NoOfTenementsProposed and
    ''' TotalNoOfTenements, so no sum is maintained.
    ''' </summary>
    Public Property NoOfExitingTenemnets() As Double
        Get
            NoOfExitingTenemnets = mdNoOfExitingTenemnets
        End Get
        Set(ByVal Value As Double)
            mdNoOfExitingTenemnets = Value
        End Set
    End Property

    Public Property NoOfTenementsProposed() As Double
        Get
            NoOfTenementsProposed = mdNoOfTenementsProposed
        End Get
        Set(ByVal Value As Double)
            mdNoOfTenementsProposed = Value
        End Set
    End Property

    Public Property SectionRemarks2() As String
        Get
            SectionRemarks2 = msSectionRemarks2
        End Get
        Set(ByVal Value As String)
            msSectionRemarks2 = Value
        End Set
    End Property

    Public Property ProposalStatus() As String
        Get
            ProposalStatus = msProposalStatus
        End Get
        Set(ByVal Value As String)
            msProposalStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts at the initial literal date rather than Date.MinValue, unlike PreviousSanctionDate.
    ''' </summary>
    Public Property ApprovalDate() As Date
        Get
            ApprovalDate = mdtApprovalDate
        End Get
        Set(ByVal Value As Date)
            mdtApprovalDate = Value
        End Set
    End Property

    Public Property PreviousSanctionNo() As String
        Get
            PreviousSanctionNo = msPreviousSanctionNo
        End Get
        Set(ByVal Value As String)
            msPreviousSanctionNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Date.MinValue until set, because its field has no initializer.
    ''' </summary>
    Public Property PreviousSanctionDate() As Date
        Get
            PreviousSanctionDate = mdtPreviousSanctionDate
        End Get
        Set(ByVal Value As Date)
            mdtPreviousSanctionDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored FSI as assigned. No area or floor value is used to compute it.
    ''' </summary>
    Public Property TotalFSI() As Double
        Get
            TotalFSI = mdTotalFSI
        End Get
        Set(ByVal Value As Double)
            mdTotalFSI = Value
        End Set
    End Property

    ''' <summary>
    ''' Latitude and longitude are separate Doubles starting at 0. No range check limits them to
    ''' valid coordinates.
    ''' </summary>
    Public Property PlotLat() As Double
        Get
            PlotLat = mdPlotLat
        End Get
        Set(ByVal Value As Double)
            mdPlotLat = Value
        End Set
    End Property

    Public Property PlotLong() As Double
        Get
            PlotLong = mdPlotLong
        End Get
        Set(ByVal Value As Double)
            mdPlotLong = Value
        End Set
    End Property

    Public Property DCRVersion() As String
        Get
            DCRVersion = msDCRVersion
        End Get
        Set(ByVal Value As String)
            msDCRVersion = Value
        End Set
    End Property

    Public Property ProposalPlintArea() As Double
        Get
            ProposalPlintArea = mdProposalPlintArea
        End Get
        Set(ByVal Value As Double)
            mdProposalPlintArea = Value
        End Set
    End Property

    Public Property ProposalFloorArea() As Double
        Get
            ProposalFloorArea = mdProposalFloorArea
        End Get
        Set(ByVal Value As Double)
            mdProposalFloorArea = Value
        End Set
    End Property

    Public Property IsDevRightsProposed() As Integer
        Get
            IsDevRightsProposed = miIsDevRightsProposed
        End Get
        Set(ByVal Value As Integer)
            miIsDevRightsProposed = Value
        End Set
    End Property

    Public Property StateDevRights() As String
        Get
            StateDevRights = msStateDevRights
        End Get
        Set(ByVal Value As String)
            msStateDevRights = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of the existing and proposed tenement counts. Setting those does not
    ''' update this total.
    ''' </summary>
    Public Property TotalNoOfTenements() As Double
        Get
            TotalNoOfTenements = mdTotalNoOfTenements
        End Get
        Set(ByVal Value As Double)
            mdTotalNoOfTenements = Value
        End Set
    End Property

    Public Property SectionRemarks3() As String
        Get
            SectionRemarks3 = msSectionRemarks3
        End Get
        Set(ByVal Value As String)
            msSectionRemarks3 = Value
        End Set
    End Property

    Public Property DistanceFrmCenterLine() As Double
        Get
            DistanceFrmCenterLine = mdDistanceFrmCenterLine
        End Get
        Set(ByVal Value As Double)
            mdDistanceFrmCenterLine = Value
        End Set
    End Property

    Public Property IsComplyProviAppendixN() As Integer
        Get
            IsComplyProviAppendixN = miIsComplyProviAppendixN
        End Get
        Set(ByVal Value As Integer)
            miIsComplyProviAppendixN = Value
        End Set
    End Property

    Public Property IsTwoOrMoreWings() As Integer
        Get
            IsTwoOrMoreWings = miIsTwoOrMoreWings
        End Get
        Set(ByVal Value As Integer)
            miIsTwoOrMoreWings = Value
        End Set
    End Property

    Public Property IsOpenSpaceSeperateForWing() As Integer
        Get
            IsOpenSpaceSeperateForWing = miIsOpenSpaceSeperateForWing
        End Get
        Set(ByVal Value As Integer)
            miIsOpenSpaceSeperateForWing = Value
        End Set
    End Property

    Public Property DimentionOfInnerChowk() As Double
        Get
            DimentionOfInnerChowk = mdDimentionOfInnerChowk
        End Get
        Set(ByVal Value As Double)
            mdDimentionOfInnerChowk = Value
        End Set
    End Property

    Public Property DimentionOfOuterChowk() As Double
        Get
            DimentionOfOuterChowk = mdDimentionOfOuterChowk
        End Get
        Set(ByVal Value As Double)
            mdDimentionOfOuterChowk = Value
        End Set
    End Property

    Public Property IsDependForLightVentilation() As Integer
        Get
            IsDependForLightVentilation = miIsDependForLightVentilation
        End Get
        Set(ByVal Value As Integer)
            miIsDependForLightVentilation = Value
        End Set
    End Property

    Public Property IsDimentionRequiredForWing() As Integer
        Get
            IsDimentionRequiredForWing = miIsDimentionRequiredForWing
        End Get
        Set(ByVal Value As Integer)
            miIsDimentionRequiredForWing = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored flag only. It is never computed from ProposalBldgHeight.
    ''' </summary>
    Public Property IsBldgHeightGreater16Mtr() As Integer
        Get
            IsBldgHeightGreater16Mtr = miIsBldgHeightGreater16Mtr
        End Get
        Set(ByVal Value As Integer)
            miIsBldgHeightGreater16Mtr = Value
        End Set
    End Property

    Public Property IsProvisionOfLifts() As Integer
        Get
            IsProvisionOfLifts = miIsProvisionOfLifts
        End Get
        Set(ByVal Value As Integer)
            miIsProvisionOfLifts = Value
        End Set
    End Property

    Public Property TypeOfLift() As String
        Get
            TypeOfLift = msTypeOfLift
        End Get
        Set(ByVal Value As String)
            msTypeOfLift = Value
        End Set
    End Property

    Public Property LiftsPassengerCapacity() As Integer
        Get
            LiftsPassengerCapacity = miLiftsPassengerCapacity
        End Get
        Set(ByVal Value As Integer)
            miLiftsPassengerCapacity = Value
        End Set
    End Property

    ''' <summary>
    ''' The lift count is kept apart from IsProvisionOfLifts. Setting it to 3 leaves that flag at 2.
    ''' </summary>
    Public Property NoOfLifts() As Integer
        Get
            NoOfLifts = miNoOfLifts
        End Get
        Set(ByVal Value As Integer)
            miNoOfLifts = Value
        End Set
    End Property

    Public Property TypeOfDoors() As String
        Get
            TypeOfDoors = msTypeOfDoors
        End Get
        Set(ByVal Value As String)
            msTypeOfDoors = Value
        End Set
    End Property

    Public Property DetailsOfFireLift() As String
        Get
            DetailsOfFireLift = msDetailsOfFireLift
        End Get
        Set(ByVal Value As String)
            msDetailsOfFireLift = Value
        End Set
    End Property

    Public Property IsBldgPruviewRegulation15() As Integer
        Get
            IsBldgPruviewRegulation15 = miIsBldgPruviewRegulation15
        End Get
        Set(ByVal Value As Integer)
            miIsBldgPruviewRegulation15 = Value
        End Set
    End Property

    Public Property IsFireProtectConformAppendixO() As Integer
        Get
            IsFireProtectConformAppendixO = miIsFireProtectConformAppendixO
        End Get
        Set(ByVal Value As Integer)
            miIsFireProtectConformAppendixO = Value
        End Set
    End Property

    Public Property SectionRemarks4() As String
        Get
            SectionRemarks4 = msSectionRemarks4
        End Get
        Set(ByVal Value As String)
            msSectionRemarks4 = Value
        End Set
    End Property

    Public Property IsServePassageToBldg() As Integer
        Get
            IsServePassageToBldg = miIsServePassageToBldg
        End Get
        Set(ByVal Value As Integer)
            miIsServePassageToBldg = Value
        End Set
    End Property

    Public Property WidthOfMeansOfAccess() As Double
        Get
            WidthOfMeansOfAccess = mdWidthOfMeansOfAccess
        End Get
        Set(ByVal Value As Double)
            mdWidthOfMeansOfAccess = Value
        End Set
    End Property

    Public Property NoAccessRightOfWay() As String
        Get
            NoAccessRightOfWay = msNoAccessRightOfWay
        End Get
        Set(ByVal Value As String)
            msNoAccessRightOfWay = Value
        End Set
    End Property

    ''' <summary>
    ''' An Integer property over the Integer field msAttachNecessaryPlansDoc. It starts at 2.
    ''' </summary>
    Public Property AttachNecessaryPlansDoc() As Integer
        Get
            AttachNecessaryPlansDoc = msAttachNecessaryPlansDoc
        End Get
        Set(ByVal Value As Integer)
            msAttachNecessaryPlansDoc = Value
        End Set
    End Property

    Public Property ProposalClearHeight() As Double
        Get
            ProposalClearHeight = mdProposalClearHeight
        End Get
        Set(ByVal Value As Double)
            mdProposalClearHeight = Value
        End Set
    End Property

    Public Property IsPavedDrainedKeptFree() As Integer
        Get
            IsPavedDrainedKeptFree = miIsPavedDrainedKeptFree
        End Get
        Set(ByVal Value As Integer)
            miIsPavedDrainedKeptFree = Value
        End Set
    End Property

    Public Property ProposalHeights() As Double
        Get
            ProposalHeights = mdProposalHeights
        End Get
        Set(ByVal Value As Double)
            mdProposalHeights = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored flag, which is independent of TotalFSI. Both may be set in either order.
    ''' </summary>
    Public Property IsCalculatedFSI() As Integer
        Get
            IsCalculatedFSI = miIsCalculatedFSI
        End Get
        Set(ByVal Value As Integer)
            miIsCalculatedFSI = Value
        End Set
    End Property

#End Region
End Class
