' Carries the data of one challan as private fields behind public read/write properties, and has
' no logic beyond its field initialisers. The properties only store and return values: no setter
' validates, raises events or touches the database, so any rule on amounts, statuses or dates must
' be kept by the code that fills or reads the object. Two database names are looked up each time
' an instance is constructed. The budget-details list is created empty for each instance and
' shared by reference with callers. Several date fields start at a fixed non-default date, and two
' Int16 fields sit behind Integer properties.
Imports Microsoft.VisualBasic
Imports System
Imports RALNETEC.DataAccessLayer.BaseEntity
Imports RALNETEC.DataAccess
Imports RALNETEC.Utility.CommonFunctions
Imports System.Data.OracleClient
Imports RALNETEC.DataAccessLayer
Imports RALNETEC.Verification.BPAMS.clsBPAMS
Public Partial Class B_ProposalChallans

#Region "Variable Declarations"
    ''' <summary>
    ''' Held as Int64, so identifiers beyond Integer range fit here; compare ReferenceChallanID,
    ''' which is only Integer.
    ''' </summary>
    Private mlChallanId As Int64
    Private mlProposalID As Int64
    ''' <summary>
    ''' The created, modified, challan and previous-payment dates all start at 30 December 1899
    ''' rather than the Date default of 1 January 0001, so a reader testing for an unset date must
    ''' compare with that value, not with Date.MinValue.
    ''' </summary>
    Private mdtCreatedOn As Date = New Date(1899, 12, 30)
    Private mdtLastModifiedOn As Date = New Date(1899, 12, 30)
    Private miCreatorClsId As Integer
    Private mlCreatorId As Int64
    Private msChallanNo As String
    Private mdtChallandate As Date = New Date(1899, 12, 30)
    ''' <summary>
    ''' Despite its string-style prefix, this field holds an enChallanType value, and a new instance
    ''' holds that enum's zero value until ChallanType is set.
    ''' </summary>
    Private msChallanType As enChallanType
    Private msFileNo As String
    Private msArea As String
    Private msOwnerName As String
    Private msArchitectName As String
    Private msAddress As String
    Private msDeptType As String
    Private miChallanStatus As enChallanStatus
    Private mdTotalAmountBySystem As Double
    Private mdTotalAmountByAuthority As Double
    Private mdGrossAmount As Double
    Private mdAvblForAdjustment As Double
    Private mdAdjustedAmt As Double
    Private mdPrevPaidAmount As Double
    Private mdPrevPaymentDate As Date = New Date(1899, 12, 30)
    Private msPrevReceiptNo As String
    Private menPaymentStatus As enPaymentStatus
    ''' <summary>
    ''' Unlike the other date fields this one has no initialiser, so a fresh object reports
    ''' ValidityDate as 1 January 0001, not 30 December 1899.
    ''' </summary>
    Private mdtValidityDate As Date
    Private miFirmId As Integer
    Private menFundType As enFundType
    Private miReferenceChallanID As Integer
    Private menIsAttemptedOnline As enAttemptedOnline
    Private miConsultantId As Integer
    Private menIsPaymentResponseStatus As enPaymentResponse
    ''' <summary>
    ''' This is the only enum field given a starting value; every other enum field begins at its
    ''' type's zero value.
    ''' </summary>
    Private menAmountCanbe As enAmountCanbe = enAmountCanbe.GreaterThenZero
    Private mdPaidAmount As Double
    Private menChallanStage As enChallanStage
    Private msULBCode As String
    Private miMessageId As Integer
    Private miOrgId As Integer
    Private miIsCustomLogic As Integer
    ''' <summary>
    ''' Boolean despite its integer-style prefix, and initialised to True, so IsFullPayReq reads
    ''' True until a caller sets it to False.
    ''' </summary>
    Private miIsFullPayReq As Boolean = True
    ''' <summary>
    ''' This field and miIsAdjusted are Int16 behind Integer properties; see Flag and IsAdjusted for
    ''' the narrowing this causes.
    ''' </summary>
    Private miFlag As Int16
    Private miIsAdjusted As Int16
    Private msCreatorName As String
    Private miInstallmentStatus As Integer
    Private msDeptCode As String
    Private menIsExemptApplied As enYesNo
    Private mdExemptedAmt As Double
    Private msRemarks As String
    Private menIsAmtTransferable As enTransferable
    Private menIsDemandFor As enDemandCreated
    Private miRSAppID As Integer
    ''' <summary>
    ''' Both database names are fetched by calling GetDatabaseName each time an instance is
    ''' constructed. Creating many objects therefore repeats the lookup, and any exception it throws
    ''' escapes from New.
    ''' </summary>
    Private msDataBaseName As String = DataAccess.clsFunctions.GetDatabaseName("DataSource")
    Private msTCDataBaseName As String = DataAccess.clsFunctions.GetDatabaseName("TCDataSource")
    ''' <summary>
    ''' Each instance gets its own empty ArrayList, and the BUDGETDETAILS getter hands out this same
    ''' list, so items a caller adds change the object's contents directly.
    ''' </summary>
    Private marrBUDGETDETAILS As New ArrayList
#End Region

#Region "Public Property Procedure"

       ''' <summary>
       ''' Stored and returned as given: like every property here, the setter makes no range or enum
       ''' check, so an undefined enChallanStatus value cast from an integer is kept as is.
       ''' </summary>
       Public Property ChallanStatus() As enChallanStatus
            Get
                Return miChallanStatus
            End Get
            Set(ByVal Value As enChallanStatus)
                miChallanStatus = Value
            End Set
        End Property

    ''' <summary>
    ''' Starts at 0 on a new instance; nothing in this class assigns an identifier, so the caller or
    ''' loader must set it.
    ''' </summary>
    Public Property ChallanId() As Int64
        Get
            Return mlChallanId
        End Get
        Set(ByVal Value As Int64)
            mlChallanId = Value
        End Set
    End Property

    Public Property ProposalID() As Int64
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Int64)
            mlProposalID = Value
        End Set
    End Property
    Public Property CreatedOn() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdtCreatedOn = Value
        End Set
    End Property

    Public Property LastModifiedOn() As Date
        Get
            Return mdtLastModifiedOn
        End Get
        Set(ByVal Value As Date)
            mdtLastModifiedOn = Value
        End Set
    End Property
    ''' <summary>
    ''' Int32 is the same type as Integer, matching the miCreatorClsId field it wraps.
    ''' </summary>
    Public Property CreatorClsId() As Int32
        Get
            Return miCreatorClsId
        End Get
        Set(ByVal Value As Int32)
            miCreatorClsId = Value
        End Set
    End Property
    Public Property CreatorId() As Int64
        Get
            Return mlCreatorId
        End Get
        Set(ByVal Value As Int64)
            mlCreatorId = Value
        End Set
    End Property
    ''' <summary>
    ''' ChallanNo, like every String property here, returns Nothing rather than an empty string
    ''' until set, so callers need a Nothing check before calling string methods on it.
    ''' </summary>
    Public Property ChallanNo() As String
        Get
            Return msChallanNo
        End Get
        Set(ByVal Value As String)
            msChallanNo = Value
        End Set
    End Property
    Public Property Challandate() As Date
        Get
            Return mdtChallandate
        End Get
        Set(ByVal Value As Date)
            mdtChallandate = Value
        End Set
    End Property
    Public Property ChallanType() As enChallanType
        Get
            Return msChallanType
        End Get
        Set(ByVal Value As enChallanType)
            msChallanType = Value
        End Set
    End Property
    Public Property FileNo() As String
        Get
            Return msFileNo
        End Get
        Set(ByVal Value As String)
            msFileNo = Value
        End Set
    End Property
    Public Property Area() As String
        Get
            Return msArea
        End Get
        Set(ByVal Value As String)
            msArea = Value
        End Set
    End Property
    Public Property OwnerName() As String
        Get
            Return msOwnerName
        End Get
        Set(ByVal Value As String)
            msOwnerName = Value
        End Set
    End Property
    Public Property ArchitectName() As String
        Get
            Return msArchitectName
        End Get
        Set(ByVal Value As String)
            msArchitectName = Value
        End Set
    End Property
    Public Property Address() As String
        Get
            Return msAddress
        End Get
        Set(ByVal Value As String)
            msAddress = Value
        End Set
    End Property
    Public Property DeptType() As String
        Get
            Return msDeptType
        End Get
        Set(ByVal Value As String)
            msDeptType = Value
        End Set
    End Property
    ''' <summary>
    ''' The system, authority, gross, adjustment, previous-paid, paid and exempted amounts are
    ''' independent Double fields. No property derives one from another, so callers keep any
    ''' relation between them. Being Double, 0.1 + 0.2 gives 0.30000000000000004, so equality tests
    ''' on amounts need rounding.
    ''' </summary>
    Public Property TotalAmountBySystem() As Double
        Get
            Return mdTotalAmountBySystem
        End Get
        Set(ByVal Value As Double)
            mdTotalAmountBySystem = Value
        End Set
    End Property
    Public Property TotalAmountByAuthority() As Double
        Get
            Return mdTotalAmountByAuthority
        End Get
        Set(ByVal Value As Double)
            mdTotalAmountByAuthority = Value
        End Set
    End Property
    Public Property GrossAmount() As Double
        Get
            Return mdGrossAmount
        End Get
        Set(ByVal Value As Double)
            mdGrossAmount = Value
        End Set
    End Property
    Public Property AvblForAdjustment() As Double
        Get
            Return mdAvblForAdjustment
        End Get
        Set(ByVal Value As Double)
            mdAvblForAdjustment = Value
        End Set
    End Property
    Public Property AdjustedAmt() As Double
        Get
            Return mdAdjustedAmt
        End Get
        Set(ByVal Value As Double)
            mdAdjustedAmt = Value
        End Set
    End Property
    Public Property PrevPaidAmount() As Double
        Get
            Return mdPrevPaidAmount
        End Get
        Set(ByVal Value As Double)
            mdPrevPaidAmount = Value
        End Set
    End Property
    Public Property PrevPaymentDate() As Date
        Get
            Return mdPrevPaymentDate
        End Get
        Set(ByVal Value As Date)
            mdPrevPaymentDate = Value
        End Set
    End Property
    Public Property PrevReceiptNo() As String
        Get
            Return msPrevReceiptNo
        End Get
        Set(ByVal Value As String)
            msPrevReceiptNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 1 January 0001 on a new instance because the backing field has no initialiser.
    ''' </summary>
    Public Property ValidityDate() As Date
        Get
            Return mdtValidityDate
        End Get
        Set(ByVal Value As Date)
            mdtValidityDate = Value
        End Set
    End Property
    Public Property FundType() As enFundType
        Get
            Return menFundType
        End Get
        Set(ByVal Value As enFundType)
            menFundType = Value
        End Set
    End Property
    Public Property FirmId() As Integer
        Get
            Return miFirmId
        End Get
        Set(ByVal Value As Integer)
            miFirmId = Value
        End Set
    End Property
    ''' <summary>
    ''' Integer while ChallanId is Int64, so copying a ChallanId above 2,147,483,647 into this
    ''' property needs a narrowing conversion that throws OverflowException.
    ''' </summary>
    Public Property ReferenceChallanID() As Integer
        Get
            Return miReferenceChallanID
        End Get
        Set(ByVal Value As Integer)
            miReferenceChallanID = Value
        End Set
    End Property
    Public Property PaidAmount() As Double
        Get
            Return mdPaidAmount
        End Get
        Set(ByVal Value As Double)
            mdPaidAmount = Value
        End Set
    End Property

    Public Property ChallanStage() As enChallanStage
        Get
            Return menChallanStage
        End Get
        Set(ByVal Value As enChallanStage)
            menChallanStage = Value
        End Set
    End Property

    Public Property ULBCode() As String
        Get
            Return msULBCode
        End Get
        Set(ByVal Value As String)
            msULBCode = Value
        End Set
    End Property
    Public Property OrgID() As Integer
        Get
            Return miOrgId
        End Get
        Set(ByVal Value As Integer)
            miOrgId = Value
        End Set
    End Property
    Public Property IsCustomLogic() As Integer
        Get
            Return miIsCustomLogic
        End Get
        Set(ByVal Value As Integer)
            miIsCustomLogic = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True on a fresh object because the backing field is initialised to True.
    ''' </summary>
    Public Property IsFullPayReq() As Boolean
        Get
            Return miIsFullPayReq
        End Get
        Set(ByVal Value As Boolean)
            miIsFullPayReq = Value
        End Set
    End Property

    ''' <summary>
    ''' The Integer value is narrowed to the Int16 field on set. Values from -32,768 to 32,767 are
    ''' stored unchanged, while Flag = 40000 throws OverflowException under Visual Basic's default
    ''' integer checks. The getter widens back to Integer without loss.
    ''' </summary>
    Public Property Flag() As Integer
        Get
            Return miFlag
        End Get
        Set(ByVal Value As Integer)
            miFlag = Value
        End Set
    End Property
    ''' <summary>
    ''' Same Int16 narrowing as Flag: IsAdjusted = 1 stores 1, while any value above 32,767 or below
    ''' -32,768 throws OverflowException.
    ''' </summary>
    Public Property IsAdjusted() As Integer
        Get
            Return miIsAdjusted
        End Get
        Set(ByVal Value As Integer)
            miIsAdjusted = Value
        End Set
    End Property
    Public Property InstallmentStatus() As Integer
        Get
            Return miInstallmentStatus
        End Get
        Set(ByVal Value As Integer)
            miInstallmentStatus = Value
        End Set
    End Property
    Public Property DeptCode() As String
        Get
            Return msDeptCode
        End Get
        Set(ByVal Value As String)
            msDeptCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at enYesNo's zero value, and ExemptedAmt starts at 0. Neither property sets or checks
    ''' the other, so the two can disagree unless callers keep them together.
    ''' </summary>
    Public Property IsExemptApplied() As enYesNo
        Get
            Return menIsExemptApplied
        End Get
        Set(ByVal Value As enYesNo)
            menIsExemptApplied = Value
        End Set
    End Property
    Public Property ExemptedAmt() As Double
        Get
            Return mdExemptedAmt
        End Get
        Set(ByVal Value As Double)
            mdExemptedAmt = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property
    Public Property IsAmtTransferable() As enTransferable
        Get
            Return menIsAmtTransferable
        End Get
        Set(ByVal Value As enTransferable)
            menIsAmtTransferable = Value
        End Set
    End Property

    Public Property IsDemandFor() As enDemandCreated
        Get
            Return menIsDemandFor
        End Get
        Set(ByVal Value As enDemandCreated)
            menIsDemandFor = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the live list, not a copy. The setter replaces the reference outright and
    ''' accepts Nothing, after which BUDGETDETAILS returns Nothing instead of an empty list.
    ''' </summary>
    Public Property BUDGETDETAILS() As ArrayList
        Get
            Return marrBUDGETDETAILS
        End Get
        Set(ByVal Value As ArrayList)
            marrBUDGETDETAILS = Value
        End Set
    End Property

    Public Property PaymentStatus() As enPaymentStatus
        Get
            Return menPaymentStatus
        End Get
        Set(ByVal Value As enPaymentStatus)
            menPaymentStatus = Value
        End Set
    End Property
    Public Property IsAttemptedOnline() As enAttemptedOnline
        Get
            Return menIsAttemptedOnline
        End Get
        Set(ByVal Value As enAttemptedOnline)
            menIsAttemptedOnline = Value
        End Set
    End Property
    Public Property ConsultantId() As Integer
        Get
            Return miConsultantId
        End Get
        Set(ByVal Value As Integer)
            miConsultantId = Value
        End Set
    End Property
    Public Property IsPaymentResponseStatus() As enPaymentResponse
        Get
            Return menIsPaymentResponseStatus
        End Get
        Set(ByVal Value As enPaymentResponse)
            menIsPaymentResponseStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads GreaterThenZero until set, because of the field initialiser, unlike the other enum
    ''' properties, which read their zero value.
    ''' </summary>
    Public Property AmountCanbe() As enAmountCanbe
        Get
            Return menAmountCanbe
        End Get
        Set(ByVal Value As enAmountCanbe)
            menAmountCanbe = Value
        End Set
    End Property
    Public Property MessageId() As Integer
        Get
            Return miMessageId
        End Get
        Set(ByVal Value As Integer)
            miMessageId = Value
        End Set
    End Property

    Public Property CreatorName() As String
        Get
            Return msCreatorName
        End Get
        Set(ByVal Value As String)
            msCreatorName = Value
        End Set
    End Property

    ''' <summary>
    ''' Like FirmId, ConsultantId and MessageId, this Integer property starts at 0 on a new object.
    ''' A 0 therefore cannot by itself show whether a caller ever assigned it.
    ''' </summary>
    Public Property RSAppID() As Integer
        Get
            Return miRSAppID
        End Get
        Set(ByVal Value As Integer)
            miRSAppID = Value
        End Set
    End Property

#End Region

End Class
