Imports System.Text
Imports RALNETEC.DataAccess

''' <summary>
''' Holds the annexure of one proposal, keyed by ProposalID. Every property is a plain field wrapper
''' with no checks. The four methods build their SQL from those properties by hand, so the
''' properties, the Insert and Select column lists, the Update SET list and Ini_B_Project_AnnexureB
''' must all carry the same 67 columns.
''' </summary>
Public Class B_Project_AnnexureB

    ''' <summary>
    ''' Key of the one record per proposal. Save overwrites it with AddData's return,
    ''' GetByProposalID sets it to 0 on a miss, and Update uses it in its WHERE.
    ''' </summary>
    Private mlProposalID As Long
    ''' <summary>
    ''' Held as Integer though exposed as ProposalSource. The database column gets the number: 1 for
    ''' AutoDCR and 2 for Manual.
    ''' </summary>
    Private miAnnexureBSource As Integer
    ''' <summary>
    ''' The Is* fields hold flags as Integer. The class puts no limit on their values and saves
    ''' whatever the form sets.
    ''' </summary>
    Private miIsAffectRoadReservation As Integer
    ''' <summary>
    ''' IsAnyDeductOfRoadLine, TotalAreaRoadDeduction and NetArea are stored side by side, but the
    ''' class never subtracts one from another. A NetArea that does not match the deduction is saved
    ''' exactly as the caller set it.
    ''' </summary>
    Private miIsAnyDeductOfRoadLine As Integer
    ''' <summary>
    ''' Doubles reach the SQL through StringBuilder.Append, which writes them with Double's default
    ''' ToString formatting and no quotes. A value of 12.5 appears in the statement as that text,
    ''' not as a parameter.
    ''' </summary>
    Private mdTotalAreaRoadDeduction As Double
    ''' <summary>
    ''' NetArea starts at 0 on a new instance. A Save before it is set writes 0 into the column
    ''' rather than leaving the column empty.
    ''' </summary>
    Private mdNetArea As Double
    ''' <summary>
    ''' String fields stay Nothing until set, and are handed to GetQuote in that state on Save and
    ''' Update.
    ''' </summary>
    Private msPermissibleFSIZone As String
    ''' <summary>
    ''' An unanswered Is* flag is 0, not Nothing, because Integer fields start at 0. Save therefore
    ''' writes a number for every flag and never leaves one out of the insert.
    ''' </summary>
    Private miIsUseOfEveryRoomMarked As Integer
    Private miIsInAccordanceRegulation As Integer
    ''' <summary>
    ''' Average is a plain stored Double. Nothing in the class computes it from HeightOfBuilding,
    ''' AboveAverageGrndLevel or any other field.
    ''' </summary>
    Private mdAverage As Double
    Private mdExistingWidthStreet As Double
    Private mdHeightOfBuilding As Double
    Private mdAboveAverageGrndLevel As Double
    Private miIsComplyWith83Regulation As Integer
    Private miIsAnyStructureOnPlot As Integer
    Private miIsCorrectlyMarkedOnSitePlan As Integer
    ''' <summary>
    ''' The Is* flags from IsComplyWith83Regulation to IsDemolishMarkedYellow are independent of
    ''' each other. Setting one does not change or clear another, and each one is written in every
    ''' Save and Update.
    ''' </summary>
    Private miIsDemolishMarkedYellow As Integer
    ''' <summary>
    ''' The plinth and floor-area Doubles from here to OverAllFloorArea are five independent values.
    ''' OverAllFloorArea is not the sum of the others, and no getter in the class computes anything.
    ''' </summary>
    Private mdPlinthAreaOfStructureRet As Double
    Private mdPlinthTotFloorArea As Double
    Private mdAnnexBPlinthArea As Double
    Private mdAnnexBFloorArea As Double
    Private mdOverAllFloorArea As Double
    Private miIsConsumeFullFloor As Integer
    ''' <summary>
    ''' WhyNot sits next to IsConsumeFullFloor in every column list, but nothing ties the two
    ''' together. The text is saved whatever value the flag holds, and a flag of 0 does not clear
    ''' it.
    ''' </summary>
    Private msWhyNot As String
    Private miIsBldgSetbacksonUpFloors As Integer
    ''' <summary>
    ''' TotalNoOfTenements and NoOfTenamentsPerAcre are both Integers set by the caller. The class
    ''' does not derive the per-acre figure from this total and any area field.
    ''' </summary>
    Private miTotalNoOfTenements As Integer
    ''' <summary>
    ''' The three open-space widths and DistanceBetweenBldg are separate Doubles. None of them is
    ''' compared with ExistingWidthStreet or HeightOfBuilding inside this class.
    ''' </summary>
    Private mdWidthOfFrontOpenSpace As Double
    Private miIsAbutsTwoMoreStreets As Integer
    Private miIsComplyWithRegul74 As Integer
    Private msApplicableProvInAppendixN As String
    Private mdWidthOfSideOpenSpace As Double
    Private mdWidthOfRearOpenSpace As Double
    Private mdDistanceBetweenBldg As Double
    Private miIsComplyWithRegul75 As Integer
    Private miIsPlotNarrow As Integer
    ''' <summary>
    ''' RequirmentForParking is free text, while the six Req and Prop parking counts are Integers.
    ''' The class checks neither against the other, so the text and the counts can disagree in a
    ''' saved record.
    ''' </summary>
    Private msRequirmentForParking As String
    Private mdParkingSpaceProposed As Double
    ''' <summary>
    ''' LockUpGaragesProposed is an Integer count, whereas ParkingSpaceProposed just above is a
    ''' Double. Keep the two types apart when mapping form inputs onto these properties.
    ''' </summary>
    Private miLockUpGaragesProposed As Integer
    Private miIsLoadingUnloadinUnRegulat86 As Integer
    Private msRequirement As String
    ''' <summary>
    ''' ProposedSpaceForLoadUnLoading is an Integer, even though the other space and width figures
    ''' in this class are Doubles. A fractional value must be converted before it reaches the
    ''' property.
    ''' </summary>
    Private miProposedSpaceForLoadUnLoading As Integer
    Private msSectionRemark4 As String
    ''' <summary>
    ''' MaxWidthOfBalcony and MaxWidthOtherProjection each hold the single Double they are given.
    ''' The class takes no maximum over several values, despite the names.
    ''' </summary>
    Private mdMaxWidthOfBalcony As Double
    Private miIsReduceOpenSpace As Integer
    ''' <summary>
    ''' TotalArea is kept apart from NetArea and the floor areas. It is not recalculated when any of
    ''' them changes, and none of them is recalculated from it.
    ''' </summary>
    Private mdTotalArea As Double
    Private mdMaxWidthOtherProjection As Double
    Private miIsCanopiesProposed As Integer
    Private miIsComplyWithRegula80 As Integer
    Private miIsAmenityUnRegula54 As Integer
    Private miIsAnyAccessoryBldgProposed As Integer
    Private msPurposeAccessoryBldg As String
    Private miIsAwayFrom75Or15 As Integer
    Private miIsNaturalWaterCoursePass As Integer
    Private miIsSetbackProvideRegula43 As Integer
    ''' <summary>
    ''' The four NoOf*Proposed counts are Integers with no lower bound. A negative count set by the
    ''' caller is written to the database unchanged.
    ''' </summary>
    Private miNoOfWaterClosetProposed As Integer
    Private miNoOfBathsClosetProposed As Integer
    Private miNoOfUrinalsClosetProposed As Integer
    Private miNoOfKitchenClosetProposed As Integer
    ''' <summary>
    ''' Required counts (Req*) and proposed counts (Prop*) pair up by vehicle. Every SQL list in the
    ''' class carries them as car, scooter, cycle for required, then the same three for proposed.
    ''' </summary>
    Private miReqCarParking As Integer
    Private miReqScooterParking As Integer
    Private miReqCycleParking As Integer
    Private miPropCarparking As Integer
    Private miPropScooterParking As Integer
    Private miPropCycleParking As Integer
    Private mdPlinthAreaProposed As Double
    Private mdPlinthTotProposedWorkArea As Double
    ''' <summary>
    ''' Held as Integer, so a per-acre figure is stored without a fraction. Nothing in the class
    ''' computes it.
    ''' </summary>
    Private miNoOfTenamentsPerAcre As Integer

    ''' <summary>
    ''' These numbers are what the AnnexureBSource column stores, so renumbering them changes the
    ''' meaning of records already saved.
    ''' </summary>
    Public Enum ProposalSource
        AutoDCR = 1
        ''' <summary>
        ''' Members are written as their numbers and read back from numbers. A third member would
        ''' need no SQL change, only a number not already in use.
        ''' </summary>
        Manual = 2
    End Enum

    ''' <summary>
    ''' Set this before Save. After a load it holds the loaded key, or 0 if nothing matched.
    ''' </summary>
    Public Property ProposalID() As Long
        Get
            ' Reads the field directly. Save and GetByProposalID also write mlProposalID directly
            ' rather than through this setter, while Ini_B_Project_AnnexureB goes through the
            ' setter.
            Return mlProposalID
        End Get
        Set(ByVal value As Long)
            ' No check is made for zero or negative keys. The value set here is what Save inserts
            ' and what Update's WHERE names, until Save overwrites it with AddData's result.
            mlProposalID = value
        End Set
    End Property

    ''' <summary>
    ''' A new instance returns 0 here until set, which is neither AutoDCR nor Manual, and Save
    ''' writes that 0 as it is.
    ''' </summary>
    Public Property AnnexureBSource() As ProposalSource
        Get
            ' The stored Integer is turned into a ProposalSource without a range check. A stored 7
            ' comes back as a ProposalSource whose value is 7 and which matches neither member.
            Return miAnnexureBSource
        End Get
        Set(ByVal Value As ProposalSource)
            ' Keeps only the enum's underlying number, so AutoDCR is held as 1 and Manual as 2.
            miAnnexureBSource = Value
        End Set
    End Property

    ''' <summary>
    ''' Like every Is* property, this setter takes any Integer. If a caller assigns a Boolean, VB
    ''' turns True into -1 and False into 0, and -1 is what Save then writes.
    ''' </summary>
    Public Property IsAffectRoadReservation() As Integer
        Get
            Return miIsAffectRoadReservation
        End Get
        Set(ByVal Value As Integer)
            miIsAffectRoadReservation = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared second among the properties, out of field order, yet Save, the Select and Update
    ''' all put its column last. Where a property is declared has no effect on the SQL.
    ''' </summary>
    Public Property NoOfTenamentsPerAcre() As Integer
        Get
            Return miNoOfTenamentsPerAcre
        End Get
        Set(ByVal Value As Integer)
            miNoOfTenamentsPerAcre = Value
        End Set
    End Property

    Public Property IsAnyDeductOfRoadLine() As Integer
        Get
            Return miIsAnyDeductOfRoadLine
        End Get
        Set(ByVal Value As Integer)
            miIsAnyDeductOfRoadLine = Value
        End Set
    End Property

    ''' <summary>
    ''' No check is made that the deduction is non-negative or smaller than NetArea or TotalArea.
    ''' Any Double, including a negative one, is stored and written.
    ''' </summary>
    Public Property TotalAreaRoadDeduction() As Double
        Get
            Return mdTotalAreaRoadDeduction
        End Get
        Set(ByVal Value As Double)
            mdTotalAreaRoadDeduction = Value
        End Set
    End Property

    Public Property NetArea() As Double
        Get
            Return mdNetArea
        End Get
        Set(ByVal Value As Double)
            mdNetArea = Value
        End Set
    End Property

    Public Property PermissibleFSIZone() As String
        Get
            Return msPermissibleFSIZone
        End Get
        Set(ByVal Value As String)
            msPermissibleFSIZone = Value
        End Set
    End Property

    Public Property IsUseOfEveryRoomMarked() As Integer
        Get
            Return miIsUseOfEveryRoomMarked
        End Get
        Set(ByVal Value As Integer)
            miIsUseOfEveryRoomMarked = Value
        End Set
    End Property

    Public Property IsInAccordanceRegulation() As Integer
        Get
            Return miIsInAccordanceRegulation
        End Get
        Set(ByVal Value As Integer)
            miIsInAccordanceRegulation = Value
        End Set
    End Property

    Public Property Average() As Double
        Get
            Return mdAverage
        End Get
        Set(ByVal Value As Double)
            mdAverage = Value
        End Set
    End Property

    Public Property ExistingWidthStreet() As Double
        Get
            Return mdExistingWidthStreet
        End Get
        Set(ByVal Value As Double)
            mdExistingWidthStreet = Value
        End Set
    End Property

    ''' <summary>
    ''' Height is a bare Double with no unit or range attached here. A 0 left from an unset form
    ''' cannot be told apart in the database from a real 0.
    ''' </summary>
    Public Property HeightOfBuilding() As Double
        Get
            Return mdHeightOfBuilding
        End Get
        Set(ByVal Value As Double)
            mdHeightOfBuilding = Value
        End Set
    End Property

    Public Property AboveAverageGrndLevel() As Double
        Get
            Return mdAboveAverageGrndLevel
        End Get
        Set(ByVal Value As Double)
            mdAboveAverageGrndLevel = Value
        End Set
    End Property

    Public Property IsComplyWith83Regulation() As Integer
        Get
            Return miIsComplyWith83Regulation
        End Get
        Set(ByVal Value As Integer)
            miIsComplyWith83Regulation = Value
        End Set
    End Property

    Public Property IsAnyStructureOnPlot() As Integer
        Get
            Return miIsAnyStructureOnPlot
        End Get
        Set(ByVal Value As Integer)
            miIsAnyStructureOnPlot = Value
        End Set
    End Property

    Public Property IsCorrectlyMarkedOnSitePlan() As Integer
        Get
            Return miIsCorrectlyMarkedOnSitePlan
        End Get
        Set(ByVal Value As Integer)
            miIsCorrectlyMarkedOnSitePlan = Value
        End Set
    End Property

    Public Property IsDemolishMarkedYellow() As Integer
        Get
            Return miIsDemolishMarkedYellow
        End Get
        Set(ByVal Value As Integer)
            miIsDemolishMarkedYellow = Value
        End Set
    End Property

    Public Property PlinthAreaOfStructureRet() As Double
        Get
            Return mdPlinthAreaOfStructureRet
        End Get
        Set(ByVal Value As Double)
            mdPlinthAreaOfStructureRet = Value
        End Set
    End Property

    Public Property PlinthTotFloorArea() As Double
        Get
            Return mdPlinthTotFloorArea
        End Get
        Set(ByVal Value As Double)
            mdPlinthTotFloorArea = Value
        End Set
    End Property

    Public Property AnnexBPlinthArea() As Double
        Get
            Return mdAnnexBPlinthArea
        End Get
        Set(ByVal Value As Double)
            mdAnnexBPlinthArea = Value
        End Set
    End Property

    Public Property AnnexBFloorArea() As Double
        Get
            Return mdAnnexBFloorArea
        End Get
        Set(ByVal Value As Double)
            mdAnnexBFloorArea = Value
        End Set
    End Property

    Public Property OverAllFloorArea() As Double
        Get
            Return mdOverAllFloorArea
        End Get
        Set(ByVal Value As Double)
            mdOverAllFloorArea = Value
        End Set
    End Property

    Public Property IsConsumeFullFloor() As Integer
        Get
            Return miIsConsumeFullFloor
        End Get
        Set(ByVal Value As Integer)
            miIsConsumeFullFloor = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when never set. Ini_B_Project_AnnexureB reassigns it on every successful
    ''' load, so after a load it holds the row's text.
    ''' </summary>
    Public Property WhyNot() As String
        Get
            Return msWhyNot
        End Get
        Set(ByVal Value As String)
            msWhyNot = Value
        End Set
    End Property

    Public Property IsBldgSetbacksonUpFloors() As Integer
        Get
            Return miIsBldgSetbacksonUpFloors
        End Get
        Set(ByVal Value As Integer)
            miIsBldgSetbacksonUpFloors = Value
        End Set
    End Property

    Public Property TotalNoOfTenements() As Integer
        Get
            Return miTotalNoOfTenements
        End Get
        Set(ByVal Value As Integer)
            miTotalNoOfTenements = Value
        End Set
    End Property

    Public Property WidthOfFrontOpenSpace() As Double
        Get
            Return mdWidthOfFrontOpenSpace
        End Get
        Set(ByVal Value As Double)
            mdWidthOfFrontOpenSpace = Value
        End Set
    End Property

    Public Property IsAbutsTwoMoreStreets() As Integer
        Get
            Return miIsAbutsTwoMoreStreets
        End Get
        Set(ByVal Value As Integer)
            miIsAbutsTwoMoreStreets = Value
        End Set
    End Property

    Public Property IsComplyWithRegul74() As Integer
        Get
            Return miIsComplyWithRegul74
        End Get
        Set(ByVal Value As Integer)
            miIsComplyWithRegul74 = Value
        End Set
    End Property

    ''' <summary>
    ''' One of the seven text properties that go through GetQuote on write. Its content is not
    ''' checked against any list of provisions.
    ''' </summary>
    Public Property ApplicableProvInAppendixN() As String
        Get
            Return msApplicableProvInAppendixN
        End Get
        Set(ByVal Value As String)
            msApplicableProvInAppendixN = Value
        End Set
    End Property

    Public Property WidthOfSideOpenSpace() As Double
        Get
            Return mdWidthOfSideOpenSpace
        End Get
        Set(ByVal Value As Double)
            mdWidthOfSideOpenSpace = Value
        End Set
    End Property

    Public Property WidthOfRearOpenSpace() As Double
        Get
            Return mdWidthOfRearOpenSpace
        End Get
        Set(ByVal Value As Double)
            mdWidthOfRearOpenSpace = Value
        End Set
    End Property

    Public Property DistanceBetweenBldg() As Double
        Get
            Return mdDistanceBetweenBldg
        End Get
        Set(ByVal Value As Double)
            mdDistanceBetweenBldg = Value
        End Set
    End Property

    Public Property IsComplyWithRegul75() As Integer
        Get
            Return miIsComplyWithRegul75
        End Get
        Set(ByVal Value As Integer)
            miIsComplyWithRegul75 = Value
        End Set
    End Property

    Public Property IsPlotNarrow() As Integer
        Get
            Return miIsPlotNarrow
        End Get
        Set(ByVal Value As Integer)
            miIsPlotNarrow = Value
        End Set
    End Property

    Public Property RequirmentForParking() As String
        Get
            Return msRequirmentForParking
        End Get
        Set(ByVal Value As String)
            msRequirmentForParking = Value
        End Set
    End Property

    Public Property ParkingSpaceProposed() As Double
        Get
            Return mdParkingSpaceProposed
        End Get
        Set(ByVal Value As Double)
            mdParkingSpaceProposed = Value
        End Set
    End Property

    Public Property LockUpGaragesProposed() As Integer
        Get
            Return miLockUpGaragesProposed
        End Get
        Set(ByVal Value As Integer)
            miLockUpGaragesProposed = Value
        End Set
    End Property

    Public Property IsLoadingUnloadinUnRegulat86() As Integer
        Get
            Return miIsLoadingUnloadinUnRegulat86
        End Get
        Set(ByVal Value As Integer)
            miIsLoadingUnloadinUnRegulat86 = Value
        End Set
    End Property

    Public Property Requirement() As String
        Get
            Return msRequirement
        End Get
        Set(ByVal Value As String)
            msRequirement = Value
        End Set
    End Property

    Public Property ProposedSpaceForLoadUnLoading() As Integer
        Get
            Return miProposedSpaceForLoadUnLoading
        End Get
        Set(ByVal Value As Integer)
            miProposedSpaceForLoadUnLoading = Value
        End Set
    End Property

    Public Property SectionRemark4() As String
        Get
            Return msSectionRemark4
        End Get
        Set(ByVal Value As String)
            msSectionRemark4 = Value
        End Set
    End Property

    Public Property MaxWidthOfBalcony() As Double
        Get
            Return mdMaxWidthOfBalcony
        End Get
        Set(ByVal Value As Double)
            mdMaxWidthOfBalcony = Value
        End Set
    End Property

    Public Property IsReduceOpenSpace() As Integer
        Get
            Return miIsReduceOpenSpace
        End Get
        Set(ByVal Value As Integer)
            miIsReduceOpenSpace = Value
        End Set
    End Property

    Public Property TotalArea() As Double
        Get
            Return mdTotalArea
        End Get
        Set(ByVal Value As Double)
            mdTotalArea = Value
        End Set
    End Property

    Public Property MaxWidthOtherProjection() As Double
        Get
            Return mdMaxWidthOtherProjection
        End Get
        Set(ByVal Value As Double)
            mdMaxWidthOtherProjection = Value
        End Set
    End Property

    Public Property IsCanopiesProposed() As Integer
        Get
            Return miIsCanopiesProposed
        End Get
        Set(ByVal Value As Integer)
            miIsCanopiesProposed = Value
        End Set
    End Property

    Public Property IsComplyWithRegula80() As Integer
        Get
            Return miIsComplyWithRegula80
        End Get
        Set(ByVal Value As Integer)
            miIsComplyWithRegula80 = Value
        End Set
    End Property

    Public Property IsAmenityUnRegula54() As Integer
        Get
            Return miIsAmenityUnRegula54
        End Get
        Set(ByVal Value As Integer)
            miIsAmenityUnRegula54 = Value
        End Set
    End Property

    Public Property IsAnyAccessoryBldgProposed() As Integer
        Get
            Return miIsAnyAccessoryBldgProposed
        End Get
        Set(ByVal Value As Integer)
            miIsAnyAccessoryBldgProposed = Value
        End Set
    End Property

    ''' <summary>
    ''' PurposeAccessoryBldg is kept and saved regardless of IsAnyAccessoryBldgProposed. A purpose
    ''' can therefore remain in the record after that flag is set to 0.
    ''' </summary>
    Public Property PurposeAccessoryBldg() As String
        Get
            Return msPurposeAccessoryBldg
        End Get
        Set(ByVal Value As String)
            msPurposeAccessoryBldg = Value
        End Set
    End Property

    Public Property IsAwayFrom75Or15() As Integer
        Get
            Return miIsAwayFrom75Or15
        End Get
        Set(ByVal Value As Integer)
            miIsAwayFrom75Or15 = Value
        End Set
    End Property

    Public Property IsNaturalWaterCoursePass() As Integer
        Get
            Return miIsNaturalWaterCoursePass
        End Get
        Set(ByVal Value As Integer)
            miIsNaturalWaterCoursePass = Value
        End Set
    End Property

    Public Property IsSetbackProvideRegula43() As Integer
        Get
            Return miIsSetbackProvideRegula43
        End Get
        Set(ByVal Value As Integer)
            miIsSetbackProvideRegula43 = Value
        End Set
    End Property

    Public Property NoOfWaterClosetProposed() As Integer
        Get
            Return miNoOfWaterClosetProposed
        End Get
        Set(ByVal Value As Integer)
            miNoOfWaterClosetProposed = Value
        End Set
    End Property

    Public Property NoOfBathsClosetProposed() As Integer
        Get
            Return miNoOfBathsClosetProposed
        End Get
        Set(ByVal Value As Integer)
            miNoOfBathsClosetProposed = Value
        End Set
    End Property

    Public Property NoOfUrinalsClosetProposed() As Integer
        Get
            Return miNoOfUrinalsClosetProposed
        End Get
        Set(ByVal Value As Integer)
            miNoOfUrinalsClosetProposed = Value
        End Set
    End Property

    Public Property NoOfKitchenClosetProposed() As Integer
        Get
            Return miNoOfKitchenClosetProposed
        End Get
        Set(ByVal Value As Integer)
            miNoOfKitchenClosetProposed = Value
        End Set
    End Property

    ''' <summary>
    ''' PlinthAreaProposed has no link to PlinthAreaOfStructureRet or AnnexBPlinthArea. The three
    ''' plinth figures are stored and written separately.
    ''' </summary>
    Public Property PlinthAreaProposed() As Double
        Get
            Return mdPlinthAreaProposed
        End Get
        Set(ByVal Value As Double)
            mdPlinthAreaProposed = Value
        End Set
    End Property

    Public Property PlinthTotProposedWorkArea() As Double
        Get
            Return mdPlinthTotProposedWorkArea
        End Get
        Set(ByVal Value As Double)
            mdPlinthTotProposedWorkArea = Value
        End Set
    End Property

    ''' <summary>
    ''' Required counts are kept apart from the Prop* counts and never compared with them. A record
    ''' whose proposed parking is below the requirement saves without any message.
    ''' </summary>
    Public Property ReqCarParking() As Integer
        Get
            Return miReqCarParking
        End Get
        Set(ByVal Value As Integer)
            miReqCarParking = Value
        End Set
    End Property

    Public Property ReqScooterParking() As Integer
        Get
            Return miReqScooterParking
        End Get
        Set(ByVal Value As Integer)
            miReqScooterParking = Value
        End Set
    End Property

    Public Property ReqCycleParking() As Integer
        Get
            Return miReqCycleParking
        End Get
        Set(ByVal Value As Integer)
            miReqCycleParking = Value
        End Set
    End Property

    Public Property PropCarparking() As Integer
        Get
            Return miPropCarparking
        End Get
        Set(ByVal Value As Integer)
            miPropCarparking = Value
        End Set
    End Property

    Public Property PropScooterParking() As Integer
        Get
            Return miPropScooterParking
        End Get
        Set(ByVal Value As Integer)
            miPropScooterParking = Value
        End Set
    End Property

    Public Property PropCycleParking() As Integer
        Get
            Return miPropCycleParking
        End Get
        Set(ByVal Value As Integer)
            miPropCycleParking = Value
        End Set
    End Property

    ''' <summary>
    ''' Always inserts a new record under the ProposalID set on the object; changing an existing
    ''' record goes through Update. Declared without a return type, so the key or -1 comes back as
    ''' Object.
    ''' </summary>
    Public Function Save()
        ' The whole INSERT is built as one string with the values written into it. No command
        ' parameters are used, so every value reaches the database as part of the SQL text.
        Dim lsSQL As New StringBuilder
        ' Starts as False and is set only by BeginTrans. The same variable is handed to
        ' CommitTrans on success and to RollBackTrans in the Catch.
        Dim lbCommitted As Boolean
        ' Building the SQL is inside the Try as well. A failure in a GetQuote call, which happens
        ' before BeginTrans, still reaches the log and the rollback call, with the flag still
        ' False.
        Try
            ' Column names and values are two separate lists that pair up only by position, 67
            ' entries each. A column added, dropped or moved in one list must be changed at the
            ' same place in the other, or values land in the wrong columns. The seven text columns
            ' go through GetQuote; every Is* flag, count, area and width is appended bare.
            lsSQL.Append(" Insert Into B_Project_AnnexureB ") _
            .Append(" (ProposalID,AnnexureBSource") _
            .Append(",") _
            .Append("  IsAffectRoadReservation,IsAnyDeductOfRoadLine") _
            .Append(",") _
            .Append("TotalAreaRoadDeduction,NetArea") _
            .Append(",") _
            .Append("PermissibleFSIZone") _
            .Append(",") _
            .Append("IsUseOfEveryRoomMarked,IsInAccordanceRegulation") _
            .Append(",") _
            .Append("Average,ExistingWidthStreet") _
            .Append(",") _
            .Append("HeightOfBuilding,AboveAverageGrndLevel") _
            .Append(",") _
            .Append("IsComplyWith83Regulation,IsAnyStructureOnPlot") _
            .Append(",") _
            .Append("IsCorrectlyMarkedOnSitePlan,IsDemolishMarkedYellow") _
            .Append(",") _
            .Append("PlinthAreaOfStructureRet,PlinthTotFloorArea") _
            .Append(",") _
            .Append("AnnexBPlinthArea,AnnexBFloorArea") _
            .Append(",") _
            .Append("OverAllFloorArea,IsConsumeFullFloor") _
            .Append(",") _
            .Append("WhyNot,IsBldgSetbacksonUpFloors") _
            .Append(",") _
            .Append("TotalNoOfTenements,WidthOfFrontOpenSpace") _
            .Append(",") _
            .Append("IsAbutsTwoMoreStreets,IsComplyWithRegul74") _
            .Append(",") _
            .Append("ApplicableProvInAppendixN,WidthOfSideOpenSpace") _
            .Append(",") _
            .Append("WidthOfRearOpenSpace,DistanceBetweenBldg") _
            .Append(",") _
            .Append("IsComplyWithRegul75,IsPlotNarrow") _
            .Append(",") _
            .Append("RequirmentForParking,ParkingSpaceProposed") _
            .Append(",") _
            .Append("LockUpGaragesProposed,IsLoadingUnloadinUnRegulat86") _
            .Append(",") _
            .Append("Requirement,ProposedSpaceForLoadUnLoading") _
            .Append(",") _
            .Append("SectionRemark4,MaxWidthOfBalcony") _
            .Append(",") _
            .Append("IsReduceOpenSpace,TotalArea") _
            .Append(",") _
            .Append("MaxWidthOtherProjection,IsCanopiesProposed") _
            .Append(",") _
            .Append("IsComplyWithRegula80,IsAmenityUnRegula54") _
            .Append(",") _
            .Append("IsAnyAccessoryBldgProposed,PurposeAccessoryBldg") _
            .Append(",") _
            .Append("IsAwayFrom75Or15,IsNaturalWaterCoursePass") _
            .Append(",") _
            .Append("IsSetbackProvideRegula43,NoOfWaterClosetProposed") _
            .Append(",") _
            .Append("NoOfBathsClosetProposed,NoOfUrinalsClosetProposed") _
            .Append(",") _
            .Append("NoOfKitchenClosetProposed, ReqCarParking, ReqScooterParking, ReqCycleParking, PropCarparking, PropScooterParking, PropCycleParking,PlinthAreaProposed,PlinthTotalPropWork,NoOfTenamentsPerAcre )") _
            .Append(" Values (") _
            .Append(ProposalID) _
            .Append(",") _
            .Append(AnnexureBSource) _
            .Append(",") _
            .Append(IsAffectRoadReservation) _
            .Append(",") _
            .Append(IsAnyDeductOfRoadLine) _
            .Append(",") _
            .Append(TotalAreaRoadDeduction) _
            .Append(",") _
            .Append(NetArea) _
            .Append(",") _
            .Append(clsFunctions.GetQuote(PermissibleFSIZone, False)) _
            .Append(",") _
            .Append(IsUseOfEveryRoomMarked) _
            .Append(",") _
            .Append(IsInAccordanceRegulation) _
            .Append(",") _
            .Append(Average) _
            .Append(",") _
            .Append(ExistingWidthStreet) _
            .Append(",") _
            .Append(HeightOfBuilding) _
            .Append(",") _
            .Append(AboveAverageGrndLevel) _
            .Append(",") _
            .Append(IsComplyWith83Regulation) _
            .Append(",") _
            .Append(IsAnyStructureOnPlot) _
            .Append(",") _
            .Append(IsCorrectlyMarkedOnSitePlan) _
            .Append(",") _
            .Append(IsDemolishMarkedYellow) _
            .Append(",") _
            .Append(PlinthAreaOfStructureRet) _
            .Append(",") _
            .Append(PlinthTotFloorArea) _
            .Append(",") _
            .Append(AnnexBPlinthArea) _
            .Append(",") _
            .Append(AnnexBFloorArea) _
            .Append(",") _
            .Append(OverAllFloorArea) _
            .Append(",") _
            .Append(IsConsumeFullFloor) _
            .Append(",") _
            .Append(clsFunctions.GetQuote(WhyNot, False)) _
            .Append(",") _
            .Append(IsBldgSetbacksonUpFloors) _
            .Append(",") _
            .Append(TotalNoOfTenements) _
            .Append(",") _
            .Append(WidthOfFrontOpenSpace) _
            .Append(",") _
            .Append(IsAbutsTwoMoreStreets) _
            .Append(",") _
            .Append(IsComplyWithRegul74) _
            .Append(",") _
            .Append(clsFunctions.GetQuote(ApplicableProvInAppendixN, False)) _
            .Append(",") _
            .Append(WidthOfSideOpenSpace) _
            .Append(",") _
            .Append(WidthOfRearOpenSpace) _
            .Append(",") _
            .Append(DistanceBetweenBldg) _
            .Append(",") _
            .Append(IsComplyWithRegul75) _
            .Append(",") _
            .Append(IsPlotNarrow) _
            .Append(",") _
            .Append(clsFunctions.GetQuote(RequirmentForParking, False)) _
            .Append(",") _
            .Append(ParkingSpaceProposed) _
            .Append(",") _
            .Append(LockUpGaragesProposed) _
            .Append(",") _
            .Append(IsLoadingUnloadinUnRegulat86) _
            .Append(",") _
            .Append(clsFunctions.GetQuote(Requirement, False)) _
            .Append(",") _
            .Append(ProposedSpaceForLoadUnLoading) _
            .Append(",") _
            .Append(clsFunctions.GetQuote(SectionRemark4, False)) _
            .Append(",") _
            .Append(MaxWidthOfBalcony) _
            .Append(",") _
            .Append(IsReduceOpenSpace) _
            .Append(",") _
            .Append(TotalArea) _
            .Append(",") _
            .Append(MaxWidthOtherProjection) _
            .Append(",") _
            .Append(IsCanopiesProposed) _
            .Append(",") _
            .Append(IsComplyWithRegula80) _
            .Append(",") _
            .Append(IsAmenityUnRegula54) _
            .Append(",") _
            .Append(IsAnyAccessoryBldgProposed) _
            .Append(",") _
            .Append(clsFunctions.GetQuote(PurposeAccessoryBldg, False)) _
            .Append(",") _
            .Append(IsAwayFrom75Or15) _
            .Append(",") _
            .Append(IsNaturalWaterCoursePass) _
            .Append(",") _
            .Append(IsSetbackProvideRegula43) _
            .Append(",") _
            .Append(NoOfWaterClosetProposed) _
            .Append(",") _
            .Append(NoOfBathsClosetProposed) _
            .Append(",") _
            .Append(NoOfUrinalsClosetProposed) _
            .Append(",") _
            .Append(NoOfKitchenClosetProposed) _
            .Append(",") _
            .Append(ReqCarParking) _
            .Append(",") _
            .Append(ReqScooterParking) _
            .Append(",") _
            .Append(ReqCycleParking) _
            .Append(",") _
            .Append(PropCarparking) _
            .Append(",") _
            .Append(PropScooterParking) _
            .Append(",") _
            .Append(PropCycleParking) _
            .Append(",") _
            .Append(PlinthAreaProposed) _
            .Append(",") _
            .Append(PlinthTotProposedWorkArea) _
            .Append(",") _
            .Append(NoOfTenamentsPerAcre) _
            .Append(" ) ")

            ' Save opens its own transaction on "TCDataSource" and commits right after the single
            ' insert.
            lbCommitted = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' ProposalID is replaced by whatever AddData returns. That value, not the one the
            ' caller set, is what Save hands back.
            mlProposalID = clsDataAccessFunctions.AddData(lsSQL.ToString, "B_Project_AnnexureB", "TCDataSource", Nothing)
            ' Runs only when AddData returned without throwing. A throw from CommitTrans itself
            ' also drops into the Catch, where RollBackTrans gets the same flag.
            clsDataAccessFunctions.CommitTrans(lbCommitted, "TCDataSource")

            ' Save has no As clause, so this Long is returned boxed as Object, while the failure
            ' path returns a boxed Integer -1. A caller checking the type sees Long on success and
            ' Integer on failure. If AddData throws, mlProposalID keeps the value the caller set.
            Return mlProposalID
        Catch ex As Exception
            ' Log entries from this class carry "RALNETEC.BPAMS.FormTemplates" and the class name,
            ' with the method name as the fourth argument.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Project_AnnexureB", "Save", ex.Message)
            ' Runs after ErrorLog, so the failure is logged before the rollback is tried. If
            ' RollBackTrans throws, that exception leaves Save and the -1 is never returned.
            clsDataAccessFunctions.RollBackTrans(lbCommitted, "TCDataSource")
            ' -1 tells the caller the insert did not go through; the error text goes only to the
            ' error log. RollBackTrans gets the flag BeginTrans returned, which stays False if
            ' BeginTrans itself threw.
            Return -1
        Finally
            ' Drops only the local reference. Finally runs after the Return value has been
            ' captured, so this does not change what Save returns.
            lsSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads one record into this instance and returns no value. Errors are logged and not passed
    ''' on. A failure part way through the row read leaves some properties from the new row and the
    ''' rest from before.
    ''' </summary>
    Public Function GetByProposalID(ByVal miProposalID As Integer)
        ' Takes an Integer while the key field is a Long, so only keys up to 2,147,483,647 can be
        ' requested here. On a match, ProposalID is still set from the row's value.
        Dim lsSQL As New StringBuilder
        ' Has no initial value, so the Finally can tell whether GetData returned. If GetData
        ' throws, lDataSet stays Nothing and Dispose is skipped.
        Dim lDataSet As DataSet
        Try
            ' Ini_B_Project_AnnexureB reads this result by column name, so every column it reads
            ' must appear here. The order here follows Save's insert only for ease of comparison.
            lsSQL.Append(" Select ") _
            .Append("ProposalID,AnnexureBSource") _
            .Append(",") _
            .Append("IsAffectRoadReservation,IsAnyDeductOfRoadLine") _
            .Append(",") _
            .Append("TotalAreaRoadDeduction,NetArea") _
            .Append(",") _
            .Append("PermissibleFSIZone") _
            .Append(",") _
            .Append("IsUseOfEveryRoomMarked,IsInAccordanceRegulation") _
            .Append(",") _
            .Append("Average,ExistingWidthStreet") _
            .Append(",") _
            .Append("HeightOfBuilding,AboveAverageGrndLevel") _
            .Append(",") _
            .Append("IsComplyWith83Regulation,IsAnyStructureOnPlot") _
            .Append(",") _
            .Append("IsCorrectlyMarkedOnSitePlan,IsDemolishMarkedYellow") _
            .Append(",") _
            .Append("PlinthAreaOfStructureRet,PlinthTotFloorArea") _
            .Append(",") _
            .Append("AnnexBPlinthArea,AnnexBFloorArea") _
            .Append(",") _
            .Append("OverAllFloorArea,IsConsumeFullFloor") _
            .Append(",") _
            .Append("WhyNot,IsBldgSetbacksonUpFloors") _
            .Append(",") _
            .Append("TotalNoOfTenements,WidthOfFrontOpenSpace") _
            .Append(",") _
            .Append("IsAbutsTwoMoreStreets,IsComplyWithRegul74") _
            .Append(",") _
            .Append("ApplicableProvInAppendixN,WidthOfSideOpenSpace") _
            .Append(",") _
            .Append("WidthOfRearOpenSpace,DistanceBetweenBldg") _
            .Append(",") _
            .Append("IsComplyWithRegul75,IsPlotNarrow") _
            .Append(",") _
            .Append("RequirmentForParking,ParkingSpaceProposed") _
            .Append(",") _
            .Append("LockUpGaragesProposed,IsLoadingUnloadinUnRegulat86") _
            .Append(",") _
            .Append("Requirement,ProposedSpaceForLoadUnLoading") _
            .Append(",") _
            .Append("SectionRemark4,MaxWidthOfBalcony") _
            .Append(",") _
            .Append("IsReduceOpenSpace,TotalArea") _
            .Append(",") _
            .Append("MaxWidthOtherProjection,IsCanopiesProposed") _
            .Append(",") _
            .Append("IsComplyWithRegula80,IsAmenityUnRegula54") _
            .Append(",") _
            .Append("IsAnyAccessoryBldgProposed,PurposeAccessoryBldg") _
            .Append(",") _
            .Append("IsAwayFrom75Or15,IsNaturalWaterCoursePass") _
            .Append(",") _
            .Append("IsSetbackProvideRegula43,NoOfWaterClosetProposed") _
            .Append(",") _
            .Append("NoOfBathsClosetProposed,NoOfUrinalsClosetProposed") _
            .Append(",") _
            .Append("NoOfKitchenClosetProposed, ReqCarParking, ReqScooterParking, ReqCycleParking, PropCarparking, PropScooterParking, PropCycleParking,PlinthAreaProposed,PlinthTotalPropWork,NoOfTenamentsPerAcre ") _
            .Append(" From  B_Project_AnnexureB ") _
            .Append(" Where ProposalID = ") _
            .Append(miProposalID) _
            .Append(" Order By ProposalID DESC ")

            ' The key is written into the SQL as a number, so with miProposalID 42 the text ends
            ' in "Where ProposalID = 42 Order By ProposalID DESC". A result with no first table,
            ' or Nothing from GetData, makes the Tables(0) read below throw into the Catch.
            lDataSet = clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            ' Rows.Count is used as a Boolean: zero is False, any other count True.
            If lDataSet.Tables(0).Rows.Count Then
                ' Only the first row is read. Every row returned shares the requested ProposalID,
                ' so the DESC sort does not choose among them.
                Ini_B_Project_AnnexureB(lDataSet.Tables(0).Rows(0))
            Else
                ' Only the key is reset when no row matches; every other property keeps what it
                ' held before. When one instance is reused, old values can sit beside a missing
                ' record, and ProposalID = 0 is the only sign of the miss.
                mlProposalID = 0
            End If
        Catch ex As Exception
            ' The Catch does not reset ProposalID. After a logged failure the key is either the
            ' caller's old value or, if the row read had begun, the loaded key, so a nonzero
            ' ProposalID does not prove a full load.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Project_AnnexureB", "GetByProposalID", ex.Message)
        Finally
            ' Runs on both paths, after the row values have been copied into the fields. The
            ' instance holds no reference into the disposed DataSet.
            If lDataSet IsNot Nothing Then lDataSet.Dispose()
            lDataSet = Nothing
            lsSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Friend, so code elsewhere in the assembly can fill an object from a row it already holds.
    ''' Each column read here must be present in the row, and the Select in GetByProposalID lists
    ''' exactly these. Reads go by name, so the order of the assignments does not matter.
    ''' </summary>
    Friend Sub Ini_B_Project_AnnexureB(ByVal pyDataRow As DataRow)
        ' Each line converts the cell's Object to the property's type at run time. A DBNull in a
        ' numeric column cannot be converted and throws, so the read stops at that column and
        ' later properties keep their old values.
        ProposalID = pyDataRow("ProposalID")
        ' The integer from the row goes into the enum property without a check, so values other
        ' than 1 and 2 load as they are.
        AnnexureBSource = pyDataRow("AnnexureBSource")
        IsAffectRoadReservation = pyDataRow("IsAffectRoadReservation")
        IsAnyDeductOfRoadLine = pyDataRow("IsAnyDeductOfRoadLine")
        ' The Double properties take whatever numeric value the cell converts from. An integer 150
        ' in the cell loads as 150.0.
        TotalAreaRoadDeduction = pyDataRow("TotalAreaRoadDeduction")
        NetArea = pyDataRow("NetArea")
        ' Text cells are assigned with no trimming or other change in this method.
        PermissibleFSIZone = pyDataRow("PermissibleFSIZone")
        IsUseOfEveryRoomMarked = pyDataRow("IsUseOfEveryRoomMarked")
        IsInAccordanceRegulation = pyDataRow("IsInAccordanceRegulation")
        Average = pyDataRow("Average")
        ExistingWidthStreet = pyDataRow("ExistingWidthStreet")
        HeightOfBuilding = pyDataRow("HeightOfBuilding")
        AboveAverageGrndLevel = pyDataRow("AboveAverageGrndLevel")
        IsComplyWith83Regulation = pyDataRow("IsComplyWith83Regulation")
        IsAnyStructureOnPlot = pyDataRow("IsAnyStructureOnPlot")
        IsCorrectlyMarkedOnSitePlan = pyDataRow("IsCorrectlyMarkedOnSitePlan")
        IsDemolishMarkedYellow = pyDataRow("IsDemolishMarkedYellow")
        PlinthAreaOfStructureRet = pyDataRow("PlinthAreaOfStructureRet")
        PlinthTotFloorArea = pyDataRow("PlinthTotFloorArea")
        AnnexBPlinthArea = pyDataRow("AnnexBPlinthArea")
        AnnexBFloorArea = pyDataRow("AnnexBFloorArea")
        OverAllFloorArea = pyDataRow("OverAllFloorArea")
        IsConsumeFullFloor = pyDataRow("IsConsumeFullFloor")
        WhyNot = pyDataRow("WhyNot")
        IsBldgSetbacksonUpFloors = pyDataRow("IsBldgSetbacksonUpFloors")
        TotalNoOfTenements = pyDataRow("TotalNoOfTenements")
        WidthOfFrontOpenSpace = pyDataRow("WidthOfFrontOpenSpace")
        IsAbutsTwoMoreStreets = pyDataRow("IsAbutsTwoMoreStreets")
        IsComplyWithRegul74 = pyDataRow("IsComplyWithRegul74")
        ApplicableProvInAppendixN = pyDataRow("ApplicableProvInAppendixN")
        WidthOfSideOpenSpace = pyDataRow("WidthOfSideOpenSpace")
        WidthOfRearOpenSpace = pyDataRow("WidthOfRearOpenSpace")
        DistanceBetweenBldg = pyDataRow("DistanceBetweenBldg")
        IsComplyWithRegul75 = pyDataRow("IsComplyWithRegul75")
        IsPlotNarrow = pyDataRow("IsPlotNarrow")
        RequirmentForParking = pyDataRow("RequirmentForParking")
        ParkingSpaceProposed = pyDataRow("ParkingSpaceProposed")
        LockUpGaragesProposed = pyDataRow("LockUpGaragesProposed")
        IsLoadingUnloadinUnRegulat86 = pyDataRow("IsLoadingUnloadinUnRegulat86")
        Requirement = pyDataRow("Requirement")
        ProposedSpaceForLoadUnLoading = pyDataRow("ProposedSpaceForLoadUnLoading")
        SectionRemark4 = pyDataRow("SectionRemark4")
        MaxWidthOfBalcony = pyDataRow("MaxWidthOfBalcony")
        IsReduceOpenSpace = pyDataRow("IsReduceOpenSpace")
        TotalArea = pyDataRow("TotalArea")
        MaxWidthOtherProjection = pyDataRow("MaxWidthOtherProjection")
        IsCanopiesProposed = pyDataRow("IsCanopiesProposed")
        IsComplyWithRegula80 = pyDataRow("IsComplyWithRegula80")
        IsAmenityUnRegula54 = pyDataRow("IsAmenityUnRegula54")
        IsAnyAccessoryBldgProposed = pyDataRow("IsAnyAccessoryBldgProposed")
        PurposeAccessoryBldg = pyDataRow("PurposeAccessoryBldg")
        IsAwayFrom75Or15 = pyDataRow("IsAwayFrom75Or15")
        IsNaturalWaterCoursePass = pyDataRow("IsNaturalWaterCoursePass")
        IsSetbackProvideRegula43 = pyDataRow("IsSetbackProvideRegula43")
        NoOfWaterClosetProposed = pyDataRow("NoOfWaterClosetProposed")
        NoOfBathsClosetProposed = pyDataRow("NoOfBathsClosetProposed")
        NoOfUrinalsClosetProposed = pyDataRow("NoOfUrinalsClosetProposed")
        NoOfKitchenClosetProposed = pyDataRow("NoOfKitchenClosetProposed")
        ReqCarParking = pyDataRow("ReqCarParking")
        ReqScooterParking = pyDataRow("ReqScooterParking")
        ReqCycleParking = pyDataRow("ReqCycleParking")
        PropCarparking = pyDataRow("PropCarparking")
        PropScooterParking = pyDataRow("PropScooterParking")
        PropCycleParking = pyDataRow("PropCycleParking")
        PlinthAreaProposed = pyDataRow("PlinthAreaProposed")
        ' Property and column names differ here: PlinthTotProposedWorkArea is stored in the column
        ' PlinthTotalPropWork. Save, the Select, Update and this row read all use that column
        ' name, and a rename must reach all four.
        PlinthTotProposedWorkArea = pyDataRow("PlinthTotalPropWork")
        ' When this last read succeeds, all 67 properties hold the row's values. The object is
        ' then ready for Update under the same key.
        NoOfTenamentsPerAcre = pyDataRow("NoOfTenamentsPerAcre")
    End Sub

    ''' <summary>
    ''' Rewrites every column except the key of the record named by mlProposalID. Unlike Save and
    ''' DeleteByProposalID, a failure is logged and then passed on to the caller. It runs without
    ''' the BeginTrans and CommitTrans pair that the other two writes use.
    ''' </summary>
    Public Function Update()
        ' Each SET pair names its column right next to its value, so unlike Save's two parallel
        ' lists a single pair cannot slip out of position. A new column still needs a pair here as
        ' well as entries in Save, the Select and the row read.
        Dim lsSQL As New StringBuilder
        Try
            ' Values are formatted with the same calls as in Save: GetQuote with False for the
            ' seven text properties and plain Append for the rest. Unchanged properties are
            ' therefore written back through the same formatting they were inserted with.
            lsSQL.Append(" Update B_Project_AnnexureB  set  ") _
            .Append("AnnexureBSource =  ") _
            .Append(AnnexureBSource) _
            .Append(",") _
            .Append("IsAffectRoadReservation =  ") _
            .Append(IsAffectRoadReservation) _
            .Append(",") _
            .Append("IsAnyDeductOfRoadLine =  ") _
            .Append(IsAnyDeductOfRoadLine) _
            .Append(",") _
            .Append("TotalAreaRoadDeduction =  ") _
            .Append(TotalAreaRoadDeduction) _
            .Append(",") _
            .Append("NetArea =  ") _
            .Append(NetArea) _
            .Append(",") _
            .Append("PermissibleFSIZone =  ") _
            .Append(clsFunctions.GetQuote(PermissibleFSIZone, False)) _
            .Append(",") _
            .Append("IsUseOfEveryRoomMarked =  ") _
            .Append(IsUseOfEveryRoomMarked) _
            .Append(",") _
            .Append("IsInAccordanceRegulation =  ") _
            .Append(IsInAccordanceRegulation) _
            .Append(",") _
            .Append("Average =  ") _
            .Append(Average) _
            .Append(",") _
            .Append("ExistingWidthStreet =  ") _
            .Append(ExistingWidthStreet) _
            .Append(",") _
            .Append("HeightOfBuilding =  ") _
            .Append(HeightOfBuilding) _
            .Append(",") _
            .Append("AboveAverageGrndLevel =  ") _
            .Append(AboveAverageGrndLevel) _
            .Append(",") _
            .Append("IsComplyWith83Regulation =  ") _
            .Append(IsComplyWith83Regulation) _
            .Append(",") _
            .Append("IsAnyStructureOnPlot =  ") _
            .Append(IsAnyStructureOnPlot) _
            .Append(",") _
            .Append("IsCorrectlyMarkedOnSitePlan =  ") _
            .Append(IsCorrectlyMarkedOnSitePlan) _
            .Append(",") _
            .Append("IsDemolishMarkedYellow =  ") _
            .Append(IsDemolishMarkedYellow) _
            .Append(",") _
            .Append("PlinthAreaOfStructureRet =  ") _
            .Append(PlinthAreaOfStructureRet) _
            .Append(",") _
            .Append("PlinthTotFloorArea =  ") _
            .Append(PlinthTotFloorArea) _
            .Append(",") _
            .Append("AnnexBPlinthArea =  ") _
            .Append(AnnexBPlinthArea) _
            .Append(",") _
            .Append("AnnexBFloorArea =  ") _
            .Append(AnnexBFloorArea) _
            .Append(",") _
            .Append("OverAllFloorArea =  ") _
            .Append(OverAllFloorArea) _
            .Append(",") _
            .Append("IsConsumeFullFloor =  ") _
            .Append(IsConsumeFullFloor) _
            .Append(",") _
            .Append("WhyNot =  ") _
            .Append(clsFunctions.GetQuote(WhyNot, False)) _
            .Append(",") _
            .Append("IsBldgSetbacksonUpFloors =  ") _
            .Append(IsBldgSetbacksonUpFloors) _
            .Append(",") _
            .Append("TotalNoOfTenements =  ") _
            .Append(TotalNoOfTenements) _
            .Append(",") _
            .Append("WidthOfFrontOpenSpace =  ") _
            .Append(WidthOfFrontOpenSpace) _
            .Append(",") _
            .Append("IsAbutsTwoMoreStreets =  ") _
            .Append(IsAbutsTwoMoreStreets) _
            .Append(",") _
            .Append("IsComplyWithRegul74 =  ") _
            .Append(IsComplyWithRegul74) _
            .Append(",") _
            .Append("ApplicableProvInAppendixN =  ") _
            .Append(clsFunctions.GetQuote(ApplicableProvInAppendixN, False)) _
            .Append(",") _
            .Append("WidthOfSideOpenSpace =  ") _
            .Append(WidthOfSideOpenSpace) _
            .Append(",") _
            .Append("WidthOfRearOpenSpace =  ") _
            .Append(WidthOfRearOpenSpace) _
            .Append(",") _
            .Append("DistanceBetweenBldg =  ") _
            .Append(DistanceBetweenBldg) _
            .Append(",") _
            .Append("IsComplyWithRegul75 =  ") _
            .Append(IsComplyWithRegul75) _
            .Append(",") _
            .Append("IsPlotNarrow =  ") _
            .Append(IsPlotNarrow) _
            .Append(",") _
            .Append("RequirmentForParking =  ") _
            .Append(clsFunctions.GetQuote(RequirmentForParking, False)) _
            .Append(",") _
            .Append("ParkingSpaceProposed =  ") _
            .Append(ParkingSpaceProposed) _
            .Append(",") _
            .Append("LockUpGaragesProposed =  ") _
            .Append(LockUpGaragesProposed) _
            .Append(",") _
            .Append("IsLoadingUnloadinUnRegulat86 =  ") _
            .Append(IsLoadingUnloadinUnRegulat86) _
            .Append(",") _
            .Append("Requirement =  ") _
            .Append(clsFunctions.GetQuote(Requirement, False)) _
            .Append(",") _
            .Append("ProposedSpaceForLoadUnLoading =  ") _
            .Append(ProposedSpaceForLoadUnLoading) _
            .Append(",") _
            .Append("SectionRemark4 =  ") _
            .Append(clsFunctions.GetQuote(SectionRemark4, False)) _
            .Append(",") _
            .Append("MaxWidthOfBalcony =  ") _
            .Append(MaxWidthOfBalcony) _
            .Append(",") _
            .Append("IsReduceOpenSpace =  ") _
            .Append(IsReduceOpenSpace) _
            .Append(",") _
            .Append("TotalArea =  ") _
            .Append(TotalArea) _
            .Append(",") _
            .Append("MaxWidthOtherProjection =  ") _
            .Append(MaxWidthOtherProjection) _
            .Append(",") _
            .Append("IsCanopiesProposed =  ") _
            .Append(IsCanopiesProposed) _
            .Append(",") _
            .Append("IsComplyWithRegula80 =  ") _
            .Append(IsComplyWithRegula80) _
            .Append(",") _
            .Append("IsAmenityUnRegula54 =  ") _
            .Append(IsAmenityUnRegula54) _
            .Append(",") _
            .Append("IsAnyAccessoryBldgProposed =  ") _
            .Append(IsAnyAccessoryBldgProposed) _
            .Append(",") _
            .Append("PurposeAccessoryBldg =  ") _
            .Append(clsFunctions.GetQuote(PurposeAccessoryBldg, False)) _
            .Append(",") _
            .Append("IsAwayFrom75Or15 =  ") _
            .Append(IsAwayFrom75Or15) _
            .Append(",") _
            .Append("IsNaturalWaterCoursePass =  ") _
            .Append(IsNaturalWaterCoursePass) _
            .Append(",") _
            .Append("IsSetbackProvideRegula43 =  ") _
            .Append(IsSetbackProvideRegula43) _
            .Append(",") _
            .Append("NoOfWaterClosetProposed =  ") _
            .Append(NoOfWaterClosetProposed) _
            .Append(",") _
            .Append("NoOfBathsClosetProposed =  ") _
            .Append(NoOfBathsClosetProposed) _
            .Append(",") _
            .Append("NoOfUrinalsClosetProposed =  ") _
            .Append(NoOfUrinalsClosetProposed) _
            .Append(",") _
            .Append("NoOfKitchenClosetProposed =  ") _
            .Append(NoOfKitchenClosetProposed) _
            .Append(",") _
            .Append("ReqCarParking =  ") _
            .Append(ReqCarParking) _
            .Append(",") _
            .Append("ReqScooterParking =  ") _
            .Append(ReqScooterParking) _
            .Append(",") _
            .Append("ReqCycleParking =  ") _
            .Append(ReqCycleParking) _
            .Append(",") _
            .Append("PropCarparking =  ") _
            .Append(PropCarparking) _
            .Append(",") _
            .Append("PropScooterParking =  ") _
            .Append(PropScooterParking) _
            .Append(",") _
            .Append("PropCycleParking =  ") _
            .Append(PropCycleParking) _
            .Append(",") _
            .Append("PlinthAreaProposed =  ") _
            .Append(PlinthAreaProposed) _
            .Append(",") _
            .Append("PlinthTotalPropWork =  ") _
            .Append(PlinthTotProposedWorkArea) _
            .Append(",") _
            .Append("NoOfTenamentsPerAcre =  ") _
            .Append(NoOfTenamentsPerAcre)
            ' The key comes from the mlProposalID field, not from a parameter, and ProposalID is
            ' never in the SET list. So the record changed is whichever ProposalID the object
            ' holds right now. With mlProposalID 42 the statement ends in "WHERE ProposalID  =
            ' 42". After a GetByProposalID that found nothing, it is 0.
            lsSQL.Append(" WHERE ProposalID  = " & mlProposalID)

            ' Update returns nothing. A statement whose WHERE matches no row, such as one keyed by
            ' 0, gives the caller the same result as one that changed a row, unless UpdateData
            ' throws.
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            ' Logged here before the rethrow, so the entry exists even when the caller catches the
            ' exception and carries on.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Project_AnnexureB", "Update", ex.Message)
            ' Throwing the caught object again restarts its stack trace at this statement. Callers
            ' see Update as the place where the exception began.
            Throw (ex)
        Finally
            lsSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Removes every row with the given ProposalID inside a transaction. Errors are logged and
    ''' rolled back, but not thrown again. Nothing is returned, unlike Save's -1.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miProposalID As Integer)
        ' A plain String, unlike the StringBuilder the other methods use. The ToString call on it
        ' below returns the same string.
        Dim lsSQL As String
        ' False until BeginTrans returns. It is then passed unchanged to CommitTrans or
        ' RollBackTrans.
        Dim lbCommitted As Boolean
        Try
            ' The transaction is opened before the SQL is built, so the rollback flag already
            ' holds BeginTrans's result if any later step fails.
            lbCommitted = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' With miProposalID 42 the text is " Delete From B_Project_AnnexureB where ProposalID
            ' = 42". Because the parameter is an Integer, keys beyond Integer range cannot be
            ' named here.
            lsSQL = " Delete From B_Project_AnnexureB where ProposalID = " & miProposalID
            ' The instance itself is left as it was. Its properties, ProposalID included, still
            ' hold the deleted record's values, so an Update on the same object afterwards names a
            ' key with no row.
            clsDataAccessFunctions.DeleteData(lsSQL.ToString(), "TCDataSource", Nothing)
            ' Reached only if DeleteData returned without throwing. A throw there skips the commit
            ' and goes straight to the log and rollback.
            clsDataAccessFunctions.CommitTrans(lbCommitted, "TCDataSource")
        Catch ex As Exception
            ' The log names this method DeleteByID, not DeleteByProposalID; search the log under
            ' that name.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Project_AnnexureB", "DeleteByID", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lbCommitted, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function

End Class
