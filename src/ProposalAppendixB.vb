Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class ProposalAppendixB

#Region "Declaration "
    ''' <summary>
    ''' Identifies the row in BP_Proposal_AnnexureB. CreateProposalAnnexureB writes it, through the
    ''' ProposalID property, as the first inserted value. updateProposalAnnexureB reads this field
    ''' directly in its WHERE clause. Both must therefore hold the intended proposal before either
    ''' is called.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Backing store for AnnexureBSource. It is kept as an Integer while the property exposes the
    ''' ProposalSource enum. A fresh instance holds 0, which matches neither enum member, and an
    ''' insert writes that 0 unchanged if the property is never set.
    ''' </summary>
    Private miAnnexureBSource As Integer = 0
    ''' <summary>
    ''' Each Is... field in this block is an Integer code rather than a Boolean, and each starts at
    ''' 2. A new instance saved without setting them therefore stores 2 in every such column.
    ''' Ini_LORRETORProposal_B later replaces these defaults with whatever the row holds, and it
    ''' does no range check.
    ''' </summary>
    Private miIsAffectRoadReservation As Integer = 2
    Private miIsAnyDeductOfRoadLine As Integer = 2
    ''' <summary>
    ''' Area, width, height and distance fields are Double and start at 0. The insert and update
    ''' append each one to the SQL text as a bare number, without GetQuote.
    ''' </summary>
    Private mdTotalAreaRoadDeduction As Double = 0
    Private mdNetArea As Double = 0
    ''' <summary>
    ''' String fields have no initializer, so they start as Nothing. Every string field passes
    ''' through GetQuote before it is placed in the SQL text, while numeric fields are appended as
    ''' they are.
    ''' </summary>
    Private msPermissibleFSIZone As String
    ''' <summary>
    ''' Count fields like this one are Integer and start at 0. Like the doubles, they go into the
    ''' statements unquoted.
    ''' </summary>
    Private miNoOfTenamentsPerAcre As Integer = 0
    Private miIsUseOfEveryRoomMarked As Integer = 2
    Private miIsInAccordanceRegulation As Integer = 2
    Private mdAverage As Double = 0
    Private mdExistingWidthStreet As Double = 0
    Private mdHeightOfBuilding As Double = 0
    Private mdAboveAverageGrndLevel As Double = 0
    Private miIsComplyWith83Regulation As Integer = 2
    Private miIsAnyStructureOnPlot As Integer = 2
    Private miIsCorrectlyMarkedOnSitePlan As Integer = 2
    Private miIsDemolishMarkedYellow As Integer = 2
    Private mdPlinthAreaOfStructureRet As Double = 0
    Private mdPlinthTotFloorArea As Double = 0
    Private mdAnnexBPlinthArea As Double = 0
    Private mdAnnexBFloorArea As Double = 0
    Private mdOverAllFloorArea As Double = 0
    Private miIsConsumeFullFloor As Integer = 2
    ''' <summary>
    ''' Free text stored in the WhyNot column. Like the other strings, it goes through GetQuote in
    ''' both the insert and the update.
    ''' </summary>
    Private msWhyNot As String
    Private miIsBldgSetbacksonUpFloors As Integer = 2
    Private miTotalNoOfTenements As Integer = 0
    Private mdWidthOfFrontOpenSpace As Double = 0
    Private miIsAbutsTwoMoreStreets As Integer = 2
    Private miIsComplyWithRegul74 As Integer = 2
    Private msApplicableProvInAppendixN As String
    Private mdWidthOfSideOpenSpace As Double = 0
    Private mdWidthOfRearOpenSpace As Double = 0
    Private mdDistanceBetweenBldg As Double = 0
    Private miIsComplyWithRegul75 As Integer = 2
    Private miIsPlotNarrow As Integer = 2
    ''' <summary>
    ''' Although the name suggests a figure, this is a String column and is quoted through GetQuote.
    ''' ParkingSpaceProposed, just below, is a Double and is written unquoted.
    ''' </summary>
    Private msRequirmentForParking As String
    Private mdParkingSpaceProposed As Double = 0
    Private miLockUpGaragesProposed As Integer = 0
    Private miIsLoadingUnloadinUnRegulat86 As Integer = 2
    Private msRequirement As String
    ''' <summary>
    ''' Stored as an Integer, even though the neighbouring Requirement value is text.
    ''' </summary>
    Private miProposedSpaceForLoadUnLoading As Integer = 0
    Private msSectionRemark4 As String
    Private mdMaxWidthOfBalcony As Double = 0
    Private miIsReduceOpenSpace As Integer = 2
    Private mdTotalArea As Double = 0
    Private mdMaxWidthOtherProjection As Double = 0
    Private miIsCanopiesProposed As Integer = 2
    Private miIsComplyWithRegula80 As Integer = 2
    Private miIsAmenityUnRegula54 As Integer = 2
    Private miIsAnyAccessoryBldgProposed As Integer = 2
    Private msPurposeAccessoryBldg As String
    Private miIsAwayFrom75Or15 As Integer = 2
    Private miIsNaturalWaterCoursePass As Integer = 2
    Private miIsSetbackProvideRegula43 As Integer = 2
    Private miNoOfWaterClosetProposed As Integer = 0
    Private miNoOfBathsClosetProposed As Integer = 0
    Private miNoOfUrinalsClosetProposed As Integer = 0
    Private miNoOfKitchenClosetProposed As Integer = 0
    ''' <summary>
    ''' Written and read under the column PlinthAreaProposed, placed after the six parking columns
    ''' in every statement.
    ''' </summary>
    Private mdPlinthAreaProposed As Double = 0
    ''' <summary>
    ''' The column for this field is named PlinthTotalPropWork, not after the field. The insert, the
    ''' select, the update and Ini_LORRETORProposal_B all use that column name, so a rename must
    ''' touch all four places.
    ''' </summary>
    Private mdPlinthTotProposedWorkArea As Double = 0
    ''' <summary>
    ''' These six parking fields have no initializer, so they start at the Integer default of 0.
    ''' This differs from the Is... codes above, which start at 2. They sit near the end of the
    ''' column list in every statement.
    ''' </summary>
    Private miReqCarParking As Integer
    Private miReqScooterParking As Integer
    Private miReqCycleParking As Integer
    Private miPropCarparking As Integer
    Private miPropScooterParking As Integer
    Private miPropCycleParking As Integer

#End Region


#Region "Enumerations "

    ''' <summary>
    ''' Records where the Annexure B data came from. Only the numbers 1 and 2 reach the
    ''' AnnexureBSource column, because the insert and update convert the property with CInt before
    ''' appending it.
    ''' </summary>
    Enum ProposalSource
        AutoDCR = 1
        Manual = 2
    End Enum

#End Region

#Region "Property"
    ''' <summary>
    ''' Each property in this region only reads or writes its backing field. No value is checked,
    ''' clamped or derived here, so any range rule has to be kept by the caller.
    ''' </summary>
    Public Property ReqCarParking() As Integer
        Get
            Return miReqCarParking
        End Get
        Set(ByVal Value As Integer)
            miReqCarParking = Value
        End Set
    End Property
    ''' <summary>
    ''' Required scooter count; stored in the ReqScooterParking column. It is written unquoted by
    ''' both the insert and the update.
    ''' </summary>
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
    ''' <summary>
    ''' The column uses the same spelling, PropCarparking, as this property. The select and
    ''' Ini_LORRETORProposal_B depend on that exact name.
    ''' </summary>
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
    ''' Set from the row by Ini_LORRETORProposal_B and read by CreateProposalAnnexureB as the
    ''' inserted key. updateProposalAnnexureB reads mlProposalID instead, which holds the same
    ''' value.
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
    ''' Converts between the enum and the Integer field implicitly in both directions, which
    ''' compiles only with Option Strict Off. Any integer can pass through, not only 1 or 2.
    ''' Ini_LORRETORProposal_B assigns the raw column value here.
    ''' </summary>
    Public Property AnnexureBSource() As ProposalSource
        Get
            ' The Integer field is returned as a ProposalSource without a check. A stored 0 comes
            ' back as a value that has no enum name.
            Return miAnnexureBSource
        End Get
        Set(ByVal Value As ProposalSource)
            ' The enum is stored as its underlying number, so AutoDCR is kept as 1 and Manual as
            ' 2.
            miAnnexureBSource = Value
        End Set
    End Property

    ''' <summary>
    ''' One of the Is... codes. It defaults to 2 through its field and is written unquoted to
    ''' IsAffectRoadReservation.
    ''' </summary>
    Public Property IsAffectRoadReservation() As Integer
        Get
            Return miIsAffectRoadReservation
        End Get
        Set(ByVal Value As Integer)
            miIsAffectRoadReservation = Value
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
    ''' Stored in TotalAreaRoadDeduction as a bare number. Nothing here ties it to NetArea or
    ''' TotalArea; any relation between those values is kept by the caller.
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

    ''' <summary>
    ''' The only string among the early FSI and area values. It is quoted through GetQuote, while
    ''' NoOfTenamentsPerAcre next to it is written unquoted.
    ''' </summary>
    Public Property PermissibleFSIZone() As String
        Get
            Return msPermissibleFSIZone
        End Get
        Set(ByVal Value As String)
            msPermissibleFSIZone = Value
        End Set
    End Property

    Public Property NoOfTenamentsPerAcre() As Integer
        Get
            Return miNoOfTenamentsPerAcre
        End Get
        Set(ByVal Value As Integer)
            miNoOfTenamentsPerAcre = Value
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

    ''' <summary>
    ''' Written to a column literally named Average, the same name the select reads back.
    ''' </summary>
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

    ''' <summary>
    ''' The plinth and floor area properties from here down to OverAllFloorArea are independent
    ''' Doubles. None is computed from another in this class.
    ''' </summary>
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

    ''' <summary>
    ''' A plain Integer count, separate from NoOfTenamentsPerAcre. This class does not cross-check
    ''' the two.
    ''' </summary>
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

    ''' <summary>
    ''' The column name keeps the spelling RequirmentForParking. The select and the row lookup use
    ''' that same spelling.
    ''' </summary>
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

    ''' <summary>
    ''' The column name IsLoadingUnloadinUnRegulat86 is spelled the same way in every statement and
    ''' in Ini_LORRETORProposal_B.
    ''' </summary>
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

    ''' <summary>
    ''' Free-text remark stored as a quoted string in SectionRemark4.
    ''' </summary>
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

    Public Property PlinthAreaProposed() As Double
        Get
            Return mdPlinthAreaProposed
        End Get
        Set(ByVal Value As Double)
            mdPlinthAreaProposed = Value
        End Set
    End Property

    ''' <summary>
    ''' Read from and written to the PlinthTotalPropWork column rather than a column named after
    ''' this property.
    ''' </summary>
    Public Property PlinthTotProposedWorkArea() As Double
        Get
            Return mdPlinthTotProposedWorkArea
        End Get
        Set(ByVal Value As Double)
            mdPlinthTotProposedWorkArea = Value
        End Set
    End Property


#End Region

#Region "Functions"

    ' ******************************************************************************
    ' Purpose:      This Function is used for Creating Record in the table BP_Proposal_AnnexureB
    ' Arguments:    
    ' Returns:      Nothing
    '*******************************************************************************

    Public Function CreateProposalAnnexureB()
        ' Returned by BeginTrans and passed unchanged to CommitTrans or RollBackTrans. It starts
        ' False, so if building the statement throws before BeginTrans runs, the Catch passes
        ' False to RollBackTrans.
        Dim lbRollBack As Boolean
        ' Holds the whole INSERT. The column list and the Values list are built as two separate
        ' runs, so each value lands in its column purely by position.
        Dim lsSQL As New StringBuilder
        ' Adding a column means adding it at the same position in both lists here. It must also go
        ' in the select list of getCALRERAProposalAppendixB, in Ini_LORRETORProposal_B and in the
        ' SET list of updateProposalAnnexureB, or loading that column will fail.
        Try

            ' Consider an otherwise new instance with ProposalID 125 and AnnexureBSource =
            ' AutoDCR. The values start "Values (125,1,2,2,0,0," followed by the GetQuote result
            ' for PermissibleFSIZone. That is the key, CInt of the enum, the two default codes of
            ' 2 and the two Double zeros. Strings pass through GetQuote, while every numeric
            ' property is appended as its plain text.
            lsSQL.Append(" Insert Into BP_Proposal_AnnexureB ") _
                 .Append(" (ProposalID,AnnexureBSource") _
                 .Append(",") _
                 .Append("  IsAffectRoadReservation,IsAnyDeductOfRoadLine") _
                 .Append(",") _
                .Append("TotalAreaRoadDeduction,NetArea") _
                 .Append(",") _
                 .Append("PermissibleFSIZone,NoOfTenamentsPerAcre") _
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
                 .Append("NoOfKitchenClosetProposed, ReqCarParking, ReqScooterParking, ReqCycleParking, PropCarparking, PropScooterParking, PropCycleParking,PlinthAreaProposed,PlinthTotalPropWork )") _
                 .Append(" Values (") _
                .Append(ProposalID) _
                .Append(",") _
                .Append(CInt(AnnexureBSource)) _
                .Append(",") _
                .Append(IsAffectRoadReservation) _
                .Append(",") _
                .Append(IsAnyDeductOfRoadLine) _
                .Append(",") _
                .Append(TotalAreaRoadDeduction) _
                .Append(",") _
                .Append(NetArea) _
                .Append(",") _
                .Append(GetQuote(PermissibleFSIZone)) _
                .Append(",") _
                .Append(NoOfTenamentsPerAcre) _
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
                        .Append(GetQuote(WhyNot)) _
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
                .Append(GetQuote(ApplicableProvInAppendixN)) _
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
                .Append(GetQuote(RequirmentForParking)) _
                .Append(",") _
                .Append(ParkingSpaceProposed) _
                .Append(",") _
                .Append(LockUpGaragesProposed) _
                .Append(",") _
                .Append(IsLoadingUnloadinUnRegulat86) _
                .Append(",") _
                .Append(GetQuote(Requirement)) _
                .Append(",") _
                .Append(ProposedSpaceForLoadUnLoading) _
                .Append(",") _
                .Append(GetQuote(SectionRemark4)) _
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
                .Append(GetQuote(PurposeAccessoryBldg)) _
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
                 .Append(" ) ")

            ' The transaction is opened only after the statement text is complete. Nothing reaches
            ' the database while the text is still being assembled.
            lbRollBack = BeginTrans("DataSource")
            ' AddData receives the finished INSERT text, the target table name and the
            ' TCDataSource name.
            AddData(lsSQL.ToString, "BP_Proposal_AnnexureB", "TCDataSource")
            ' Reached only if AddData returns without throwing. The flag from BeginTrans goes back
            ' in so CommitTrans acts on what BeginTrans reported.
            CommitTrans(lbRollBack, "DataSource")

        Catch ex As Exception
            ' Any failure lands here, whether it comes from building the text, BeginTrans, AddData
            ' or CommitTrans. RollBackTrans gets the flag BeginTrans returned, or False if
            ' BeginTrans never ran.
            RollBackTrans(lbRollBack, "DataSource")
            ' Logs today's date, a module label, a class label, the method name and ex.Message
            ' only. The stack trace and any inner exception are not written by this call.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERAProposalAppendixB", "CreateProposalAnnexureB", ex.Message)
            ' Rethrows the original exception with its stack intact, so the caller still sees the
            ' failure. Unlike getCALRERAProposalAppendixB, this method does not hide errors.
            Throw
        Finally
            ' Clears the builder reference on every path, success or failure.
            lsSQL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Loads one row of BP_Proposal_AnnexureB into this instance's properties. plFlag and
    ''' pvFlagValue go straight to GetProposalSQLCondition to form the WHERE clause, and the first
    ''' returned row goes to Ini_LORRETORProposal_B. The function declares no return type and never
    ''' assigns a result. It logs and swallows errors, so success can only be judged from the
    ''' properties afterwards. For example, getCALRERAProposalAppendixB(1, 125) selects the row
    ''' WHERE ProposalID = 125.
    ''' </summary>
    Public Function getCALRERAProposalAppendixB(ByVal plFlag As Integer, ByVal ParamArray pvFlagValue() As Object)
        ' Collects the SELECT text. Its column list mirrors the insert column for column.
        Dim CmdString As New StringBuilder
        ' Replaced by the DataSet that GetData returns. The New instance created here is never
        ' read.
        Dim dsData As New DataSet
        Try
            ' A column left out of this list makes the matching pyDataRow lookup in
            ' Ini_LORRETORProposal_B throw. A column present here but absent from
            ' Ini_LORRETORProposal_B is fetched and ignored.
            CmdString.Append(" Select ") _
                .Append("ProposalID,AnnexureBSource") _
                .Append(",") _
                .Append("IsAffectRoadReservation,IsAnyDeductOfRoadLine") _
                .Append(",") _
               .Append("TotalAreaRoadDeduction,NetArea") _
                .Append(",") _
                .Append("PermissibleFSIZone,NoOfTenamentsPerAcre") _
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
                 .Append("NoOfKitchenClosetProposed, ReqCarParking, ReqScooterParking, ReqCycleParking, PropCarparking, PropScooterParking, PropCycleParking,PlinthAreaProposed,PlinthTotalPropWork ") _
                 .Append(" From  BP_Proposal_AnnexureB ") _
                 .Append(" Where  ") _
                 .Append(GetProposalSQLCondition(plFlag, pvFlagValue))

            ' GetData takes the command text, leaves two optional arguments out and names
            ' TCDataSource. Only the first table of the result is used.
            dsData = GetData(CmdString.ToString, , , "TCDataSource")
            ' Only the first row is used, and any further matches are ignored. When no row
            ' matches, Rows(0) throws, the Catch logs it, and every property keeps the value it
            ' had before the call.
            Ini_LORRETORProposal_B(dsData.Tables(0).Rows(0))

        Catch ex As Exception
            ' Logs without rethrowing. A missing row, an unknown flag or a failed query all look
            ' the same to the caller as a successful load.
            ErrorLog(Today, "CALRERAFormTemplates", "CALRERAProposalAppendixB ", "getCALRERAProposalAppendixB", ex.Message)
        Finally
            ' Releases the builder and the DataSet references on every path.
            CmdString = Nothing
            dsData = Nothing
        End Try
    End Function

    ' ******************************************************************************
    ' Purpose:     This Method is used to Provide Where condition depending upon Flag
    ' Arguments: 
    ' Returns:      string
    '*******************************************************************************

    Private Function GetProposalSQLCondition(ByVal plFlag As Integer, ByVal pvFlagValue As Object) As String
        ' Returns the text placed after "Where" in getCALRERAProposalAppendixB. pvFlagValue
        ' arrives as the ParamArray array typed as Object, so indexing it with (0) is late-bound
        ' and relies on Option Strict Off.
        Try
            ' Flags 1, 2 and 3 all produce the same condition. Any other flag matches no Case, so
            ' the String result stays Nothing. The query text then ends at "Where", the query
            ' fails, and the caller's Catch logs the failure.
            Select Case plFlag
                Case 1, 2, 3
                    ' Val reads the leading number from the value's text, and CLng rounds it to a
                    ' Long. "125" gives 125, "12abc" gives 12, "12.6" gives 13 and "abc" gives 0,
                    ' so non-numeric input still yields a well-formed condition. Calling with no
                    ' values leaves the array empty, and (0) throws.
                    GetProposalSQLCondition = "ProposalID = " & CLng(Val(pvFlagValue(0)))
            End Select
        Finally

        End Try

    End Function


    ' ******************************************************************************
    ' Purpose:      This Sub is used to set Proposal Applicant Appendix B data in Properties
    ' Arguments:    System.Data.DataRow
    ' Returns:      Nothing
    '*******************************************************************************

    Friend Sub Ini_LORRETORProposal_B(ByVal pyDataRow As System.Data.DataRow)
        ' Copies each column into its property by implicit conversion, relying on Option Strict
        ' Off. The row must contain every named column, or that lookup throws. A DBNull value
        ' throws InvalidCastException at its line, leaving earlier properties updated and later
        ' ones untouched. Because the method is Friend, other code in the assembly can call it
        ' with any row that carries these columns.
        ProposalID = pyDataRow("ProposalID")

        ' The column value is converted to ProposalSource without checking that it is 1 or 2.
        AnnexureBSource = pyDataRow("AnnexureBSource")
        IsAffectRoadReservation = pyDataRow("IsAffectRoadReservation")
        IsAnyDeductOfRoadLine = pyDataRow("IsAnyDeductOfRoadLine")
        TotalAreaRoadDeduction = pyDataRow("TotalAreaRoadDeduction")
        NetArea = pyDataRow("NetArea")
        ' A DBNull in any string column throws here just as it does for the numeric ones. An empty
        ' string is not substituted.
        PermissibleFSIZone = pyDataRow("PermissibleFSIZone")
        NoOfTenamentsPerAcre = pyDataRow("NoOfTenamentsPerAcre")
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
        ' WhyNot is free text, so it is as likely as any column to be NULL in the table. If it is,
        ' this line throws and stops the copy.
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
        ' The parking columns are read after the amenity counts, in the same order as the select
        ' and insert lists. The order does not matter for the lookups, which are by name.
        ReqCarParking = pyDataRow("ReqCarParking")
        ReqScooterParking = pyDataRow("ReqScooterParking")
        ReqCycleParking = pyDataRow("ReqCycleParking")
        PropCarparking = pyDataRow("PropCarparking")
        PropScooterParking = pyDataRow("PropScooterParking")
        PropCycleParking = pyDataRow("PropCycleParking")
        PlinthAreaProposed = pyDataRow("PlinthAreaProposed")
        ' Reads the column PlinthTotalPropWork into PlinthTotProposedWorkArea, matching the name
        ' used by the insert and the update.
        PlinthTotProposedWorkArea = pyDataRow("PlinthTotalPropWork")


    End Sub

    ' ******************************************************************************
    ' Purpose:      This Function is used for Updating Record in the table BP_Proposal_AnnexureB
    ' Arguments:    
    ' Returns:      Nothing
    '*******************************************************************************

    Public Function updateProposalAnnexureB()
        ' Same transaction flag pattern as CreateProposalAnnexureB. It stays False until
        ' BeginTrans assigns it.
        Dim lbRollBack As Boolean
        ' Holds the whole UPDATE, built as "name =  value" pairs separated by commas.
        Dim lsSQL As New StringBuilder
        ' Errors anywhere in building or running the statement go to the Catch below, which rolls
        ' back and rethrows.
        Try
            ' The SET list covers every stored column except ProposalID, which only selects the
            ' row. Each column takes the current property value, so all columns are overwritten,
            ' including any the caller never set. Unset ones receive the field defaults: 2 for the
            ' Is... codes, 0 for numbers and GetQuote of Nothing for strings. For example, a
            ' default IsAffectRoadReservation yields "IsAffectRoadReservation =  2". No comma
            ' follows the last pair, which is why the WHERE can be appended directly.
            lsSQL.Append("UPDATE BP_Proposal_AnnexureB SET ") _
                 .Append("AnnexureBSource =  ") _
                 .Append(CInt(AnnexureBSource)) _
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
                 .Append(GetQuote(PermissibleFSIZone)) _
                 .Append(",") _
                 .Append("NoOfTenamentsPerAcre =  ") _
                 .Append(NoOfTenamentsPerAcre) _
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
                 .Append(GetQuote(WhyNot)) _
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
                 .Append(GetQuote(ApplicableProvInAppendixN)) _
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
                 .Append(GetQuote(RequirmentForParking)) _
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
                 .Append(GetQuote(Requirement)) _
                 .Append(",") _
                 .Append("ProposedSpaceForLoadUnLoading =  ") _
                 .Append(ProposedSpaceForLoadUnLoading) _
                .Append(",") _
                 .Append("SectionRemark4 =  ") _
                 .Append(GetQuote(SectionRemark4)) _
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
                 .Append(GetQuote(PurposeAccessoryBldg)) _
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
                 .Append(PlinthTotProposedWorkArea)
            ' Uses the field mlProposalID, which the ProposalID property also reads and writes. A
            ' row loaded with getCALRERAProposalAppendixB is written back to the same ProposalID
            ' unless ProposalID was changed in between. The & operator turns the Long into its
            ' digits.
            lsSQL.Append(" WHERE ProposalID  = " & mlProposalID)
            ' The transaction opens only after the full statement text exists.
            lbRollBack = BeginTrans("DataSource")
            ' UpdateData receives the finished statement and the TCDataSource name.
            UpdateData(lsSQL.ToString, "TCDataSource")
            ' Commits only if UpdateData returned without throwing.
            CommitTrans(lbRollBack, "DataSource")
        Catch ex As Exception
            ' Rolls back with the flag BeginTrans returned, or with False if the failure happened
            ' before BeginTrans ran.
            RollBackTrans(lbRollBack, "DataSource")
            ' Logs the same fields as the insert's handler, with this method's name in place of
            ' CreateProposalAnnexureB.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERAProposalAppendixB", "updateProposalAnnexureB", ex.Message)
            ' Rethrows, so callers of the update, like callers of the insert, see every failure.
            Throw
        Finally
        End Try
    End Function

#End Region

End Class
