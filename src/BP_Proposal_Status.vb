Imports System
Imports System.Text
Imports System.Data
Imports RALNETEC.DataAccess

''' <summary>
''' Holds one BP_Proposal_Status row and the SQL that writes it, plus listing and count queries over
''' proposals, their messages and their status rows. A caller sets ProposalID and the status fields,
''' then calls Add, which updates the row for that proposal if one exists and inserts one otherwise,
''' or Update, which only updates. GetByProcessID and GetProcessByMsgId copy a stored row back into
''' the same fields through Ini_Process. The enums supply the fixed category numbers written into
''' the ...Status columns and the sentinel values that switch off filters in the search methods.
''' </summary>
Public Class BP_Proposal_Status

    ''' <summary>
    ''' Resolved once per instance from the DataSource setting. GetMessageByArchitect and
    ''' GetMessageByDeveloper put it in front of the message tables to form a database-qualified
    ''' name. The schema comes from clsDataAccessFunctions.DBUser, so one statement run on
    ''' DataSource can name tables of either database.
    ''' </summary>
    Private msDataBaseName As String = clsFunctions.GetDatabaseName("DataSource")
    ''' <summary>
    ''' Database name behind the TCDataSource setting. The architect and developer queries use it to
    ''' qualify ELLANO_TemplateProposals and BP_Proposal_Status, while the message tables take
    ''' msDataBaseName. GetAllPendingFiles resolves the same name again on its own because it is
    ''' Shared and cannot read this instance field.
    ''' </summary>
    Private msTCDataBaseName As String = clsFunctions.GetDatabaseName("TCDataSource")

#Region "Constant"
    ''' <summary>
    ''' Category numbers for the scrutiny streams. On insert, Add writes Drawing, Document,
    ''' SiteVisit, Payment, Other and MiscRejection into DwgStatus, DocStatus, SiteStatus,
    ''' PaymentStatus, OtherStatus and MiscRejectionStatus, so rows inserted here hold 1, 2, 3, 4, 5
    ''' and 9 in those columns. The search methods match the same number when a stream is chosen.
    ''' None (0) switches the stream filter off because they test psSubState &gt; 0.
    ''' </summary>
    Public Enum enProposalScrutiny
        None = 0
        Drawing = 1
        Document = 2
        SiteVisit = 3
        Payment = 4
        Other = 5
        ConstructionPeriod = 6
        CourtCases = 7
        OwnershipVerification = 8
        MiscRejection = 9
    End Enum

    ''' <summary>
    ''' Chooses the query shape in CheckScanCopyAttached. Officer, the default there, adds the join
    ''' to the latest flow target and the target-post filter. Architect leaves both out and relies
    ''' only on status, case track, message mode, architect and date.
    ''' </summary>
    Public Enum enAuthorityType
        Architect = 1
        Officer = 2
    End Enum

    ''' <summary>
    ''' Chooses which name columns the approved-proposal listings search with psName. Owner tests
    ''' the first, middle and last owner names. Architect tests ArchitectTypeName. All skips the
    ''' name test, even when a name is passed.
    ''' </summary>
    Public Enum enOwnerType
        All = 0
        Owner = 1
        Architect = 2
    End Enum

    ''' <summary>
    ''' Members take implicit values from 0 upward in the listed order. Drawing_Not_Attached is 0,
    ''' Drawing_Verified 5, Drawing_Rejected 6 and Print_Verified 14. Inserting a member in the
    ''' middle shifts every later number and changes what any stored or compared value means.
    ''' </summary>
    Public Enum enDrawingState
        Drawing_Not_Attached
        Conversion_Pending
        Conversion_Done
        Drawing_Not_Informat
        Scrutiny_Done
        Drawing_Verified
        Drawing_Rejected
        Printing_Pending
        Printing_Done
        Conversion_CanNot_Done
        Scrutiny_CanNot_Done
        Drawing_Verified_Officer
        Drawing_Failed_In_Rules
        Drawing_Improper_Data_Given
        Print_Verified
    End Enum

    ''' <summary>
    ''' Implicit values: Pending 0, Reject 1, Approved 2, Can_Not_Done 3. They are the same kind of
    ''' small numbers the DwgVerifyState property stores as a Short.
    ''' </summary>
    Public Enum enDwgVerifyState
        Pending
        Reject
        Approved
        Can_Not_Done
    End Enum

    ''' <summary>
    ''' Implicit values 0 to 4 in listed order. GetAllPendingFiles turns each member into the
    ''' DocSubStatus literal equal to its own value: Document_Not_Recieve 0, Document_Recieve 1,
    ''' Document_Not_Valid 2, Document_Verified 3 and Document_Send 4. Reordering these members
    ''' would break that match.
    ''' </summary>
    Public Enum enDocument
        Document_Not_Recieve
        Document_Recieve
        Document_Not_Valid
        Document_Verified
        Document_Send
    End Enum

    ''' <summary>
    ''' Implicit values: SiteVisit_Pending 0, SiteVisit_Rejected 1, SiteVisit_Done 2.
    ''' </summary>
    Public Enum enSiteVisit
        SiteVisit_Pending
        SiteVisit_Rejected
        SiteVisit_Done
    End Enum

    ''' <summary>
    ''' Implicit values: Payment_Pending 0, Payment_Done 1, Partially_Paid 2, Reconcilation 3,
    ''' Rejeted 4.
    ''' </summary>
    Public Enum enPayment
        Payment_Pending
        Payment_Done
        Partially_Paid
        Reconcilation
        Rejeted
    End Enum

    ''' <summary>
    ''' None through Review_Proceeding take 0 to 7 in order. Proceeding_Revoked is pinned at 10, so
    ''' no member here carries 8 or 9. A member added after Proceeding_Revoked would become 11.
    ''' </summary>
    Public Enum enOtherSubStatus
        None
        In_Process
        Drawing_Failed_In_Rules
        Proceeding_Verified
        Proceeding_Issued_Shortfall
        Proceeding_Issued_Show_Cause
        Proceeding_Issued
        Review_Proceeding
        Proceeding_Revoked = 10
    End Enum
    ''' <summary>
    ''' Explicit values 1 and 2. No member carries 0, so a zero converted to this type has no name.
    ''' </summary>
    Public Enum enOther
        Court_Case = 1
        Stay_Order = 2
    End Enum

    ''' <summary>
    ''' Stored in SanctionStatus as its number, 1 or 2. The search filter on that column takes a
    ''' separate text list, and the text "-1" means no filter.
    ''' </summary>
    Public Enum enSanctionState
        Sanction = 1
        Dispatch = 2
    End Enum

    ''' <summary>
    ''' The construction-period, ownership, court-case and misc-rejection enums share one pattern:
    ''' Pending 0, Rejected 1, Done 2.
    ''' </summary>
    Public Enum enConstructionPeriod
        ConstructionPeriod_Pending
        ConstructionPeriod_Rejected
        ConstructionPeriod_Done
    End Enum

    Public Enum enOwnershipVerification
        OwnershipVerification_Pending
        OwnershipVerification_Rejected
        OwnershipVerification_Done
    End Enum

    Public Enum enCourtCases
        CourtCases_Pending
        CourtCases_Rejected
        CourtCases_Done
    End Enum


    Public Enum enMiscRejection
        MiscRejection_Pending
        MiscRejection_Rejected
        MiscRejection_Done
    End Enum
    ''' <summary>
    ''' Implicit values: Draft 0, Pending 1, Rejected 2, Approved 3, UnderReview 4, OnHold 5,
    ''' Compliance 6.
    ''' </summary>
    Public Enum enProposalState
        Draft
        Pending
        Rejected
        Approved
        UnderReview
        OnHold
        Compliance
    End Enum
    ''' <summary>
    ''' None 0, Paid 1, UnPaid 2. TaxStatus is written as its number. The search methods filter that
    ''' column with a caller-supplied list such as "1,2" rather than with this type.
    ''' </summary>
    Public Enum enPropertyTax
        None
        Paid
        UnPaid
    End Enum
    ''' <summary>
    ''' All (-1) serves only as a filter sentinel, and GetMessage_Process adds the IsPrintProvided
    ''' condition only for other values. The stored members continue from -1, so PrintOutPending is
    ''' 0 and PrintOutDone is 1.
    ''' </summary>
    Public Enum enPrintingStatus
        All = -1
        PrintOutPending
        PrintOutDone
    End Enum
    ''' <summary>
    ''' Implicit values: NA 0, Auto_Scrtiny 1, Manual 2. ScrutinyMode is written as this number.
    ''' </summary>
    Public Enum enScrutinyMode
        NA
        Auto_Scrtiny
        Manual
    End Enum
    ''' <summary>
    ''' Implicit values: NA 0, Online 1, Offline 2, Both 3. PaymentRecMode is written as this
    ''' number.
    ''' </summary>
    Public Enum enPaymentReceiveMode
        NA
        Online
        Offline
        Both
    End Enum

    ''' <summary>
    ''' Implicit values: NA 0, With_Applicant 1, With_Corporation 2, With_DCRCell 3. They are stored
    ''' in the AppPosition column.
    ''' </summary>
    Public Enum enCurrentlyApplicationHoldwith
        NA
        With_Applicant
        With_Corporation
        With_DCRCell
    End Enum
    ''' <summary>
    ''' NA (-1) means no filter in GetMessage_Process, which adds BPS.IsObjected only for YES (1) or
    ''' NO (0). Add and Update store the same numbers, so a status left at its default zero is
    ''' stored as NO, not NA.
    ''' </summary>
    Public Enum enIsObjected
        NA = -1
        YES = 1
        NO = 0
    End Enum
#End Region

#Region " Class Member Declarations "
    ''' <summary>
    ''' miId receives the identity that AddData returns on insert. miProposalId is the key for every
    ''' load, update and existence check of the row. miMsgId is written only when a row is inserted.
    ''' </summary>
    Private miId, miProposalId, miMsgId As Integer
    ''' <summary>
    ''' Sub-status fields are Short. The Integer-typed properties in front of them narrow with
    ''' CType, so setting a value outside -32768..32767 raises OverflowException instead of storing
    ''' a truncated number.
    ''' </summary>
    Private iDwgStatus As enProposalScrutiny, iDwgSubStatus As Short
    Private iDocStatus, iDocSubStatus As Short
    Private iSiteStatus, iSiteSubStatus As Short
    Private iPaymentStatus, iPaymentSubStatus As Short
    Private iOtherStatus, iOtherSubStatus As Short
    ''' <summary>
    ''' Remark fields go to the database with an N prefix in Add and Update. GetByProcessID and
    ''' GetProcessByMsgId read Remark, DwgRemark, DocRemark and SiteVisitRemark through IsNull, so a
    ''' NULL comes back as an empty string.
    ''' </summary>
    Private sRemark As String
    Private sDwgRemark As String
    Private sDocRemark As String
    Private sSiteVisitRemark As String
    Private iDwgVerifyState As Short
    ''' <summary>
    ''' Date fields hold Date.MinValue until set or loaded. Add and Update pass every one of them
    ''' through clsFunctions.GetQuote, whether or not it was ever set.
    ''' </summary>
    Private mdtDwgScrutinyDate As Date
    Private mdtDocReceiveDate As Date
    Private iSanctionStatus As enSanctionState
    Private msAcknowlegementNo As String
    Private mdtAcknowlegementDate As Date
    Private iConstructionPeriodStatus As Short
    Private iCourtCasesStatus As Short
    Private iOwnershipVerificationStatus As Short
    Private iIsResubmitRequired As Short
    Private iAutoScrutinyStatus As Short
    Private mdtAutoScrutinyDate As Date
    Private msAutoScrutinyRemarks As String
    Private miIsDrawingSigned As Integer
    Private miIsCertificateSigned As Integer
    Private miApprovalAuthority As Integer
    Private mdtScrutinyDoneDate As Date
    Private mdtScrutinyVerifyDate As Date
    Private mdtPrintingDoneDate As Date
    Private msPaymentRemark As String
    Private msConstructionPeriodRemark As String
    Private msCourtCasesRemark As String
    Private iMiscRejectionStatus As Short
    Private iMiscRejectionSubStatus As Short
    Private msMiscRejectionRemark As String
    ''' <summary>
    ''' menTaxStatus and menIsPrintProvided are written as their numbers. For IsPrintProvided, -1
    ''' would be stored if All were assigned.
    ''' </summary>
    Private menTaxStatus As enPropertyTax
    Private menIsPrintProvided As enPrintingStatus
    Private miIsPlotVerified As Short
    Private msPlotVerifyRemark As String
    Private mdtPrintTakenOn, mdtPermanentRejectOn As Date
    Private miOrgRejectionCount As Integer
    Private miIsPermanentReject As Short
    Private miIsVerifyByDCRCell, miIsDWGVerifyByOfficer As Short
    ''' <summary>
    ''' Enum type from clsEnums. It is written as its number, and GetMessage_Process treats
    ''' clsEnums.enRejectionType.No_Rejection as no filter on RejectionType.
    ''' </summary>
    Private menRejectionType As clsEnums.enRejectionType
    Private miIsMoved As Short
    Private msQueueNumber As String
    Private miIsVisitedByMobile As Short
    Private mdtScrutinyReceivedDate As Date
    Private menScrutinyMode As enScrutinyMode
    Private miScrutinySubStatus As Integer
    Private miFinalSignAuthority As Integer
    Private miIsInspectionReq As Short
    Private menPaymentRecMode As enPaymentReceiveMode
    Private mdtLastPaymentRecOn, mdtCorpInitiateDate, mdtAppPositionFrom As Date
    ''' <summary>
    ''' Stored in the AppPosition column. It is set together with mdtAppPositionFrom only by
    ''' callers, as nothing in this class changes one when the other changes.
    ''' </summary>
    Private miAppPosition As enCurrentlyApplicationHoldwith
    Private miTimelimit As Integer
    ''' <summary>
    ''' Defaults to NO (0) on a new instance, because enum fields start at zero and not at NA.
    ''' </summary>
    Private miIsObjected As enIsObjected
    Private miIsWithdrawn As Short
    Private mdtLastNotifyDate As Date
    Private menRejectionMode As clsEnums.enRejectionMode
#End Region

#Region " Properties"
    Public Property ID() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property
    ''' <summary>
    ''' Always returns the Drawing category instead of a stored field, matching the constant Add
    ''' writes into DwgStatus. DocStatus, SiteStatus, PaymentStatus, OtherStatus and
    ''' MiscRejectionStatus follow the same pattern with their own constants.
    ''' </summary>
    Public ReadOnly Property DwgStatus() As enProposalScrutiny
        Get
            Return enProposalScrutiny.Drawing
        End Get
    End Property

    Public Property ProposalID() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property
    Public Property MsgID() As Integer
        Get
            Return miMsgId
        End Get
        Set(ByVal Value As Integer)
            miMsgId = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the Short field as Integer so Ini_Process and callers can pass database integers
    ''' directly. The setter narrows with CType, which throws OverflowException for values above
    ''' 32767 or below -32768.
    ''' </summary>
    Public Property DwgSubStatus() As Integer
        Get
            Return iDwgSubStatus
        End Get
        Set(ByVal Value As Integer)
            iDwgSubStatus = CType(Value, Short)
        End Set
    End Property
    Public ReadOnly Property DocStatus() As enProposalScrutiny
        Get
            Return enProposalScrutiny.Document
        End Get
    End Property
    Public Property DocSubStatus() As Integer
        Get
            Return iDocSubStatus
        End Get
        Set(ByVal Value As Integer)
            iDocSubStatus = CType(Value, Short)
        End Set
    End Property
    Public ReadOnly Property SiteStatus() As enProposalScrutiny
        Get
            Return enProposalScrutiny.SiteVisit
        End Get
    End Property
    Public Property SiteSubStatus() As Integer
        Get
            Return iSiteSubStatus
        End Get
        Set(ByVal Value As Integer)
            iSiteSubStatus = CType(Value, Short)
        End Set
    End Property
    Public ReadOnly Property PaymentStatus() As enProposalScrutiny
        Get
            Return enProposalScrutiny.Payment
        End Get
    End Property
    Public Property PaymentSubStatus() As Integer
        Get
            Return iPaymentSubStatus
        End Get
        Set(ByVal Value As Integer)
            iPaymentSubStatus = CType(Value, Short)
        End Set
    End Property
    Public ReadOnly Property OtherStatus() As enProposalScrutiny
        Get
            Return enProposalScrutiny.Other
        End Get
    End Property
    ''' <summary>
    ''' Fixed at MiscRejection (9), the value Add inserts into MiscRejectionStatus. Neither Add's
    ''' update branch nor Update rewrites that column.
    ''' </summary>
    Public ReadOnly Property MiscRejectionStatus() As enProposalScrutiny
        Get
            Return enProposalScrutiny.MiscRejection
        End Get
    End Property
    Public Property OtherSubStatus() As Integer
        Get
            Return iOtherSubStatus
        End Get
        Set(ByVal Value As Integer)
            iOtherSubStatus = CType(Value, Short)
        End Set
    End Property

    Public Property Remark() As String
        Get
            Return sRemark
        End Get
        Set(ByVal Value As String)
            sRemark = Value
        End Set
    End Property
    Public Property DwgRemark() As String
        Get
            Return sDwgRemark
        End Get
        Set(ByVal Value As String)
            sDwgRemark = Value
        End Set
    End Property
    Public Property DocRemark() As String
        Get
            Return sDocRemark
        End Get
        Set(ByVal Value As String)
            sDocRemark = Value
        End Set
    End Property
    Public Property SiteVisitRemark() As String
        Get
            Return sSiteVisitRemark
        End Get
        Set(ByVal Value As String)
            sSiteVisitRemark = Value
        End Set
    End Property
    ''' <summary>
    ''' The drawing verify state is held as a Short behind an Integer property. The same narrowing
    ''' and overflow rule applies as for the sub-status properties.
    ''' </summary>
    Public Property DwgVerifyState() As Integer
        Get
            Return iDwgVerifyState
        End Get
        Set(ByVal Value As Integer)
            iDwgVerifyState = CType(Value, Short)
        End Set
    End Property
    Public Property DwgScrutinyDate() As Date
        Get
            Return (mdtDwgScrutinyDate)
        End Get
        Set(ByVal Value As Date)
            mdtDwgScrutinyDate = Value
        End Set
    End Property
    Public Property DocReceiveDate() As Date
        Get
            Return (mdtDocReceiveDate)
        End Get
        Set(ByVal Value As Date)
            mdtDocReceiveDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the enSanctionState member directly. Ini_Process assigns the raw database integer,
    ''' which becomes whichever member has that number, including numbers with no member.
    ''' </summary>
    Public Property SanctionStatus() As enSanctionState
        Get
            Return (iSanctionStatus)
        End Get
        Set(ByVal Value As enSanctionState)
            iSanctionStatus = Value
        End Set
    End Property
    Public Property AcknowlegementNo() As String
        Get
            Return (msAcknowlegementNo)
        End Get
        Set(ByVal Value As String)
            msAcknowlegementNo = Value
        End Set
    End Property
    Public Property AcknowlegementDate() As Date
        Get
            Return (mdtAcknowlegementDate)
        End Get
        Set(ByVal Value As Date)
            mdtAcknowlegementDate = Value
        End Set
    End Property
    Public Property ConstructionPeriodStatus() As Integer
        Get
            Return iConstructionPeriodStatus
        End Get
        Set(ByVal Value As Integer)
            iConstructionPeriodStatus = CType(Value, Short)
        End Set
    End Property

    Public Property CourtCasesStatus() As Integer
        Get
            Return iCourtCasesStatus
        End Get
        Set(ByVal Value As Integer)
            iCourtCasesStatus = CType(Value, Short)
        End Set
    End Property

    Public Property OwnershipVerificationStatus() As Integer
        Get
            Return iOwnershipVerificationStatus
        End Get
        Set(ByVal Value As Integer)
            iOwnershipVerificationStatus = CType(Value, Short)
        End Set
    End Property

    ''' <summary>
    ''' Integer in the interface but Short in storage, so a value above 32767 raises
    ''' OverflowException when set.
    ''' </summary>
    Public Property IsResubmitRequired() As Integer
        Get
            Return iIsResubmitRequired
        End Get
        Set(ByVal Value As Integer)
            iIsResubmitRequired = CType(Value, Short)
        End Set
    End Property
    ''' <summary>
    ''' GetAllProposals_AutoScrutiny filters this column with a caller-supplied list of numbers.
    ''' </summary>
    Public Property AutoScrutinyStatus() As Short
        Get
            Return iAutoScrutinyStatus
        End Get
        Set(ByVal Value As Short)
            iAutoScrutinyStatus = Value
        End Set
    End Property
    Public Property AutoScrutinyDate() As Date
        Get
            Return mdtAutoScrutinyDate
        End Get
        Set(ByVal Value As Date)
            mdtAutoScrutinyDate = Value
        End Set
    End Property
    Public Property AutoScrutinyRemarks() As String
        Get
            Return msAutoScrutinyRemarks
        End Get
        Set(ByVal Value As String)
            msAutoScrutinyRemarks = Value
        End Set
    End Property
    Public Property IsDrawingSigned() As Integer
        Get
            Return miIsDrawingSigned
        End Get
        Set(ByVal Value As Integer)
            miIsDrawingSigned = Value
        End Set
    End Property
    Public Property IsCertificateSigned() As Integer
        Get
            Return miIsCertificateSigned
        End Get
        Set(ByVal Value As Integer)
            miIsCertificateSigned = Value
        End Set
    End Property
    Public Property ApprovalAuthority() As Integer
        Get
            Return (miApprovalAuthority)
        End Get
        Set(ByVal Value As Integer)
            miApprovalAuthority = Value
        End Set
    End Property
    Public Property ScrutinyDoneDate() As Date
        Get
            Return mdtScrutinyDoneDate
        End Get
        Set(ByVal Value As Date)
            mdtScrutinyDoneDate = Value
        End Set
    End Property
    Public Property ScrutinyVerifyDate() As Date
        Get
            Return mdtScrutinyVerifyDate
        End Get
        Set(ByVal Value As Date)
            mdtScrutinyVerifyDate = Value
        End Set
    End Property
    Public Property PrintingDoneDate() As Date
        Get
            Return mdtPrintingDoneDate
        End Get
        Set(ByVal Value As Date)
            mdtPrintingDoneDate = Value
        End Set
    End Property
    Public Property PaymentRemark() As String
        Get
            Return (msPaymentRemark)
        End Get
        Set(ByVal Value As String)
            msPaymentRemark = Value
        End Set
    End Property
    Public Property ConstructionPeriodRemark() As String
        Get
            Return (msConstructionPeriodRemark)
        End Get
        Set(ByVal Value As String)
            msConstructionPeriodRemark = Value
        End Set
    End Property
    Public Property CourtCasesRemark() As String
        Get
            Return (msCourtCasesRemark)
        End Get
        Set(ByVal Value As String)
            msCourtCasesRemark = Value
        End Set
    End Property
    Public Property MiscRejectionSubStatus() As Short
        Get
            Return iMiscRejectionSubStatus
        End Get
        Set(ByVal Value As Short)
            iMiscRejectionSubStatus = Value
        End Set
    End Property
    Public Property MiscRejectionRemark() As String
        Get
            Return (msMiscRejectionRemark)
        End Get
        Set(ByVal Value As String)
            msMiscRejectionRemark = Value
        End Set
    End Property
    Public Property TaxStatus() As enPropertyTax
        Get
            Return (menTaxStatus)
        End Get
        Set(ByVal Value As enPropertyTax)
            menTaxStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Assigning All (-1) here stores -1 in IsPrintProvided. All is meant as a filter sentinel, not
    ''' a printing state.
    ''' </summary>
    Public Property IsPrintProvided() As enPrintingStatus
        Get
            Return menIsPrintProvided
        End Get
        Set(ByVal Value As enPrintingStatus)
            menIsPrintProvided = Value
        End Set
    End Property
    Public Property IsPlotVerified() As Short
        Get
            Return miIsPlotVerified
        End Get
        Set(ByVal Value As Short)
            miIsPlotVerified = Value
        End Set
    End Property
    Public Property PlotVerifyRemark() As String
        Get
            Return msPlotVerifyRemark
        End Get
        Set(ByVal Value As String)
            msPlotVerifyRemark = Value
        End Set
    End Property
    Public Property PrintTakenOn() As Date
        Get
            Return mdtPrintTakenOn
        End Get
        Set(ByVal Value As Date)
            mdtPrintTakenOn = Value
        End Set
    End Property
    Public Property PermanentRejectOn() As Date
        Get
            Return mdtPermanentRejectOn
        End Get
        Set(ByVal Value As Date)
            mdtPermanentRejectOn = Value
        End Set
    End Property
    Public Property OrgRejectionCount() As Integer
        Get
            Return miOrgRejectionCount
        End Get
        Set(ByVal Value As Integer)
            miOrgRejectionCount = Value
        End Set
    End Property
    Public Property IsPermanentReject() As Short
        Get
            Return miIsPermanentReject
        End Get
        Set(ByVal Value As Short)
            miIsPermanentReject = Value
        End Set
    End Property
    Public Property IsDWGVerifyByOfficer() As Short
        Get
            Return miIsDWGVerifyByOfficer
        End Get
        Set(ByVal Value As Short)
            miIsDWGVerifyByOfficer = Value
        End Set
    End Property
    Public Property IsVerifyByDCRCell() As Short
        Get
            Return miIsVerifyByDCRCell
        End Get
        Set(ByVal Value As Short)
            miIsVerifyByDCRCell = Value
        End Set
    End Property
    Public Property RejectionType() As clsEnums.enRejectionType
        Get
            Return (menRejectionType)
        End Get
        Set(ByVal Value As clsEnums.enRejectionType)
            menRejectionType = Value
        End Set
    End Property
    Public Property IsMoved() As Short
        Get
            Return miIsMoved
        End Get
        Set(ByVal Value As Short)
            miIsMoved = Value
        End Set
    End Property
    ''' <summary>
    ''' GetAllProposals_AutoScrutiny compares this value by exact equality when a queue number is
    ''' passed to it.
    ''' </summary>
    Public Property QueueNumber() As String
        Get
            Return msQueueNumber
        End Get
        Set(ByVal Value As String)
            msQueueNumber = Value
        End Set
    End Property
    Public Property IsVisitedByMobile() As Short
        Get
            Return miIsVisitedByMobile
        End Get
        Set(ByVal Value As Short)
            miIsVisitedByMobile = Value
        End Set
    End Property
    Public Property ScrutinyReceivedDate() As Date
        Get
            Return mdtScrutinyReceivedDate
        End Get
        Set(ByVal Value As Date)
            mdtScrutinyReceivedDate = Value
        End Set
    End Property
    Public Property ScrutinyMode() As enScrutinyMode
        Get
            Return menScrutinyMode
        End Get
        Set(ByVal Value As enScrutinyMode)
            menScrutinyMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Integer-typed with an Integer field, so unlike the Short-backed sub-status properties it has
    ''' no narrowing step.
    ''' </summary>
    Public Property ScrutinySubStatus() As Integer
        Get
            Return miScrutinySubStatus
        End Get
        Set(ByVal Value As Integer)
            miScrutinySubStatus = Value
        End Set
    End Property
    Public Property FinalSignAuthority() As Integer
        Get
            Return miFinalSignAuthority
        End Get
        Set(ByVal Value As Integer)
            miFinalSignAuthority = Value
        End Set
    End Property
    Public Property IsInspectionReq() As Short
        Get
            Return miIsInspectionReq
        End Get
        Set(ByVal Value As Short)
            miIsInspectionReq = Value
        End Set
    End Property
    Public Property PaymentRecMode() As enPaymentReceiveMode
        Get
            Return menPaymentRecMode
        End Get
        Set(ByVal Value As enPaymentReceiveMode)
            menPaymentRecMode = Value
        End Set
    End Property
    Public Property LastPaymentRecOn() As Date
        Get
            Return mdtLastPaymentRecOn
        End Get
        Set(ByVal Value As Date)
            mdtLastPaymentRecOn = Value
        End Set
    End Property
    Public Property CorpInitiateDate() As Date
        Get
            Return mdtCorpInitiateDate
        End Get
        Set(ByVal Value As Date)
            mdtCorpInitiateDate = Value
        End Set
    End Property
    Public Property AppPositionFrom() As Date
        Get
            Return mdtAppPositionFrom
        End Get
        Set(ByVal Value As Date)
            mdtAppPositionFrom = Value
        End Set
    End Property
    Public Property AppPosition() As enCurrentlyApplicationHoldwith
        Get
            Return miAppPosition
        End Get
        Set(ByVal Value As enCurrentlyApplicationHoldwith)
            miAppPosition = Value
        End Set
    End Property
    Public Property Timelimit() As Integer
        Get
            Return miTimelimit
        End Get
        Set(ByVal Value As Integer)
            miTimelimit = Value
        End Set
    End Property
    ''' <summary>
    ''' A new instance holds NO (0), not NA, because the field starts at zero.
    ''' </summary>
    Public Property IsObjected() As enIsObjected
        Get
            Return miIsObjected
        End Get
        Set(ByVal Value As enIsObjected)
            miIsObjected = Value
        End Set
    End Property
    Public Property LastNotifyDate() As Date
        Get
            Return mdtLastNotifyDate
        End Get
        Set(ByVal Value As Date)
            mdtLastNotifyDate = Value
        End Set
    End Property
    Public Property RejectionMode() As clsEnums.enRejectionMode
        Get
            Return (menRejectionMode)
        End Get
        Set(ByVal Value As clsEnums.enRejectionMode)
            menRejectionMode = Value
        End Set
    End Property
    Public Property IsWithdrawn() As Short
        Get
            Return miIsWithdrawn
        End Get
        Set(ByVal Value As Short)
            miIsWithdrawn = Value
        End Set
    End Property


#End Region
#Region "Class Methods"
    ''' <summary>
    ''' Saves this instance for miProposalId. If a row exists it rewrites every status, remark and
    ''' date column; otherwise it inserts a full row and keeps the new identity in miId. ProposalID
    ''' must be set before the call because it is the only key. An instance filled by GetByProcessID
    ''' can be changed and saved this way. Any failure rolls back, is logged and is rethrown.
    ''' </summary>
    Public Function Add() ' add entry
        ' bTrans receives what BeginTrans reports, but it is set to True just before CommitTrans
        ' and RollBackTrans. Those two calls therefore always receive True.
        Dim bTrans As Boolean, lsSQL As String
        Dim objValues As New DataSet
        Try
            ' The transaction and the existence check below use the DataSource connection. The
            ' UPDATE and INSERT that follow are sent with TCDataSource.
            bTrans = clsDataAccessFunctions.BeginTrans("DataSource")

            ' Existence is decided by ProposalId alone. If several rows share one ProposalId, the
            ' update branch runs and its WHERE clause rewrites all of them.
            lsSQL = "select * from BP_Proposal_Status where ProposalId=" & miProposalId
            objValues = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "DataSource")
            ' Because any existing row sends control to the update branch, calling Add twice for
            ' one proposal leaves a single row rather than two.
            If objValues.Tables(0).Rows.Count > 0 Then
                'update 
                lsSQL = "UPDATE BP_Proposal_Status SET "
                ' Numeric fields are placed into the text unquoted, so each Short prints as its
                ' decimal value, for example DwgSubStatus = 4.
                lsSQL &= " DwgSubStatus = " & iDwgSubStatus & ", " & vbCrLf
                lsSQL &= " DocSubStatus = " & iDocSubStatus & ", " & vbCrLf
                lsSQL &= " SiteSubStatus = " & iSiteSubStatus & ", " & vbCrLf
                lsSQL &= " PaymentSubStatus = " & iPaymentSubStatus & ", " & vbCrLf
                lsSQL &= " OtherSubStatus = " & iOtherSubStatus & ", " & vbCrLf
                ' The N in front of the quoted value marks a Unicode literal in SQL Server, so
                ' remarks in non-Latin scripts keep their characters.
                lsSQL &= " Remark = N" & clsFunctions.GetQuote(sRemark) & ", " & vbCrLf
                lsSQL &= " DwgRemark = N" & clsFunctions.GetQuote(sDwgRemark) & ", " & vbCrLf
                lsSQL &= " DocRemark = N" & clsFunctions.GetQuote(sDocRemark) & ", " & vbCrLf
                lsSQL &= " SiteVisitRemark = N" & clsFunctions.GetQuote(sSiteVisitRemark) & ", " & vbCrLf
                lsSQL &= " DwgVerifyState = " & iDwgVerifyState & ", " & vbCrLf
                ' Dates go through clsFunctions.GetQuote with no N prefix. A date never set still
                ' holds Date.MinValue and is handed over like any other.
                lsSQL &= " DwgScrutinyDate =" & clsFunctions.GetQuote(mdtDwgScrutinyDate) & ", " & vbCrLf
                lsSQL &= " DocReceiveDate =" & clsFunctions.GetQuote(mdtDocReceiveDate) & ", " & vbCrLf
                ' An enum placed in a concatenation is converted to its number, so Sanction is
                ' written as 1 and Dispatch as 2.
                lsSQL &= " SanctionStatus =" & iSanctionStatus & ", " & vbCrLf
                lsSQL &= " AcknowlegementNo=" & clsFunctions.GetQuote(msAcknowlegementNo) & ", " & vbCrLf
                lsSQL &= " ConstructionPeriodStatus=" & iConstructionPeriodStatus & ", " & vbCrLf
                lsSQL &= " CourtCasesStatus=" & iCourtCasesStatus & ", " & vbCrLf
                lsSQL &= " OwnershipVerificationStatus=" & iOwnershipVerificationStatus & ", " & vbCrLf
                lsSQL &= " IsResubmitRequired=" & iIsResubmitRequired & ", " & vbCrLf
                lsSQL &= " AutoScrutinyStatus=" & iAutoScrutinyStatus & ", " & vbCrLf
                lsSQL &= " AutoScrutinyDate=" & clsFunctions.GetQuote(mdtAutoScrutinyDate) & ", " & vbCrLf
                lsSQL &= " AutoScrutinyRemarks=N" & clsFunctions.GetQuote(msAutoScrutinyRemarks) & ", " & vbCrLf
                lsSQL &= " IsDrawingSigned=" & miIsDrawingSigned & ", " & vbCrLf
                lsSQL &= " IsCertificateSigned=" & miIsCertificateSigned & ", " & vbCrLf
                lsSQL &= " AcknowlegementDate=" & clsFunctions.GetQuote(mdtAcknowlegementDate) & ", " & vbCrLf
                lsSQL &= " ScrutinyDoneDate=" & clsFunctions.GetQuote(mdtScrutinyDoneDate) & ", " & vbCrLf
                lsSQL &= " ScrutinyVerifyDate=" & clsFunctions.GetQuote(mdtScrutinyVerifyDate) & ", " & vbCrLf
                lsSQL &= " PrintingDoneDate=" & clsFunctions.GetQuote(mdtPrintingDoneDate) & ", " & vbCrLf
                ' Property reads and field reads are mixed in this list. ApprovalAuthority returns
                ' miApprovalAuthority unchanged, so both forms produce the same text.
                lsSQL &= " ApprovalAuthority=" & ApprovalAuthority & ", " & vbCrLf
                lsSQL &= " PaymentRemark=N" & clsFunctions.GetQuote(msPaymentRemark) & ", " & vbCrLf
                lsSQL &= " ConstructionPeriodRemark=N" & clsFunctions.GetQuote(msConstructionPeriodRemark) & ", " & vbCrLf
                lsSQL &= " CourtCasesRemark=N" & clsFunctions.GetQuote(msCourtCasesRemark) & ", " & vbCrLf
                lsSQL &= " MiscRejectionSubStatus=" & iMiscRejectionSubStatus & ", " & vbCrLf
                lsSQL &= " TaxStatus=" & menTaxStatus & ", " & vbCrLf
                lsSQL &= " IsPrintProvided=" & menIsPrintProvided & ", " & vbCrLf
                lsSQL &= " IsPlotVerified=" & miIsPlotVerified & ", " & vbCrLf
                lsSQL &= " PlotVerifyRemark=N" & clsFunctions.GetQuote(msPlotVerifyRemark) & ", " & vbCrLf
                lsSQL &= " PrintTakenOn=" & clsFunctions.GetQuote(mdtPrintTakenOn) & ", " & vbCrLf
                lsSQL &= " PermanentRejectOn=" & clsFunctions.GetQuote(mdtPermanentRejectOn) & ", " & vbCrLf
                lsSQL &= " OrgRejectionCount=" & miOrgRejectionCount & ", " & vbCrLf
                lsSQL &= " IsPermanentReject=" & miIsPermanentReject & ", " & vbCrLf
                lsSQL &= " IsVerifyByDCRCell=" & miIsVerifyByDCRCell & ", " & vbCrLf
                lsSQL &= " IsDWGVerifyByOfficer=" & miIsDWGVerifyByOfficer & ", " & vbCrLf
                lsSQL &= " RejectionType=" & menRejectionType & ", " & vbCrLf
                lsSQL &= " IsMoved=" & miIsMoved & ", " & vbCrLf
                lsSQL &= " QueueNumber=" & clsFunctions.GetQuote(msQueueNumber) & ", " & vbCrLf
                lsSQL &= " IsVisitedByMobile=" & miIsVisitedByMobile & ", " & vbCrLf
                lsSQL &= " ScrutinyReceivedDate=" & clsFunctions.GetQuote(mdtScrutinyReceivedDate) & ", " & vbCrLf
                lsSQL &= " MiscRejectionRemark=" & clsFunctions.GetQuote(MiscRejectionRemark) & ", " & vbCrLf
                lsSQL &= " ScrutinyMode=" & Me.ScrutinyMode & ", " & vbCrLf
                lsSQL &= " FinalSignAuthority=" & FinalSignAuthority & ", " & vbCrLf
                lsSQL &= " IsInspectionReq=" & IsInspectionReq & ", " & vbCrLf
                lsSQL &= " LastPaymentRecOn=" & clsFunctions.GetQuote(LastPaymentRecOn) & ", " & vbCrLf
                lsSQL &= " CorpInitiateDate =" & clsFunctions.GetQuote(CorpInitiateDate) & ", " & vbCrLf
                lsSQL &= " AppPositionFrom=" & clsFunctions.GetQuote(AppPositionFrom) & ", " & vbCrLf
                lsSQL &= " AppPosition=" & Me.AppPosition & ", " & vbCrLf
                lsSQL &= " Timelimit=" & Timelimit & ", " & vbCrLf
                ' For an enum whose underlying type is Integer, GetHashCode returns the member's
                ' own value. PaymentRecMode therefore writes 0 to 3, and IsObjected writes -1, 0
                ' or 1.
                lsSQL &= " PaymentRecMode=" & PaymentRecMode.GetHashCode & ", " & vbCrLf
                lsSQL &= " IsObjected=" & miIsObjected.GetHashCode & ", " & vbCrLf
                lsSQL &= " IsWithdrawn=" & IsWithdrawn & ", " & vbCrLf
                lsSQL &= " LastNotifyDate=" & clsFunctions.GetQuote(LastNotifyDate) & ", " & vbCrLf
                lsSQL &= " RejectionMode=" & RejectionMode.GetHashCode & ", " & vbCrLf

                ' ScrutinySubStatus ends the SET list without a trailing comma. A column added
                ' after it needs a comma added on this line.
                lsSQL &= " ScrutinySubStatus=" & Me.ScrutinySubStatus
                ' MsgID and the fixed category columns are not in this SET list, so they keep the
                ' values stored when the row was inserted.
                lsSQL &= " WHERE ProposalID = " & miProposalId
                clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
            Else
                'insert
                lsSQL = "INSERT INTO BP_Proposal_Status (ProposalID, MsgID, DwgStatus, DwgSubStatus, DocStatus, DocSubStatus, SiteStatus, SiteSubStatus, "
                lsSQL &= " PaymentStatus, PaymentSubStatus, OtherStatus, OtherSubStatus,Remark, DwgRemark, DocRemark, SiteVisitRemark, "
                lsSQL &= "DwgVerifyState, DwgScrutinyDate,DocReceiveDate,SanctionStatus, AcknowlegementNo, AcknowlegementDate,"
                lsSQL &= "ConstructionPeriodStatus,CourtCasesStatus,OwnershipVerificationStatus, IsResubmitRequired,AutoScrutinyStatus, AutoScrutinyDate, "
                lsSQL &= "AutoScrutinyRemarks, IsDrawingSigned,IsCertificateSigned,ApprovalAuthority,ScrutinyDoneDate,ScrutinyVerifyDate,PrintingDoneDate, "
                lsSQL &= "PaymentRemark, ConstructionPeriodRemark,CourtCasesRemark,MiscRejectionStatus,MiscRejectionSubStatus,MiscRejectionRemark, "
                lsSQL &= " TaxStatus, IsPrintProvided,IsPlotVerified,  PlotVerifyRemark,PrintTakenOn, PermanentRejectOn, OrgRejectionCount, IsPermanentReject,"
                lsSQL &= " IsVerifyByDCRCell, IsDWGVerifyByOfficer, RejectionType, IsMoved, QueueNumber, IsVisitedByMobile,ScrutinyReceivedDate,ScrutinyMode,ScrutinySubStatus, "
                lsSQL &= "FinalSignAuthority,  IsInspectionReq, LastPaymentRecOn, PaymentRecMode, CorpInitiateDate , AppPositionFrom, AppPosition , Timelimit,IsObjected,IsWithdrawn,LastNotifyDate,RejectionMode "
                lsSQL &= ")" & vbCrLf & "VALUES("
                lsSQL &= miProposalId & ","
                lsSQL &= miMsgId & ","
                ' Category columns receive enProposalScrutiny constants, not instance fields:
                ' Drawing 1, Document 2, SiteVisit 3, Payment 4, Other 5, and MiscRejection 9
                ' further down. The IN filters on DwgStatus, DocStatus and the other category
                ' columns in the search methods match these constants.
                lsSQL &= enProposalScrutiny.Drawing & ","
                lsSQL &= iDwgSubStatus & ","
                lsSQL &= enProposalScrutiny.Document & ","
                lsSQL &= iDocSubStatus & ","
                lsSQL &= enProposalScrutiny.SiteVisit & ","
                lsSQL &= iSiteSubStatus & " ,"
                lsSQL &= enProposalScrutiny.Payment & ", "
                lsSQL &= iPaymentSubStatus & ","
                lsSQL &= enProposalScrutiny.Other & ","
                ' Each value ending in ",N" attaches the N to the next quoted value, so the
                ' following remark becomes a Unicode literal. Moving a remark line without its
                ' preceding N changes that.
                lsSQL &= iOtherSubStatus & ",N"
                lsSQL &= clsFunctions.GetQuote(sRemark) & " ,N"
                lsSQL &= clsFunctions.GetQuote(sDwgRemark) & ", N"
                lsSQL &= clsFunctions.GetQuote(sDocRemark) & ",N"
                lsSQL &= clsFunctions.GetQuote(sSiteVisitRemark) & ","
                lsSQL &= iDwgVerifyState & ","
                lsSQL &= clsFunctions.GetQuote(mdtDwgScrutinyDate) & ","
                lsSQL &= clsFunctions.GetQuote(mdtDocReceiveDate) & ","
                lsSQL &= iSanctionStatus & ", "
                lsSQL &= clsFunctions.GetQuote(msAcknowlegementNo) & ","
                lsSQL &= clsFunctions.GetQuote(mdtAcknowlegementDate) & ","

                lsSQL &= iConstructionPeriodStatus & ", "
                lsSQL &= iCourtCasesStatus & ","
                lsSQL &= iOwnershipVerificationStatus & ","
                lsSQL &= iIsResubmitRequired & ","

                lsSQL &= iAutoScrutinyStatus & ", "
                lsSQL &= clsFunctions.GetQuote(mdtAutoScrutinyDate) & ",N"
                lsSQL &= clsFunctions.GetQuote(msAutoScrutinyRemarks) & ","
                lsSQL &= miIsDrawingSigned & ","

                lsSQL &= miIsCertificateSigned & ","
                lsSQL &= miApprovalAuthority & ","
                lsSQL &= clsFunctions.GetQuote(mdtScrutinyDoneDate) & ", "
                lsSQL &= clsFunctions.GetQuote(mdtScrutinyVerifyDate) & ","

                lsSQL &= clsFunctions.GetQuote(mdtPrintingDoneDate) & ",N"
                lsSQL &= clsFunctions.GetQuote(msPaymentRemark) & ", N"
                lsSQL &= clsFunctions.GetQuote(msConstructionPeriodRemark) & ",N"
                lsSQL &= clsFunctions.GetQuote(msCourtCasesRemark) & ","
                ' MiscRejectionStatus receives the constant 9, like the other category columns.
                lsSQL &= enProposalScrutiny.MiscRejection & ", "
                lsSQL &= iMiscRejectionSubStatus & ",N"
                lsSQL &= clsFunctions.GetQuote(msMiscRejectionRemark) & ","


                lsSQL &= menTaxStatus & ", "
                lsSQL &= menIsPrintProvided & ","
                lsSQL &= miIsPlotVerified & ",N"
                lsSQL &= clsFunctions.GetQuote(msPlotVerifyRemark) & ","


                lsSQL &= clsFunctions.GetQuote(mdtPrintTakenOn) & ", "
                lsSQL &= clsFunctions.GetQuote(mdtPermanentRejectOn) & ","
                lsSQL &= miOrgRejectionCount & ","
                lsSQL &= miIsPermanentReject & ","
                lsSQL &= miIsVerifyByDCRCell & ","
                lsSQL &= miIsDWGVerifyByOfficer & ","

                lsSQL &= menRejectionType & ","
                lsSQL &= miIsMoved & ","
                lsSQL &= clsFunctions.GetQuote(msQueueNumber) & ","
                lsSQL &= miIsVisitedByMobile & ","
                lsSQL &= clsFunctions.GetQuote(mdtScrutinyReceivedDate) & ","
                ' ScrutinyMode and ScrutinySubStatus share one line. Their order matches
                ' ScrutinyMode,ScrutinySubStatus in the column list, and the values from
                ' FinalSignAuthority through RejectionMode follow the column list in the same
                ' order.
                lsSQL &= Me.ScrutinyMode.GetHashCode & "," & Me.ScrutinySubStatus & ","
                lsSQL &= Me.FinalSignAuthority & ","
                lsSQL &= Me.IsInspectionReq & ","
                lsSQL &= clsFunctions.GetQuote(Me.LastPaymentRecOn) & ","
                lsSQL &= Me.PaymentRecMode.GetHashCode & ","
                lsSQL &= clsFunctions.GetQuote(Me.CorpInitiateDate) & ","
                lsSQL &= clsFunctions.GetQuote(Me.AppPositionFrom) & ","
                lsSQL &= Me.AppPosition.GetHashCode & ","
                lsSQL &= Me.Timelimit & ","
                lsSQL &= Me.IsObjected.GetHashCode & ","
                lsSQL &= Me.IsWithdrawn & ","
                lsSQL &= clsFunctions.GetQuote(Me.LastNotifyDate) & ","
                lsSQL &= Me.RejectionMode.GetHashCode & ")"
                ' AddData receives the table name along with the INSERT and returns the new row's
                ' ID, which becomes miId. The update branch leaves miId as it was.
                miId = clsDataAccessFunctions.AddData(lsSQL, "BP_Proposal_Status", "TCDataSource")
            End If

            ' Reached only when the update or insert returned without throwing. The commit then
            ' applies on the DataSource connection.
            bTrans = True
            clsDataAccessFunctions.CommitTrans(bTrans, "DataSource")
        Catch ex As Exception
            bTrans = True
            clsDataAccessFunctions.RollBackTrans(bTrans, "DataSource")

            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_Proposal_Status", "Add", ex.Message)
            ' A bare Throw rethrows the same exception with its stack after the rollback and the
            ' log entry, so callers see the original failure.
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the status row for miProposalId with no existence check and no transaction. If no
    ''' row has that ProposalID, the statement matches nothing. It writes the same columns as Add's
    ''' update branch in a different order, and leaves MsgID and the fixed category columns as
    ''' stored. Errors are logged with the method name and then rethrown.
    ''' </summary>
    Public Function Update()
        Dim lsSQL As String
        Try

            lsSQL = "UPDATE BP_Proposal_Status SET "
            lsSQL = lsSQL + " DwgSubStatus = " & iDwgSubStatus & "," & vbCrLf
            lsSQL &= " DocSubStatus = " & iDocSubStatus & "," & vbCrLf
            lsSQL &= " SiteSubStatus = " & iSiteSubStatus & "," & vbCrLf
            lsSQL &= " PaymentSubStatus = " & iPaymentSubStatus & "," & vbCrLf
            lsSQL &= " OtherSubStatus = " & iOtherSubStatus & "," & vbCrLf
            lsSQL &= " Remark = N" & clsFunctions.GetQuote(sRemark) & "," & vbCrLf
            lsSQL &= " DwgRemark = N" & clsFunctions.GetQuote(sDwgRemark) & "," & vbCrLf
            lsSQL &= " DocRemark = N" & clsFunctions.GetQuote(sDocRemark) & "," & vbCrLf
            lsSQL &= " SiteVisitRemark = N" & clsFunctions.GetQuote(sSiteVisitRemark) & "," & vbCrLf
            lsSQL &= " DwgVerifyState = " & iDwgVerifyState & "," & vbCrLf
            lsSQL &= " DwgScrutinyDate =" & clsFunctions.GetQuote(mdtDwgScrutinyDate) & "," & vbCrLf
            lsSQL &= " DocReceiveDate =" & clsFunctions.GetQuote(mdtDocReceiveDate) & "," & vbCrLf
            lsSQL &= " SanctionStatus =" & iSanctionStatus & "," & vbCrLf
            lsSQL &= " AcknowlegementNo =" & clsFunctions.GetQuote(msAcknowlegementNo) & "," & vbCrLf
            lsSQL &= " AcknowlegementDate =" & clsFunctions.GetQuote(mdtAcknowlegementDate) & "," & vbCrLf
            lsSQL &= " ConstructionPeriodStatus =" & iConstructionPeriodStatus & "," & vbCrLf
            lsSQL &= " CourtCasesStatus =" & iCourtCasesStatus & "," & vbCrLf
            lsSQL &= " IsResubmitRequired =" & iIsResubmitRequired & "," & vbCrLf
            lsSQL &= " AutoScrutinyStatus =" & iAutoScrutinyStatus & "," & vbCrLf
            lsSQL &= " AutoScrutinyDate =" & clsFunctions.GetQuote(mdtAutoScrutinyDate) & "," & vbCrLf
            lsSQL &= " AutoScrutinyRemarks =N" & clsFunctions.GetQuote(msAutoScrutinyRemarks) & "," & vbCrLf
            lsSQL &= " IsDrawingSigned=" & miIsDrawingSigned & "," & vbCrLf
            lsSQL &= " IsCertificateSigned=" & miIsCertificateSigned & "," & vbCrLf
            ' Reads the field directly. Add reads the ApprovalAuthority property for the same
            ' column, and both give the same value.
            lsSQL &= " ApprovalAuthority=" & (miApprovalAuthority) & "," & vbCrLf
            lsSQL &= " ScrutinyDoneDate=" & clsFunctions.GetQuote(mdtScrutinyDoneDate) & "," & vbCrLf
            lsSQL &= " ScrutinyVerifyDate=" & clsFunctions.GetQuote(mdtScrutinyVerifyDate) & "," & vbCrLf
            lsSQL &= " PrintingDoneDate=" & clsFunctions.GetQuote(mdtPrintingDoneDate) & "," & vbCrLf
            lsSQL &= " OwnershipVerificationStatus=" & iOwnershipVerificationStatus & "," & vbCrLf
            lsSQL &= " PaymentRemark =N" & clsFunctions.GetQuote(msPaymentRemark) & "," & vbCrLf
            lsSQL &= " ConstructionPeriodRemark=N" & clsFunctions.GetQuote(msConstructionPeriodRemark) & "," & vbCrLf
            lsSQL &= " CourtCasesRemark=N" & clsFunctions.GetQuote(msCourtCasesRemark) & "," & vbCrLf
            lsSQL &= " MiscRejectionSubStatus =" & iMiscRejectionSubStatus & "," & vbCrLf
            lsSQL &= " TaxStatus =" & menTaxStatus & "," & vbCrLf
            lsSQL &= " IsPrintProvided =" & menIsPrintProvided & "," & vbCrLf
            lsSQL &= " MiscRejectionRemark =N" & clsFunctions.GetQuote(msMiscRejectionRemark) & "," & vbCrLf
            lsSQL &= " PlotVerifyRemark=N" & clsFunctions.GetQuote(msPlotVerifyRemark) & "," & vbCrLf
            lsSQL &= " PrintTakenOn=" & clsFunctions.GetQuote(mdtPrintTakenOn) & "," & vbCrLf
            lsSQL &= " PermanentRejectOn=" & clsFunctions.GetQuote(mdtPermanentRejectOn) & "," & vbCrLf
            lsSQL &= " OrgRejectionCount=" & miOrgRejectionCount & "," & vbCrLf
            lsSQL &= " IsPermanentReject=" & miIsPermanentReject & "," & vbCrLf
            lsSQL &= " IsVerifyByDCRCell=" & miIsVerifyByDCRCell & "," & vbCrLf
            lsSQL &= " IsDWGVerifyByOfficer=" & miIsDWGVerifyByOfficer & "," & vbCrLf
            lsSQL &= " RejectionType=" & menRejectionType & "," & vbCrLf
            lsSQL &= " IsMoved=" & miIsMoved & "," & vbCrLf
            lsSQL &= " QueueNumber=" & clsFunctions.GetQuote(msQueueNumber) & "," & vbCrLf
            lsSQL &= " IsVisitedByMobile=" & miIsVisitedByMobile & "," & vbCrLf
            lsSQL &= " ScrutinyReceivedDate=" & clsFunctions.GetQuote(mdtScrutinyReceivedDate) & "," & vbCrLf
            lsSQL &= " IsPlotVerified  =" & miIsPlotVerified & "," & vbCrLf
            lsSQL &= " ScrutinyMode=" & Me.ScrutinyMode.GetHashCode() & "," & vbCrLf
            lsSQL &= " FinalSignAuthority=" & Me.FinalSignAuthority & "," & vbCrLf
            lsSQL &= " IsInspectionReq=" & IsInspectionReq & "," & vbCrLf
            lsSQL &= " LastPaymentRecOn=" & clsFunctions.GetQuote(LastPaymentRecOn) & "," & vbCrLf
            lsSQL &= " PaymentRecMode=" & PaymentRecMode.GetHashCode & "," & vbCrLf
            lsSQL &= " CorpInitiateDate =" & clsFunctions.GetQuote(Me.CorpInitiateDate) & "," & vbCrLf
            lsSQL &= " AppPositionFrom=" & clsFunctions.GetQuote(Me.AppPositionFrom) & "," & vbCrLf
            lsSQL &= " AppPosition=" & Me.AppPosition.GetHashCode & "," & vbCrLf
            lsSQL &= " Timelimit=" & Me.Timelimit & "," & vbCrLf
            lsSQL &= " IsObjected=" & Me.IsObjected.GetHashCode & "," & vbCrLf
            lsSQL &= " IsWithdrawn=" & Me.IsWithdrawn & "," & vbCrLf
            lsSQL &= " LastNotifyDate=" & clsFunctions.GetQuote(Me.LastNotifyDate) & "," & vbCrLf
            lsSQL &= " RejectionMode=" & Me.RejectionMode.GetHashCode & "," & vbCrLf
            ' Last entry in the SET list, without a trailing comma. A new column goes before it or
            ' needs a comma added here.
            lsSQL &= " ScrutinySubStatus=" & Me.ScrutinySubStatus
            lsSQL &= " WHERE ProposalID = " & miProposalId
            ' Sent with TCDataSource, the same connection Add's writes use.
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)

        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_Proposal_Status", "Update", ex.Message)
            Throw ex
        Finally
        End Try
    End Function
#End Region
#Region " Private Methods"
    ''' <summary>
    ''' Copies one stored row into the instance through the property setters, so their Short
    ''' narrowing and enum conversions apply. Every column named here must be in the row, which is
    ''' why both loaders select exactly this list. A missing column raises ArgumentException. A NULL
    ''' in a column without an IsNull guard raises an InvalidCastException, leaving the earlier
    ''' fields set and the later ones unchanged.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        ' ID is set first. If a later column fails to convert, ID and ProposalID already reflect
        ' the new row while the remaining fields still hold older values.
        ID = pyDataRow.Item("ID")
        ProposalID = pyDataRow.Item("ProposalID")
        MsgID = pyDataRow.Item("MsgID")
        DwgSubStatus = pyDataRow.Item("DwgSubStatus")
        DocSubStatus = pyDataRow.Item("DocSubStatus")
        SiteSubStatus = pyDataRow.Item("SiteSubStatus")
        PaymentSubStatus = pyDataRow.Item("PaymentSubStatus")
        OtherSubStatus = pyDataRow.Item("OtherSubStatus")
        ' Remark, DwgRemark, DocRemark and SiteVisitRemark arrive as '' rather than NULL because
        ' both loaders wrap them in IsNull. Other text columns, such as AutoScrutinyRemarks, have
        ' no such guard.
        Remark = pyDataRow.Item("Remark")
        DwgRemark = pyDataRow.Item("DwgRemark")
        DocRemark = pyDataRow.Item("DocRemark")
        SiteVisitRemark = pyDataRow.Item("SiteVisitRemark")
        DwgVerifyState = pyDataRow.Item("DwgVerifyState")
        DwgScrutinyDate = pyDataRow.Item("DwgScrutinyDate")
        DocReceiveDate = pyDataRow.Item("DocReceiveDate")
        ' The stored integer becomes the enSanctionState member with that number. A number with no
        ' member, such as 0, is still accepted.
        SanctionStatus = pyDataRow.Item("SanctionStatus")
        AcknowlegementNo = pyDataRow.Item("AcknowlegementNo")
        AcknowlegementDate = pyDataRow.Item("AcknowlegementDate")
        ConstructionPeriodStatus = pyDataRow.Item("ConstructionPeriodStatus")
        CourtCasesStatus = pyDataRow.Item("CourtCasesStatus")
        OwnershipVerificationStatus = pyDataRow.Item("OwnershipVerificationStatus")
        IsResubmitRequired = pyDataRow.Item("IsResubmitRequired")
        AutoScrutinyStatus = pyDataRow.Item("AutoScrutinyStatus")
        AutoScrutinyDate = pyDataRow.Item("AutoScrutinyDate")
        AutoScrutinyRemarks = pyDataRow.Item("AutoScrutinyRemarks")
        IsDrawingSigned = pyDataRow.Item("IsDrawingSigned")
        IsCertificateSigned = pyDataRow.Item("IsCertificateSigned")
        ApprovalAuthority = pyDataRow.Item("ApprovalAuthority")
        ScrutinyDoneDate = pyDataRow.Item("ScrutinyDoneDate")
        ScrutinyVerifyDate = pyDataRow.Item("ScrutinyVerifyDate")
        PrintingDoneDate = pyDataRow.Item("PrintingDoneDate")
        PaymentRemark = pyDataRow.Item("PaymentRemark")
        ConstructionPeriodRemark = pyDataRow.Item("ConstructionPeriodRemark")
        CourtCasesRemark = pyDataRow.Item("CourtCasesRemark")
        MiscRejectionSubStatus = pyDataRow.Item("MiscRejectionSubStatus")
        MiscRejectionRemark = pyDataRow.Item("MiscRejectionRemark")
        TaxStatus = pyDataRow.Item("TaxStatus")
        IsPrintProvided = pyDataRow.Item("IsPrintProvided")
        IsPlotVerified = pyDataRow.Item("IsPlotVerified")
        PlotVerifyRemark = pyDataRow.Item("PlotVerifyRemark")
        PrintTakenOn = pyDataRow.Item("PrintTakenOn")
        OrgRejectionCount = pyDataRow.Item("OrgRejectionCount")
        IsPermanentReject = pyDataRow.Item("IsPermanentReject")
        PermanentRejectOn = pyDataRow.Item("PermanentRejectOn")
        IsVerifyByDCRCell = pyDataRow.Item("IsVerifyByDCRCell")
        IsDWGVerifyByOfficer = pyDataRow.Item("IsDWGVerifyByOfficer")
        RejectionType = pyDataRow.Item("RejectionType")
        IsMoved = pyDataRow.Item("IsMoved")
        QueueNumber = pyDataRow.Item("QueueNumber")
        IsVisitedByMobile = pyDataRow.Item("IsVisitedByMobile")
        ScrutinyReceivedDate = pyDataRow.Item("ScrutinyReceivedDate")
        ' ScrutinyMode, PaymentRecMode, AppPosition, IsObjected, TaxStatus, IsPrintProvided and
        ' the clsEnums types receive raw database integers. Each becomes whatever value carries
        ' that number, including numbers with no named member.
        ScrutinyMode = pyDataRow.Item("ScrutinyMode")
        ScrutinySubStatus = pyDataRow.Item("ScrutinySubStatus")
        FinalSignAuthority = pyDataRow.Item("FinalSignAuthority")
        IsInspectionReq = pyDataRow.Item("IsInspectionReq")
        LastPaymentRecOn = pyDataRow.Item("LastPaymentRecOn")
        PaymentRecMode = pyDataRow.Item("PaymentRecMode")
        CorpInitiateDate = pyDataRow.Item("CorpInitiateDate")
        AppPositionFrom = pyDataRow.Item("AppPositionFrom")
        AppPosition = pyDataRow.Item("AppPosition")
        Timelimit = pyDataRow.Item("Timelimit")
        IsObjected = pyDataRow.Item("IsObjected")
        IsWithdrawn = pyDataRow.Item("IsWithdrawn")
        LastNotifyDate = pyDataRow.Item("LastNotifyDate")
        RejectionMode = pyDataRow.Item("RejectionMode")
    End Sub

    ' Doubles single quotes so a value can be placed inside a quoted SQL literal
    Private Shared Function EscapeSqlText(ByVal psValue As String) As String
        ' Nothing is returned as Nothing, not as an empty string.
        If psValue Is Nothing Then Return psValue
        ' Example: a'b becomes a''b, which SQL Server reads back as a'b inside a quoted literal.
        ' Wildcards such as % and _ are left as they are, so they still act as wildcards inside
        ' LIKE patterns.
        Return psValue.Replace("'", "''")
    End Function
#End Region


#Region " Public Methods"
    ''' <summary>
    ''' Loads the status row for one proposal into this instance. With no matching row the fields
    ''' keep their previous values, so a reused instance can still hold another proposal's data. On
    ''' a fresh instance, an ID still at 0 afterwards shows nothing was found. Errors are logged and
    ''' not rethrown.
    ''' </summary>
    Public Function GetByProcessID(ByVal iProposalID As Integer, Optional ByVal psDataSource As String = "TCDataSource")
        Dim lsSQL As String, objValues As DataSet
        Try

            ' This column list must match the names Ini_Process reads, one for one. Adding a field
            ' means adding it here, in GetProcessByMsgId's list and in Ini_Process.
            lsSQL = "SELECT ID, ProposalID, MsgID, DwgSubStatus, DocSubStatus, SiteSubStatus, PaymentSubStatus, OtherSubStatus, "
            ' IsNull appears only on the four remark columns, turning their NULLs into '' before
            ' Ini_Process assigns them to String properties.
            lsSQL &= "IsNull(Remark,'') as Remark , IsNull(DwgRemark,'') as DwgRemark , IsNull(DocRemark,'') as DocRemark , IsNull(SiteVisitRemark,'') as SiteVisitRemark, DwgVerifyState, DwgScrutinyDate, DocReceiveDate,SanctionStatus,  AcknowlegementNo,AcknowlegementDate,ConstructionPeriodStatus,CourtCasesStatus,OwnershipVerificationStatus, IsResubmitRequired,AutoScrutinyStatus, AutoScrutinyDate, AutoScrutinyRemarks, IsDrawingSigned, IsCertificateSigned, ApprovalAuthority, ScrutinyDoneDate,ScrutinyVerifyDate,PrintingDoneDate,PaymentRemark,ConstructionPeriodRemark,CourtCasesRemark, MiscRejectionSubStatus,MiscRejectionRemark, TaxStatus, IsPrintProvided,IsPlotVerified, PlotVerifyRemark, PrintTakenOn, PermanentRejectOn, OrgRejectionCount, IsPermanentReject, IsVerifyByDCRCell, IsDWGVerifyByOfficer, RejectionType, IsMoved, QueueNumber, IsVisitedByMobile,ScrutinyReceivedDate,ScrutinyMode,ScrutinySubStatus, FinalSignAuthority,  IsInspectionReq , LastPaymentRecOn, PaymentRecMode, CorpInitiateDate , AppPositionFrom, AppPosition , Timelimit,IsObjected,IsWithdrawn,LastNotifyDate,RejectionMode "
            lsSQL = lsSQL + " From BP_Proposal_Status where ProposalID = " & iProposalID
            ' psDataSource defaults to TCDataSource, the same connection Add and Update write
            ' through, so a row just saved can be read back.
            objValues = clsDataAccessFunctions.GetData(lsSQL, "", , psDataSource)
            If objValues.Tables(0).Rows.Count > 0 Then
                ' Only the first returned row is loaded. If several rows share the ProposalID,
                ' which one that is depends on the database's row order.
                Ini_Process(objValues.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_Proposal_Status", "GetByProcessID", ex.Message)
        Finally
            objValues = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Performs the same load as GetByProcessID, but keyed on MsgID and run through GetData's
    ''' default connection because no data source name is passed. With no matching row the instance
    ''' is unchanged. Errors are logged and not rethrown.
    ''' </summary>
    Public Function GetProcessByMsgId(ByVal iMsgID As Integer)
        Dim lsSQL As String, objValues As DataSet
        Try

            lsSQL = "SELECT ID, ProposalID, MsgID, DwgSubStatus, DocSubStatus, SiteSubStatus, PaymentSubStatus, OtherSubStatus, "
            lsSQL &= "IsNull(Remark,'') as Remark , IsNull(DwgRemark,'') as DwgRemark , IsNull(DocRemark,'') as DocRemark , IsNull(SiteVisitRemark,'') as SiteVisitRemark, DwgVerifyState, DwgScrutinyDate, DocReceiveDate,SanctionStatus,  AcknowlegementNo,AcknowlegementDate,ConstructionPeriodStatus,CourtCasesStatus,OwnershipVerificationStatus, IsResubmitRequired,AutoScrutinyStatus, AutoScrutinyDate, AutoScrutinyRemarks, IsDrawingSigned, IsCertificateSigned, ApprovalAuthority, ScrutinyDoneDate,ScrutinyVerifyDate,PrintingDoneDate,PaymentRemark,ConstructionPeriodRemark,CourtCasesRemark, MiscRejectionSubStatus,MiscRejectionRemark, TaxStatus, IsPrintProvided,IsPlotVerified, PlotVerifyRemark, PrintTakenOn, PermanentRejectOn, OrgRejectionCount, IsPermanentReject, IsVerifyByDCRCell, IsDWGVerifyByOfficer, RejectionType, IsMoved, QueueNumber, IsVisitedByMobile,ScrutinyReceivedDate,ScrutinyMode,ScrutinySubStatus, FinalSignAuthority,  IsInspectionReq , LastPaymentRecOn, PaymentRecMode, CorpInitiateDate , AppPositionFrom, AppPosition , Timelimit,IsObjected,IsWithdrawn,LastNotifyDate,RejectionMode "
            lsSQL = lsSQL + " From BP_Proposal_Status where MsgID = " & iMsgID
            objValues = clsDataAccessFunctions.GetData(lsSQL)
            ' The first row wins when several status rows share the MsgID.
            If objValues.Tables(0).Rows.Count > 0 Then
                Ini_Process(objValues.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_Proposal_Status", "GetProcessByMsgId", ex.Message)
        Finally
            objValues = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a listing of proposal messages joined to their document, flow, flow target,
    ''' proposal, status, token, sanction and location rows, narrowed by the optional filters the
    ''' caller sets. Each filter has an off value: -1 for ids, "" for lists and patterns, #1/1/1900#
    ''' for dates, "ALL" for case track, "-1" for sanction status, and None, All or NA for the
    ''' enums. List arguments such as psState are inserted between IN ( and ) as given, for example
    ''' "1,2,3".
    ''' </summary>
    Public Shared Function GetMessage_Process( _
                              Optional ByVal piMsgTypId As Integer = -1, _
                              Optional ByVal piMsgSubTypId As Integer = -1, _
                              Optional ByVal piSrcClsId As Integer = -1, _
                              Optional ByVal plSrcId As Integer = -1, _
                              Optional ByVal piTargetClsId As Integer = -1, _
                              Optional ByVal piTargetSubClsId As Integer = -1, _
                              Optional ByVal plTargetId As Integer = -1, _
                              Optional ByVal psTargetPostID As String = "", _
                              Optional ByVal psState As String = "", _
                              Optional ByVal psSubState As enProposalScrutiny = enProposalScrutiny.None, _
                              Optional ByVal psFinalState As String = "", _
                              Optional ByVal psResponderActive As String = "", _
                              Optional ByVal psSortBy As String = " ProposalInwardDate ", _
                              Optional ByVal pbSortAscending As Boolean = False, _
                              Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                              Optional ByVal pdtToDate As Date = #1/1/1900#, _
                              Optional ByVal psBCPNOLike As String = "", _
                              Optional ByVal psCaseTrack As String = "ALL", _
                              Optional ByVal psTEMPNoLike As String = "", _
                              Optional ByVal psCTSNOLike As String = "", _
                              Optional ByVal psMsgSrcPostIds As String = "", _
                              Optional ByVal psPlotNo As String = "", _
                              Optional ByVal psFinalPlotNo As String = "", _
                              Optional ByVal psHissaNo As String = "", _
                              Optional ByVal psTikaNo As String = "", _
                              Optional ByVal psGutNo As String = "", _
                              Optional ByVal psCaseType As String = "", _
                              Optional ByVal psAutoDCRRunKey As String = "", _
                              Optional ByVal psCaseSubType As String = "", _
                              Optional ByVal pdtProposalInwardFromDate As Date = #1/1/1900#, _
                              Optional ByVal pdtProposalInwardToDate As Date = #1/1/1900#, _
                              Optional ByVal pdtLastModifiedFromDate As Date = #1/1/1900#, _
                              Optional ByVal pdtLastModifiedToDate As Date = #1/1/1900#, _
                              Optional ByVal pdtStartFromDate As Date = #1/1/1900#, _
                              Optional ByVal pdtStartToDate As Date = #1/1/1900#, _
                              Optional ByVal piMsgFlowSrcId As Integer = -1, _
                              Optional ByVal psSector As String = "", _
                              Optional ByVal psSanctionStatus As String = "-1", _
                              Optional ByVal psOwnerFname As String = "", _
                              Optional ByVal psAreaCode As String = "", _
                              Optional ByVal psWardId As String = "", _
                              Optional ByVal psPahPeth As String = "", _
                              Optional ByVal msTaxStatus As String = "", _
                              Optional ByVal miIsPrintProvided As enPrintingStatus = enPrintingStatus.All, _
                              Optional ByVal msIsPlotVerified As String = "", _
                              Optional ByVal msDeveloperName As String = "", _
                              Optional ByVal miRejectionType As clsEnums.enRejectionType = clsEnums.enRejectionType.No_Rejection, _
                              Optional ByVal psFastTrackNo As String = "", _
                              Optional ByVal psPaymentStatus As String = "", _
                              Optional ByVal psTokenStatus As String = "", _
                              Optional ByVal psAutoScrutinyStatus As String = "", _
                              Optional ByVal psIsCertificateSigned As String = "", _
                              Optional ByVal psIsDrawingSigned As String = "", _
                              Optional ByVal pdtLastSignedOnFromDate As Date = #1/1/1900#, _
                              Optional ByVal pdtLastSignedOnToDate As Date = #1/1/1900#, _
                              Optional ByVal piIsObjected As enIsObjected = enIsObjected.NA _
                             ) As DataTable


        ' The capacity of 550 only sizes the first buffer. The builder grows as the select list
        ' and the filters are appended.
        Dim lsSQL As New StringBuilder(550), dtTemp As DataTable
        Try
            ' Only values that end up inside single quotes are escaped. List arguments keep their
            ' own quotes, such as 'A','B', because they are inserted as SQL lists.
            psOwnerFname = EscapeSqlText(psOwnerFname)
            psBCPNOLike = EscapeSqlText(psBCPNOLike)
            psTEMPNoLike = EscapeSqlText(psTEMPNoLike)
            psAutoDCRRunKey = EscapeSqlText(psAutoDCRRunKey)
            psFastTrackNo = EscapeSqlText(psFastTrackNo)
            psCaseTrack = EscapeSqlText(psCaseTrack)
            psCaseType = EscapeSqlText(psCaseType)
            psCTSNOLike = EscapeSqlText(psCTSNOLike)
            psPlotNo = EscapeSqlText(psPlotNo)
            psFinalPlotNo = EscapeSqlText(psFinalPlotNo)
            psHissaNo = EscapeSqlText(psHissaNo)
            psTikaNo = EscapeSqlText(psTikaNo)
            psGutNo = EscapeSqlText(psGutNo)

            ' Message joins Message$Document with INNER JOIN, so only messages with a document row
            ' appear. Every other join is LEFT OUTER. One message can yield several rows, one per
            ' matching flow, flow target, token or sanction combination. FileNo takes TempNo when
            ' BCPNO is '', but a NULL BCPNO fails WHEN '' and comes out NULL. The fixed MsgClsId
            ' and MsgSubClsId conditions always apply.
            lsSQL.Append("SELECT Msg.MsgId,Msg.ThreadId, Msg.Subject,LastAccessed, Msg.State, Msg.AlarmSent,Prop.AreaCode ") _
                    .Append(",Msg.Rating , Msg.CategoryId, Msg.MsgMedium, Msg.MsgPriority ") _
                    .Append(", Msg.MsgCreateDt, Msg.StartDate, Msg.LastModified, Msg.Resolved, Msg.MsgSrcId ") _
                    .Append(", MsgDocument.DocId, MsgDocument.IsCheckedOut, MsgDocument.CheckedOutById ") _
                    .Append(", MsgDocument.Remarks, isNull(Msg.StatusReason,0) as StatusReason ") _
                    .Append(",OC.CategoryID,OC.CategoryName,OC.CategoryShortName,OC.Description ") _
                    .Append(",OC.ParentID,OC2.CategoryName AS ParentCategoryName,OC.OrgID ") _
                    .Append(",CM.DeptID,CM.Severity,CM.Nature ") _
                    .Append(",MT.TargetClsId,MT.TargetSubClsId,MT.TargetId, MT.ResponderActive, MT.TargetType, MT.SentDate ") _
                    .Append(",MF.FlowId, MF.InwardNo, MF.OutwardNo,MF.InwardDate,MF.OutwardDate ") _
                    .Append(",MF.FlowOrder,MF.OriginatorState,MF.ResponderState,MF.PrevFlowId ") _
                    .Append(",MF.MsgFlowSrcClsId,MF.MsgFlowSrcId, OrgP.Name, MF.FlowStatus  ") _
                    .Append(",CASE Prop.BCPNO  WHEN '' THEN Prop.TempNo  ELSE Prop.BCPNO END  AS FileNo ") _
                    .Append(",ApprovalDate, OwnerAddrress , WardID, BPS.DocReceiveDate, PROP.DeveloperName, PROP.AreaCode, PRop.ParentProposalID ") _
                    .Append(",PROP.HissaNo , RL.LocationName as LocationName, Prop.ProposalType, PROP.TotalFSI, Prop.TikaNo, Prop.GutNo, Prop.CTSNo, Prop.FinalPlotNo ") _
                    .Append(",PROP.BCPNO,PROP.CaseType, Prop.OwnerFName,PROP.InwardDate as ProposalInwardDate, PROP.CaseTrack ,PROP.TempNo, PROP.FastTrackNo ") _
                    .Append(",Prop.RevNo ,Prop.PlotNo, MsgDocument.CurrentSequence, isNull(PROP.ProposalID,0) as ProposalID,isNull(PROP.PlotArea,0) as PlotArea") _
                    .Append(",isNull(Prop.ReservationID,0) as ReservationID, Prop.AutoDCRRunKey,isnull(Prop.ApplicantName, '') as ApplicantName, Prop.CaseSubType, ") _
                    .Append(" IsNull(BPS.DwgSubStatus,0) as DwgSubStatus, IsNull(BPS.DocSubStatus,0) as DocSubStatus, Isnull(BPS.SiteSubStatus,0) as SiteSubStatus, Isnull(BPS.Othersubstatus,0) as Othersubstatus ") _
                    .Append(",Isnull( BPS.DwgVerifyState,0) as DwgVerifyState , Isnull(BPS.DwgScrutinyDate,'01/01/1900') as DwgScrutinyDate ,isnull(Prop.OwnerPeth,'') as OwnerPeth, ") _
                    .Append(" Prop.ProposedProject, P.Name as ConsultantName, BPS.SanctionStatus, BPS.AcknowlegementNo,") _
                    .Append(" BPS.AcknowlegementDate,BPS.ConstructionPeriodStatus,BPS.CourtCasesStatus,BPS.OwnershipVerificationStatus, ") _
                    .Append(" BPS.IsResubmitRequired , BPS.AutoScrutinyStatus, BPS.AutoScrutinyDate, BPS.AutoScrutinyRemarks, ") _
                    .Append(" BPS.IsDrawingSigned,BPS.IsCertificateSigned,BPS.PaymentRemark,BPS.ConstructionPeriodRemark, ") _
                    .Append(" BPS.CourtCasesRemark,BPS.MiscRejectionStatus,BPS.MiscRejectionSubStatus,BPS.MiscRejectionRemark,  ") _
                    .Append(" Isnull(Replace(CONVERT(NVARCHAR, TA.TokenDate,102),'.','') + '-' + CAST(TA.TokenNo as varchar),'-') as TokenNo, ") _
                    .Append(" BPS.TaxStatus, BPS.IsPrintProvided,BPS.IsPlotVerified, ") _
                    .Append(" BPS.PrintTakenOn, BPS.PermanentRejectOn, BPS.OrgRejectionCount, BPS.IsPermanentReject,BPS.IsVerifyByDCRCell,") _
                    .Append(" BPS.IsDWGVerifyByOfficer, BPS.RejectionType, BPS.IsMoved, BPS.QueueNumber, BPS.IsVisitedByMobile, BPS.ScrutinyReceivedDate,BPS.ScrutinyMode,BPS.ScrutinySubStatus,BPS.IsObjected,BPS.IsWithdrawn,BPS.LastNotifyDate,BPS.RejectionMode") _
                    .Append(" FROM Message Msg ") _
                    .Append("INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId ") _
                    .Append("LEFT OUTER JOIN CategoryMapping CM ON Msg.CategoryId = CM.CategoryID ") _
                    .Append("LEFT OUTER JOIN ObjectCategory OC ON CM.CategoryID = OC.CategoryID ") _
                    .Append("LEFT OUTER JOIN ObjectCategory OC2 ON OC.ParentID = OC2.CategoryID ") _
                    .Append("LEFT OUTER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID ") _
                    .Append("LEFT OUTER JOIN OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id And Msg.MsgSrcClsId = OrgP.ClsId  ") _
                    .Append("LEFT OUTER JOIN ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId ") _
                    .Append("LEFT OUTER JOIN BP_Proposal_AnnexureA1 PropA1 ON PropA1.ProposalId=PROP.ProposalID ") _
                    .Append("LEFT OUTER JOIN BP_Proposal_Status BPS ON BPS.ProposalID = PROP.ProposalID ") _
                    .Append("LEFT OUTER JOIN Message_Flow_Target MT ON MF.FlowId = MT.FlowId ") _
                    .Append("LEFT OUTER JOIN Person P ON P.PersonId = PROP.ArchitectId ") _
                    .Append("LEFT OUTER JOIN B_TokenAssignment TA ON TA.ProposalId = PROP.ProposalId ") _
                    .Append("LEFT OUTER JOIN BP_SanctionDetails SD ON SD.ProposalId = PROP.ProposalId ") _
                    .Append("LEFT Outer JOIN Record$Location RL ON RL.LocationId = PROP.AreaCode ") _
                    .Append("WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")

            ' The owner name is matched anywhere in OwnerFName after trimming: "ab" becomes LIKE
            ' '%ab%'.
            If Not psOwnerFname = "" Then
                lsSQL.Append(" AND ( PROP.OwnerFName Like '%" & psOwnerFname.Trim() & "%' ) ")
            End If
            ' -1 leaves the message type open. Any other value, including 0, must match exactly.
            ' The id filters below follow the same rule.
            If piMsgTypId <> -1 Then
                lsSQL.Append(" AND Msg.MsgTypId = ") _
                    .Append(piMsgTypId)
            End If
            If piMsgSubTypId <> -1 Then
                lsSQL.Append(" AND Msg.MsgSubTypId = ") _
                    .Append(piMsgSubTypId)
            End If
            If piSrcClsId <> -1 Then
                lsSQL.Append(" AND Msg.MsgSrcClsId = ") _
                    .Append(piSrcClsId)
            End If
            If plSrcId <> -1 Then
                lsSQL.Append(" AND Msg.MsgSrcId = ") _
                    .Append(plSrcId)
            End If
            If piTargetClsId <> -1 Then
                lsSQL.Append(" AND MT.TargetClsId = ") _
                    .Append(piTargetClsId)
            End If
            If piTargetSubClsId <> -1 Then
                lsSQL.Append(" AND MT.TargetSubClsId = ") _
                    .Append(piTargetSubClsId)
            End If
            If plTargetId <> -1 Then
                lsSQL.Append(" AND MT.TargetId = ") _
                    .Append(plTargetId)
            End If
            ' psState is inserted as a ready list, for example "1,50".
            If psState <> "" Then
                lsSQL.Append(" AND Msg.State IN (") _
                    .Append(psState).Append(") ")
            End If

            ' Token status is always constrained: to the caller's list when one is given,
            ' otherwise to 0 or 1. Rows with no token assignment pass in both cases through the Is
            ' Null branch.
            If Trim(psTokenStatus) <> "" Then
                lsSQL.Append(" AND (TA.TokenStatus IN (").Append(psTokenStatus).Append(") or TA.TokenStatus Is Null) ")
            Else
                lsSQL.Append(" And (TA.TokenStatus IN (0,1) or TA.TokenStatus Is Null) ")
            End If

            ' psSubState picks one scrutiny stream. Its category column is matched against the
            ' category number, and psFinalState, when set, is matched against that stream's
            ' sub-status column. Example: Document with psFinalState "1,3" adds BPS.DocStatus IN
            ' (2) AND BPS.DocSubStatus IN (1,3). These conditions test BPS columns, so messages
            ' without a status row drop out.
            If psSubState > 0 Then
                If psSubState = enProposalScrutiny.Document Then
                    lsSQL.Append(" AND BPS.DocStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.DocSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = enProposalScrutiny.Drawing Then
                    lsSQL.Append(" AND BPS.DwgStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        ' For drawings only, psFinalState passes through
                        ' clsFunctions.GetQuoteForIn before insertion. Here it takes whatever form
                        ' that helper expects, not a ready SQL list as in the other streams.
                        lsSQL.Append(" AND BPS.DwgSubStatus IN (").Append(clsFunctions.GetQuoteForIn(psFinalState)).Append(") ")
                    End If
                ElseIf psSubState = enProposalScrutiny.SiteVisit Then
                    lsSQL.Append(" AND BPS.SiteStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.SiteSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = enProposalScrutiny.Payment Then
                    lsSQL.Append(" AND BPS.PaymentStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.PaymentSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = enProposalScrutiny.Other Then
                    lsSQL.Append(" AND BPS.OtherStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.OtherSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = enProposalScrutiny.ConstructionPeriod Then
                    lsSQL.Append(" AND BPS.ConstructionPeriodStatus  IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.ConstructionPeriodStatus  IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = enProposalScrutiny.CourtCases Then
                    lsSQL.Append(" AND BPS.CourtCasesStatus  IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.CourtCasesStatus  IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = enProposalScrutiny.OwnershipVerification Then
                    lsSQL.Append(" AND BPS.OwnershipVerificationStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.OwnershipVerificationStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = enProposalScrutiny.MiscRejection Then
                    lsSQL.Append(" AND BPS.MiscRejectionStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.MiscRejectionSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                End If
            End If
            ' The default "-1", after trimming, skips the sanction filter. Any other value is
            ' inserted as the IN list on SanctionStatus.
            If Trim(psSanctionStatus) <> "-1" Then
                lsSQL.Append(" AND BPS.SanctionStatus IN (").Append(psSanctionStatus).Append(") ")
            End If

            ' The auto-scrutiny, certificate-signed, drawing-signed and plot-verified filters each
            ' take a ready list and are skipped when blank.
            If Trim(psAutoScrutinyStatus) <> "" Then
                lsSQL.Append(" AND BPS.AutoScrutinyStatus IN (").Append(psAutoScrutinyStatus).Append(") ")
            End If

            If Trim(psIsCertificateSigned) <> "" Then
                lsSQL.Append(" AND BPS.IsCertificateSigned IN (").Append(psIsCertificateSigned).Append(") ")
            End If

            If Trim(psIsDrawingSigned) <> "" Then
                lsSQL.Append(" AND BPS.IsDrawingSigned IN (").Append(psIsDrawingSigned).Append(") ")
            End If

            If msIsPlotVerified <> "" Then
                lsSQL.Append(" AND BPS.IsPlotVerified IN (").Append(msIsPlotVerified).Append(") ")
            End If

            ' Responder flags go through clsFunctions.GetQuoteForIn, like the drawing sub-status
            ' list above.
            If psResponderActive <> "" Then
                lsSQL.Append(" AND MT.ResponderActive IN (").Append(clsFunctions.GetQuoteForIn(psResponderActive)).Append(") ")
            End If


            ' #1/1/1900# means no bound. A lower bound is moved to midnight of its day and an
            ' upper bound to 23:59:59 of its day, both written month first. Passing the same date
            ' as from and to therefore selects that whole day.
            If pdtFromDate <> #1/1/1900# Then
                lsSQL.Append(" AND Msg.MsgCreateDt >= ").Append(clsFunctions.GetQuote(pdtFromDate.ToString("MM-dd-yyyy 00:00:00.000")))
            End If
            If pdtToDate <> #1/1/1900# Then
                lsSQL.Append(" AND Msg.MsgCreateDt <= ").Append(clsFunctions.GetQuote(pdtToDate.ToString("MM-dd-yyyy 23:59:59.000")))
            End If
            If pdtLastModifiedFromDate <> #1/1/1900# Then
                lsSQL.Append(" AND Msg.LastModified >= ").Append(clsFunctions.GetQuote(pdtLastModifiedFromDate.ToString("MM-dd-yyyy 00:00:00.000")))
            End If
            If pdtLastModifiedToDate <> #1/1/1900# Then
                lsSQL.Append(" AND Msg.LastModified <= ").Append(clsFunctions.GetQuote(pdtLastModifiedToDate.ToString("MM-dd-yyyy 23:59:59.000")))
            End If
            If pdtStartFromDate <> #1/1/1900# Then
                lsSQL.Append(" AND Msg.StartDate >= ").Append(clsFunctions.GetQuote(pdtStartFromDate.ToString("MM-dd-yyyy 00:00:00.000")))
            End If
            If pdtStartToDate <> #1/1/1900# Then
                lsSQL.Append(" AND Msg.StartDate <= ").Append(clsFunctions.GetQuote(pdtStartToDate.ToString("MM-dd-yyyy 23:59:59.000")))
            End If
            ' This pair filters the proposal's own inward date, separate from the message
            ' creation, modification and start dates above.
            If pdtProposalInwardFromDate <> #1/1/1900# Then
                lsSQL.Append(" AND PROP.InwardDate >= ").Append(clsFunctions.GetQuote(pdtProposalInwardFromDate.ToString("MM-dd-yyyy 00:00:00.000")))
            End If
            If pdtProposalInwardToDate <> #1/1/1900# Then
                lsSQL.Append(" AND PROP.InwardDate <= ").Append(clsFunctions.GetQuote(pdtProposalInwardToDate.ToString("MM-dd-yyyy 23:59:59.000")))
            End If
            ' The three number patterns form one OR group built from whichever are non-blank, each
            ' matched anywhere in its column. Example: BCPNO "12" and run key "K" give AND (
            ' PROP.BCPNO Like '%12%' OR PROP.AutoDCRRunKey Like '%K%' ). The outer test trims only
            ' psBCPNOLike, so a TEMPNo of spaces enters the block, but the inner tests trim and
            ' nothing is appended.
            If psBCPNOLike.Trim() <> "" Or psTEMPNoLike <> "" Or psAutoDCRRunKey <> "" Then
                If psBCPNOLike.Trim() <> "" Then
                    If psTEMPNoLike.Trim() <> "" Then
                        If psAutoDCRRunKey.Trim() <> "" Then
                            lsSQL.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim() & "%' OR  PROP.TEMPNO Like '%" & psTEMPNoLike.Trim() & "%' OR PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim() & "%' ) ")
                        Else
                            lsSQL.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim() & "%' OR  PROP.TEMPNO Like '%" & psTEMPNoLike.Trim() & "%' ) ")
                        End If
                    Else
                        If psAutoDCRRunKey.Trim() <> "" Then
                            lsSQL.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim() & "%' OR PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim() & "%' ) ")
                        Else
                            lsSQL.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim() & "%' ) ")
                        End If
                    End If
                ElseIf psTEMPNoLike.Trim() <> "" Then
                    If psAutoDCRRunKey.Trim() <> "" Then
                        lsSQL.Append(" AND ( PROP.TEMPNO Like '%" & psTEMPNoLike.Trim() & "%' OR PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim() & "%' ) ")
                    Else
                        lsSQL.Append(" AND ( PROP.TEMPNO Like '%" & psTEMPNoLike.Trim() & "%' ) ")
                    End If
                ElseIf psAutoDCRRunKey.Trim() <> "" Then
                    lsSQL.Append(" AND ( PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim() & "%' ) ")
                End If
            End If
            ' The fast-track number is matched anywhere in FastTrackNo.
            If psFastTrackNo.Trim() <> "" Then
                lsSQL.Append(" AND ( PROP.FastTrackNo Like '%" & psFastTrackNo.Trim() & "%' ) ")
            End If
            ' The default "ALL" means no filter. Any other value, including "", must equal
            ' PROP.CaseTrack exactly.
            If psCaseTrack <> "ALL" Then
                lsSQL.Append(" AND PROP.CaseTrack = '" & psCaseTrack & "'")
            End If
            If psCaseType.Trim() <> "" Then
                lsSQL.Append(" AND PROP.CaseType = '" & psCaseType & "'")
            End If
            ' Target post ids are inserted as a ready list. MsgSrcPostIds below works the same
            ' way.
            If psTargetPostID.Trim() <> "" Then
                lsSQL.Append(" AND MT.TARGETPOSTID IN (").Append(psTargetPostID).Append(" ) ")
            End If
            If psMsgSrcPostIds.Trim() <> "" Then
                lsSQL.Append(" AND Msg.MsgSrcPostId IN (").Append(psMsgSrcPostIds).Append(" ) ")
            End If
            ' The land reference numbers (CTS, plot, final plot, hissa, tika and gut) match by
            ' prefix only. "12" finds 12 and 12A but not 112.
            If psCTSNOLike.Trim() <> "" Then
                lsSQL.Append(" AND PROP.CTSNO Like '" & psCTSNOLike.Trim() & "%'")
            End If
            If psPlotNo.Trim() <> "" Then
                lsSQL.Append(" AND PROP.PlotNo Like '" & psPlotNo.Trim() & "%'")
            End If
            If psFinalPlotNo.Trim() <> "" Then
                lsSQL.Append(" AND PROP.FinalPlotNo Like '" & psFinalPlotNo.Trim() & "%'")
            End If
            If psHissaNo.Trim() <> "" Then
                lsSQL.Append(" AND PROP.HissaNo Like '" & psHissaNo.Trim() & "%'")
            End If
            If psTikaNo.Trim() <> "" Then
                lsSQL.Append(" AND PROP.TikaNo Like '" & psTikaNo.Trim() & "%'")
            End If
            If psGutNo.Trim() <> "" Then
                lsSQL.Append(" AND PROP.GutNo Like '" & psGutNo.Trim() & "%'")
            End If
            ' CaseSubType takes a ready list, for example "1,2".
            If psCaseSubType.Trim() <> "" Then
                lsSQL.Append(" AND PROP.CaseSubType in(" & psCaseSubType.Trim() & ")")
            End If

            If piMsgFlowSrcId <> -1 Then
                lsSQL.Append(" AND MF.MsgFlowSrcId = ").Append(piMsgFlowSrcId)
            End If

            ' Sector, AreaCode, WardId and PahPeth take ready lists. Text values in them must
            ' carry their own quotes.
            If Not psSector.Trim() = "" Then
                lsSQL.Append(" AND PROP.Sector In (" & psSector & ")")
            End If

            If Not psAreaCode.Trim() = "" Then
                lsSQL.Append(" AND PROP.AreaCode In (" & psAreaCode & ")")
            End If

            If Not psWardId.Trim() = "" Then
                lsSQL.Append(" AND PROP.WardId In (" & psWardId & ")")
            End If
            If Not psPahPeth.Trim() = "" Then
                lsSQL.Append(" AND PROP.PahPeth In (" & psPahPeth & ")")
            End If
            If Trim(msTaxStatus) <> "" Then
                lsSQL.Append(" AND BPS.TaxStatus In (" & msTaxStatus & ")")
            End If
            ' DeveloperName is matched with IN against a ready list, so names must arrive quoted,
            ' for example 'X','Y'.
            If Not Trim(msDeveloperName) = "" Then
                lsSQL.Append(" AND PROP.DeveloperName In (" & msDeveloperName & ")")
            End If
            ' Skipped only for All (-1). PrintOutPending (0) is a real filter.
            If miIsPrintProvided <> enPrintingStatus.All Then
                lsSQL.Append(" AND BPS.IsPrintProvided In (" & miIsPrintProvided & ")")
            End If
            ' Skipped only for No_Rejection. Any other member becomes RejectionType In (n).
            If miRejectionType <> clsEnums.enRejectionType.No_Rejection Then
                lsSQL.Append(" AND BPS.RejectionType In (" & miRejectionType & ")")
            End If

            ' LastSignedOn comes from the left-joined sanction details, so either bound removes
            ' messages without a sanction-details row.
            If pdtLastSignedOnFromDate <> #1/1/1900# Then
                lsSQL.Append(" AND SD.LastSignedOn >= ").Append(clsFunctions.GetQuote(pdtLastSignedOnFromDate.ToString("MM-dd-yyyy 00:00:00.000")))
            End If
            If pdtLastSignedOnToDate <> #1/1/1900# Then
                lsSQL.Append(" AND SD.LastSignedOn <= ").Append(clsFunctions.GetQuote(pdtLastSignedOnToDate.ToString("MM-dd-yyyy 23:59:59.000")))
            End If
            ' psPaymentStatus filters PaymentSubStatus directly, independent of the stream choice.
            ' With psSubState = Payment, both lists apply and a row must be in both.
            If Trim(psPaymentStatus) <> "" Then
                lsSQL.Append(" AND BPS.PaymentSubStatus In (" & psPaymentStatus & ")")
            End If

            ' GetHashCode gives the member's number, so YES adds IsObjected In (1) and NO adds In
            ' (0).
            If piIsObjected <> enIsObjected.NA Then
                lsSQL.Append(" AND BPS.IsObjected In (" & piIsObjected.GetHashCode & ")")
            End If
            ' Rows sort first by token date, with rows lacking a token sorted as if dated now,
            ' then by psSortBy. DESC attaches only to the last sort expression, so token date
            ' always sorts ascending. psSortBy is inserted as written and may name a selected
            ' alias such as ProposalInwardDate.
            If Not psSortBy = "" Then
                lsSQL.Append(" Order By Isnull(TA.TokenDate,GETDATE()) , ").Append(psSortBy)
                If Not pbSortAscending Then
                    lsSQL.Append(" DESC ")
                End If
            End If

            ' The query runs on DataSource with unqualified table names, so every table is looked
            ' up in that connection's database.
            dtTemp = clsDataAccessFunctions.GetData(lsSQL.ToString(), , , "DataSource").Tables(0)
        Catch ex As Exception
            ' Errors are logged under the Message / VMsgDocument labels, not BP_Proposal_Status,
            ' and dtTemp stays Nothing.
            clsFunctions.ErrorLog(System.DateTime.Today, "Message", "VMsgDocument", "GetMessage_Process", ex.Message)
        End Try
        ' Returns Nothing when the query failed, so callers must test for it before reading Rows.
        Return dtTemp
    End Function

    ''' <summary>
    ''' Lists proposal messages with a narrower column set and filter set than GetMessage_Process,
    ''' with no token or sanction joins. plSrcId comes before piSrcClsId here, the reverse of
    ''' GetMessage_Process, so positional callers must follow this order. There is no error
    ''' handling, and any failure reaches the caller.
    ''' </summary>
    Public Function GetMessageByArchitect( _
                              Optional ByVal piMsgTypId As Integer = -1, _
                              Optional ByVal piMsgSubTypId As Integer = -1, _
                              Optional ByVal plSrcId As Integer = -1, _
                              Optional ByVal piSrcClsId As Integer = -1, _
                              Optional ByVal psState As String = "", _
                              Optional ByVal psSubState As enProposalScrutiny = enProposalScrutiny.None, _
                              Optional ByVal psFinalState As String = "", _
                              Optional ByVal psBCPNOLike As String = "", _
                              Optional ByVal psTEMPNoLike As String = "", _
                              Optional ByVal psSortBy As String = " ProposalInwardDate ", _
                              Optional ByVal pbSortAscending As Boolean = False, _
                              Optional ByVal psCaseTrack As String = "", _
                              Optional ByVal psAutoDCRRunKey As String = "", _
                              Optional ByVal psOtherSubStatus As String = "", _
                              Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                              Optional ByVal pdtToDate As Date = #1/1/1900# _
                             ) As DataTable
        ' The capacity only sizes the first buffer, and the builder grows as needed.
        Dim lsSQL As New StringBuilder(350)

        ' The number patterns and case track end up inside single quotes, so they are escaped.
        ' State and sub-status lists are inserted as given.
        psBCPNOLike = EscapeSqlText(psBCPNOLike)
        psTEMPNoLike = EscapeSqlText(psTEMPNoLike)
        psAutoDCRRunKey = EscapeSqlText(psAutoDCRRunKey)
        psCaseTrack = EscapeSqlText(psCaseTrack)

        ' Message tables are qualified with msDataBaseName and proposal tables with
        ' msTCDataBaseName, so one statement on DataSource reads both databases. Record$Location
        ' stays unqualified. The Name column comes from ArchitectTypeName.
        lsSQL.Append("SELECT Msg.MsgId,Msg.ThreadId, Msg.Subject, Msg.State, Msg.AlarmSent,Prop.AreaCode ").Append(",Msg.Rating , Msg.CategoryId, Msg.MsgMedium, Msg.MsgPriority ") _
                               .Append(", Msg.MsgCreateDt, Msg.Resolved, Msg.MsgSrcId ") _
                               .Append(", MsgDocument.DocId, MsgDocument.IsCheckedOut, MsgDocument.CheckedOutById ") _
                               .Append(", MsgDocument.Remarks,isNull(PROP.CURRENTSTAGEID,0) as CURRENTSTAGEID, PROP.ParentProposalID, Msg.LastModified ") _
                               .Append(",PROP.BCPNO,PROP.CaseType, Prop.OwnerFName,PROP.InwardDate as ProposalInwardDate, PROP.CaseTrack ,PROP.TempNo, PROP.ActionID").Append(",Prop.RevNo , MsgDocument.CurrentSequence, isNull(PROP.ProposalID,0) as ProposalID,isNull(PROP.PlotArea,0) as PlotArea") _
                               .Append(",isNull(Prop.ReservationID,0) as ReservationID,PROP.AutoDCRRunKey,isNull(Msg.StatusReason,0) as StatusReason, ") _
                               .Append(" ArchitectTypeName as Name,PROP.InwardDate as InwardDate, PROP.ProposalType, PROP.ProposedProject, PROP.TotalFSI ") _
                               .Append(",CASE Prop.BCPNO  WHEN '' THEN Prop.TempNo  ELSE Prop.BCPNO END  AS FileNo, Prop.PlotNo, Prop.HissaNo, Prop.TikaNo, Prop.GutNo, Prop.CTSNo, Prop.FinalPlotNo, Prop.OwnerAddrress ") _
                               .Append(",BPS.DwgSubStatus,BPS.DocSubStatus,BPS.SiteSubStatus, BPS.DwgVerifyState, BPS.DwgScrutinyDate ,isnull(Prop.OwnerPeth,'') as OwnerPeth,  ") _
                               .Append(" BPS.OtherSubStatus,BPS.ConstructionPeriodStatus,BPS.CourtCasesStatus ,BPS.OwnershipVerificationStatus, ") _
                               .Append(" BPS.IsResubmitRequired, BPS.AutoScrutinyStatus, BPS.AutoScrutinyDate, BPS.AutoScrutinyRemarks , ") _
                               .Append(" BPS.PaymentRemark, BPS.ConstructionPeriodRemark, BPS.CourtCasesRemark, BPS.MiscRejectionStatus, ") _
                               .Append(" BPS.MiscRejectionSubStatus, BPS.MiscRejectionRemark, BPS.RejectionType, BPS.IsMoved, BPS.QueueNumber, BPS.IsVisitedByMobile,BPS.IsObjected,  ") _
                               .Append(" TaxStatus, IsPrintProvided,BPS.IsPlotVerified, BPS.IsVerifyByDCRCell, BPS.IsDWGVerifyByOfficer, BPS.ScrutinyReceivedDate,BPS.ScrutinyMode,BPS.ScrutinySubStatus,BPS.IsWithdrawn,BPS.LastNotifyDate,BPS.RejectionMode, RL.LocationName as LocationName ") _
                               .Append(" FROM ").Append(msDataBaseName).Append(".").Append(clsDataAccessFunctions.DBUser).Append("Message Msg ") _
                               .Append("INNER JOIN ").Append(msDataBaseName).Append(".").Append(clsDataAccessFunctions.DBUser).Append("Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId ") _
                               .Append("LEFT OUTER JOIN ").Append(msDataBaseName).Append(".").Append(clsDataAccessFunctions.DBUser).Append("OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id And Msg.MsgSrcClsId = OrgP.ClsId  ") _
                               .Append("LEFT OUTER JOIN ").Append(msTCDataBaseName).Append(".").Append(clsDataAccessFunctions.DBUser).Append("ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId ") _
                               .Append("LEFT OUTER JOIN ").Append(msTCDataBaseName).Append(".").Append(clsDataAccessFunctions.DBUser).Append("BP_Proposal_Status BPS ON BPS.ProposalID = PROP.ProposalID ") _
                               .Append("LEFT Outer JOIN Record$Location RL ON RL.LocationId = PROP.AreaCode ") _
                               .Append("WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")

        ' -1 leaves each id unconstrained, as in GetMessage_Process.
        If piMsgTypId <> -1 Then
            lsSQL.Append(" AND Msg.MsgTypId = ") _
                .Append(piMsgTypId)
        End If
        If piMsgSubTypId <> -1 Then
            lsSQL.Append(" AND Msg.MsgSubTypId = ") _
                .Append(piMsgSubTypId)
        End If
        If piSrcClsId <> -1 Then
            lsSQL.Append(" AND Msg.MsgSrcClsId = ") _
                .Append(piSrcClsId)
        End If
        If plSrcId <> -1 Then
            lsSQL.Append(" AND Msg.MsgSrcId = ") _
                .Append(plSrcId)
        End If
        If psState <> "" Then
            lsSQL.Append(" AND Msg.State IN (") _
                .Append(psState).Append(") ")
        End If


        ' Here the date range applies to PROP.InwardDate, not to the message creation date that
        ' pdtFromDate filters in GetMessage_Process.
        If pdtFromDate <> #1/1/1900# Then
            lsSQL.Append(" AND PROP.InwardDate >= ").Append(clsFunctions.GetQuote(pdtFromDate.ToString("MM-dd-yyyy 00:00:00.000")))
        End If
        If pdtToDate <> #1/1/1900# Then
            lsSQL.Append(" AND PROP.InwardDate <= ").Append(clsFunctions.GetQuote(pdtToDate.ToString("MM-dd-yyyy 23:59:59.000")))
        End If
        ' Uses the same stream selection as GetMessage_Process. The category column gets the
        ' stream number, and psFinalState restricts the matching sub-status column.
        If psSubState > 0 Then
            If psSubState = enProposalScrutiny.Document Then
                lsSQL.Append(" AND BPS.DocStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.DocSubStatus IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.Drawing Then
                lsSQL.Append(" AND BPS.DwgStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.DwgSubStatus IN (").Append(clsFunctions.GetQuoteForIn(psFinalState)).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.SiteVisit Then
                lsSQL.Append(" AND BPS.SiteStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.SiteSubStatus IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.Payment Then
                lsSQL.Append(" AND BPS.PaymentStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.PaymentSubStatus IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.Other Then
                lsSQL.Append(" AND BPS.OtherStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.OtherSubStatus IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.ConstructionPeriod Then
                lsSQL.Append(" AND BPS.ConstructionPeriodStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.ConstructionPeriodStatus IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.CourtCases Then
                lsSQL.Append(" AND BPS.CourtCasesStatus  IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.CourtCasesStatus  IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.OwnershipVerification Then
                lsSQL.Append(" AND BPS.OwnershipVerificationStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.OwnershipVerificationStatus IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.MiscRejection Then
                lsSQL.Append(" AND BPS.MiscRejectionStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.MiscRejectionSubStatus IN (").Append(psFinalState).Append(") ")
                End If
            End If
        End If

        ' Applied on top of any psFinalState filter. With psSubState = Other, both lists restrict
        ' OtherSubStatus and a row must satisfy both.
        If Trim(psOtherSubStatus) <> "" Then
            lsSQL.Append(" AND BPS.OtherSubStatus IN (").Append(psOtherSubStatus).Append(") ")
        End If
        ' Builds the same OR group of BCPNO, TEMPNO and AutoDCRRunKey patterns as
        ' GetMessage_Process, each matched anywhere in its column.
        If psBCPNOLike.Trim() <> "" Or psTEMPNoLike <> "" Or psAutoDCRRunKey <> "" Then
            If psBCPNOLike.Trim() <> "" Then
                If psTEMPNoLike.Trim() <> "" Then
                    If psAutoDCRRunKey.Trim() <> "" Then
                        lsSQL.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim() & "%' OR  PROP.TEMPNO Like '%" & psTEMPNoLike.Trim() & "%' OR PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim() & "%' ) ")
                    Else
                        lsSQL.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim() & "%' OR  PROP.TEMPNO Like '%" & psTEMPNoLike.Trim() & "%' ) ")
                    End If
                Else
                    If psAutoDCRRunKey.Trim() <> "" Then
                        lsSQL.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim() & "%' OR PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim() & "%' ) ")
                    Else
                        lsSQL.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim() & "%' ) ")
                    End If
                End If
            ElseIf psTEMPNoLike.Trim() <> "" Then
                If psAutoDCRRunKey.Trim() <> "" Then
                    lsSQL.Append(" AND ( PROP.TEMPNO Like '%" & psTEMPNoLike.Trim() & "%' OR PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim() & "%' ) ")
                Else
                    lsSQL.Append(" AND ( PROP.TEMPNO Like '%" & psTEMPNoLike.Trim() & "%' ) ")
                End If
            ElseIf psAutoDCRRunKey.Trim() <> "" Then
                lsSQL.Append(" AND ( PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim() & "%' ) ")
            End If
        End If
        ' CaseTrack uses LIKE with no wildcards added, so a plain value must match exactly unless
        ' the caller includes % or _. An empty string skips the filter here, while
        ' GetMessage_Process uses "ALL" for that.
        If psCaseTrack <> "" Then
            lsSQL.Append(" AND PROP.CaseTrack Like '" & psCaseTrack & "'")
        End If
        ' Only psSortBy orders the rows, since there is no token date here. DESC applies when
        ' pbSortAscending is False.
        If psSortBy <> "" Then
            lsSQL.Append(" Order By ").Append(psSortBy)
            If Not pbSortAscending Then
                lsSQL.Append(" DESC ")
            End If
        End If
        ' Runs on DataSource with no catch, so a failure propagates instead of returning Nothing.
        Return (clsDataAccessFunctions.GetData(lsSQL.ToString(), , , "DataSource").Tables(0))
    End Function
    ''' <summary>
    ''' Same query shape as GetMessageByArchitect, adding MsgTypId and MsgSubTypId to the output. It
    ''' filters by developer instead of by message source and has no date range. There is no error
    ''' handling, and failures reach the caller.
    ''' </summary>
    Public Function GetMessageByDeveloper( _
                             Optional ByVal piMsgTypId As Integer = -1, _
                             Optional ByVal piMsgSubTypId As Integer = -1, _
                             Optional ByVal plDeveloperId As Integer = -1, _
                             Optional ByVal psState As String = "", _
                             Optional ByVal psSubState As enProposalScrutiny = enProposalScrutiny.None, _
                             Optional ByVal psFinalState As String = "", _
                             Optional ByVal psBCPNOLike As String = "", _
                             Optional ByVal psTEMPNoLike As String = "", _
                             Optional ByVal psSortBy As String = " ProposalInwardDate ", _
                             Optional ByVal pbSortAscending As Boolean = False, _
                             Optional ByVal psCaseTrack As String = "", _
                             Optional ByVal psAutoDCRRunKey As String = "", _
                             Optional ByVal psOtherSubStatus As String = "" _
                            ) As DataTable
        Dim lsSQL As New StringBuilder(350)

        ' Escapes the values that will be placed inside quotes.
        psBCPNOLike = EscapeSqlText(psBCPNOLike)
        psTEMPNoLike = EscapeSqlText(psTEMPNoLike)
        psAutoDCRRunKey = EscapeSqlText(psAutoDCRRunKey)
        psCaseTrack = EscapeSqlText(psCaseTrack)

        lsSQL.Append("SELECT Msg.MsgId,Msg.ThreadId, Msg.Subject, Msg.State, Msg.AlarmSent,Prop.AreaCode, Msg.MsgTypId, Msg.MsgSubTypId  ").Append(",Msg.Rating , Msg.CategoryId, Msg.MsgMedium, Msg.MsgPriority ") _
                               .Append(", Msg.MsgCreateDt, Msg.Resolved, Msg.MsgSrcId, ArchitectTypeName as ConsultantName ") _
                               .Append(", MsgDocument.DocId, MsgDocument.IsCheckedOut, MsgDocument.CheckedOutById ") _
                               .Append(", MsgDocument.Remarks,isNull(PROP.CURRENTSTAGEID,0) as CURRENTSTAGEID ") _
                               .Append(",PROP.BCPNO,PROP.CaseType, Prop.OwnerFName,PROP.InwardDate as ProposalInwardDate, PROP.CaseTrack ,PROP.TempNo, isNull(PROP.ParentProposalId,0) as ParentProposalId").Append(",Prop.RevNo , MsgDocument.CurrentSequence, isNull(PROP.ProposalID,0) as ProposalID,isNull(PROP.PlotArea,0) as PlotArea") _
                               .Append(",isNull(Prop.ReservationID,0) as ReservationID,PROP.AutoDCRRunKey,isNull(Msg.StatusReason,0) as StatusReason, ") _
                               .Append(" ArchitectTypeName as Name,PROP.InwardDate as InwardDate, PROP.ProposedProject,PROP.ProposalType,PROP.TotalFSI,PROP.TikaNo,PROP.GutNo,PROP.CTSNo,PROP.FinalPlotNo ") _
                               .Append(",CASE Prop.BCPNO  WHEN '' THEN Prop.TempNo  ELSE Prop.BCPNO END  AS FileNo, Prop.PlotNo, Prop.HissaNo, Prop.OwnerAddrress  ") _
                               .Append(",BPS.DwgSubStatus,BPS.DocSubStatus,BPS.SiteSubStatus, BPS.DwgVerifyState, BPS.DwgScrutinyDate ,isnull(Prop.OwnerPeth,'') as OwnerPeth,  ") _
                               .Append(" BPS.OtherSubStatus,BPS.ConstructionPeriodStatus,BPS.CourtCasesStatus ,BPS.OwnershipVerificationStatus, ") _
                               .Append(" BPS.IsResubmitRequired, BPS.AutoScrutinyStatus, BPS.AutoScrutinyDate, BPS.AutoScrutinyRemarks , Msg.LastModified,") _
                               .Append(" BPS.PaymentRemark, BPS.ConstructionPeriodRemark, BPS.CourtCasesRemark, BPS.MiscRejectionStatus, ") _
                               .Append(" BPS.MiscRejectionSubStatus, BPS.MiscRejectionRemark, BPS.RejectionType, BPS.IsMoved, BPS.QueueNumber, BPS.IsVisitedByMobile,  ") _
                               .Append(" TaxStatus, IsPrintProvided,BPS.IsPlotVerified, BPS.IsVerifyByDCRCell, BPS.IsDWGVerifyByOfficer,BPS.ScrutinyReceivedDate, BPS.ScrutinyMode,BPS.ScrutinySubStatus, RL.LocationName as LocationName ,BPS.IsWithdrawn,BPS.LastNotifyDate,BPS.RejectionMode") _
                               .Append(" FROM ").Append(msDataBaseName).Append(".").Append(clsDataAccessFunctions.DBUser).Append("Message Msg ") _
                               .Append("INNER JOIN ").Append(msDataBaseName).Append(".").Append(clsDataAccessFunctions.DBUser).Append("Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId ") _
                               .Append("LEFT OUTER JOIN ").Append(msDataBaseName).Append(".").Append(clsDataAccessFunctions.DBUser).Append("OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id And Msg.MsgSrcClsId = OrgP.ClsId  ") _
                               .Append("LEFT OUTER JOIN ").Append(msTCDataBaseName).Append(".").Append(clsDataAccessFunctions.DBUser).Append("ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId ") _
                               .Append("LEFT OUTER JOIN ").Append(msTCDataBaseName).Append(".").Append(clsDataAccessFunctions.DBUser).Append("BP_Proposal_Status BPS ON BPS.ProposalID = PROP.ProposalID ") _
                               .Append("LEFT Outer JOIN Record$Location RL ON RL.LocationId = PROP.AreaCode ") _
                               .Append("WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")

        If piMsgTypId <> -1 Then
            lsSQL.Append(" AND Msg.MsgTypId = ") _
                .Append(piMsgTypId)
        End If
        If piMsgSubTypId <> -1 Then
            lsSQL.Append(" AND Msg.MsgSubTypId = ") _
                .Append(piMsgSubTypId)
        End If
        If plDeveloperId <> -1 Then
            ' plDeveloperId is appended as a bare number to a comparison with PROP.DeveloperName,
            ' and -1 skips it.
            lsSQL.Append(" AND PROP.DeveloperName = ") _
                .Append(plDeveloperId)
        End If


        If psState <> "" Then
            lsSQL.Append(" AND Msg.State IN (") _
                .Append(psState).Append(") ")
        End If

        ' Uses the same stream selection as the other listings. The category column gets the
        ' stream number, and psFinalState restricts that stream's sub-status column.
        If psSubState > 0 Then
            If psSubState = enProposalScrutiny.Document Then
                lsSQL.Append(" AND BPS.DocStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.DocSubStatus IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.Drawing Then
                lsSQL.Append(" AND BPS.DwgStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.DwgSubStatus IN (").Append(clsFunctions.GetQuoteForIn(psFinalState)).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.SiteVisit Then
                lsSQL.Append(" AND BPS.SiteStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.SiteSubStatus IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.Payment Then
                lsSQL.Append(" AND BPS.PaymentStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.PaymentSubStatus IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.Other Then
                lsSQL.Append(" AND BPS.OtherStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.OtherSubStatus IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.ConstructionPeriod Then
                lsSQL.Append(" AND BPS.ConstructionPeriodStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.ConstructionPeriodStatus IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.CourtCases Then
                lsSQL.Append(" AND BPS.CourtCasesStatus  IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.CourtCasesStatus  IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.OwnershipVerification Then
                lsSQL.Append(" AND BPS.OwnershipVerificationStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.OwnershipVerificationStatus IN (").Append(psFinalState).Append(") ")
                End If
            ElseIf psSubState = enProposalScrutiny.MiscRejection Then
                lsSQL.Append(" AND BPS.MiscRejectionStatus IN (").Append(psSubState).Append(") ")
                If psFinalState <> "" Then
                    lsSQL.Append(" AND BPS.MiscRejectionSubStatus IN (").Append(psFinalState).Append(") ")
                End If
            End If
        End If

        ' Combined with any psFinalState on OtherSubStatus, so a row must be in both lists.
        If Trim(psOtherSubStatus) <> "" Then
            lsSQL.Append(" AND BPS.OtherSubStatus IN (").Append(psOtherSubStatus).Append(") ")
        End If
        If psBCPNOLike.Trim() <> "" Or psTEMPNoLike <> "" Or psAutoDCRRunKey <> "" Then
            If psBCPNOLike.Trim() <> "" Then
                If psTEMPNoLike.Trim() <> "" Then
                    If psAutoDCRRunKey.Trim() <> "" Then
                        lsSQL.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim() & "%' OR  PROP.TEMPNO Like '%" & psTEMPNoLike.Trim() & "%' OR PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim() & "%' ) ")
                    Else
                        lsSQL.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim() & "%' OR  PROP.TEMPNO Like '%" & psTEMPNoLike.Trim() & "%' ) ")
                    End If
                Else
                    If psAutoDCRRunKey.Trim() <> "" Then
                        lsSQL.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim() & "%' OR PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim() & "%' ) ")
                    Else
                        lsSQL.Append(" AND ( PROP.BCPNO Like '%" & psBCPNOLike.Trim() & "%' ) ")
                    End If
                End If
            ElseIf psTEMPNoLike.Trim() <> "" Then
                If psAutoDCRRunKey.Trim() <> "" Then
                    lsSQL.Append(" AND ( PROP.TEMPNO Like '%" & psTEMPNoLike.Trim() & "%' OR PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim() & "%' ) ")
                Else
                    lsSQL.Append(" AND ( PROP.TEMPNO Like '%" & psTEMPNoLike.Trim() & "%' ) ")
                End If
            ElseIf psAutoDCRRunKey.Trim() <> "" Then
                lsSQL.Append(" AND ( PROP.AutoDCRRunKey Like '%" & psAutoDCRRunKey.Trim() & "%' ) ")
            End If
        End If
        ' Matched with LIKE and no added wildcards, and skipped when empty.
        If psCaseTrack <> "" Then
            lsSQL.Append(" AND PROP.CaseTrack Like '" & psCaseTrack & "'")
        End If
        ' The sort column is inserted as given. DESC applies when pbSortAscending is False.
        If psSortBy <> "" Then
            lsSQL.Append(" Order By ").Append(psSortBy)
            If Not pbSortAscending Then
                lsSQL.Append(" DESC ")
            End If
        End If
        Return (clsDataAccessFunctions.GetData(lsSQL.ToString(), , , "DataSource").Tables(0))
    End Function

    ''' <summary>
    ''' Finds messages pending with any post of one designation whose flow inward date falls on or
    ''' before a cutoff piNoOfDays back, pushed further back by the count getHoliday returns. It
    ''' first gathers the PostIDs of everyone with that designation, then sizes the window, then
    ''' runs the message query. If no person has the designation, or an error is logged, the
    ''' function ends without a Return and yields Nothing.
    ''' </summary>
    Public Shared Function GetAllPendingFiles(ByVal piDesignationId As Integer, ByVal psState As String, ByVal piMsgTypId As Integer, ByVal piMsgSubTypId As Integer, ByVal piNoOfDays As Integer, ByVal enDocumentFlag As enDocument) As DataTable
        ' lsTagrtPostId starts as Nothing. String concatenation treats it as empty on the first
        ' pass through the loop.
        Dim lsSQL As New StringBuilder(350), lsTagrtPostId As String, strSQL As String
        Dim pobjDataSet As DataSet, ldDate As Date, ldtStartDate As Date, ldtEndDate As Date
        Dim liNumberOfDaysToAdd As Integer, liLoop As Integer
        Try

            ' Person rows are read through GetData's default connection.
            strSQL = "Select PostID from Person Where DesignID=" & piDesignationId
            pobjDataSet = clsDataAccessFunctions.GetData(strSQL)
            If pobjDataSet.Tables(0).Rows.Count > 0 Then
                ' Builds a comma list: PostIds 7, 9 and 12 give "7,9,12,", and the trailing comma
                ' is removed just below.
                For liLoop = 0 To pobjDataSet.Tables(0).Rows.Count - 1
                    lsTagrtPostId = lsTagrtPostId & pobjDataSet.Tables(0).Rows(liLoop).Item("PostId") & ","
                Next liLoop
                If Len(lsTagrtPostId) > 0 Then
                    lsTagrtPostId = lsTagrtPostId.Remove(lsTagrtPostId.Length - 1, 1)
                End If

                ' The window starts piNoOfDays before now, keeping the current time of day.
                ldtStartDate = DateAdd(DateInterval.Day, -piNoOfDays, Now)
                ldtEndDate = Now

                strSQL = ""
                ' getHoliday's scalar result is used as a day count, and the function is called
                ' with DBUser as its schema prefix. Example: piNoOfDays 5 puts the start at now-5.
                ' A result of 2 moves it to now-7, and the second call below checks only now-7 to
                ' now-5. A result of 1 there gives now-8. Only these two rounds are made.
                strSQL = "Select " + clsDataAccessFunctions.DBUser + "getHoliday('" & ldtStartDate & "','" & ldtEndDate & "')"
                liNumberOfDaysToAdd = clsDataAccessFunctions.GetValue(strSQL)
                If liNumberOfDaysToAdd > 0 Then
                    ldDate = ldtStartDate
                    ldtStartDate = DateAdd(DateInterval.Day, -liNumberOfDaysToAdd, ldDate)


                    strSQL = ""
                    ' The second call covers only the span just added, from the new start back to
                    ' the previous start, and names the dbo schema directly.
                    strSQL = "Select dbo.getHoliday('" & ldtStartDate & "','" & ldDate & "')"
                    liNumberOfDaysToAdd = clsDataAccessFunctions.GetValue(strSQL)
                    If liNumberOfDaysToAdd > 0 Then
                        ldtStartDate = DateAdd(DateInterval.Day, -liNumberOfDaysToAdd, ldtStartDate)
                    End If
                End If

                ' The proposal, annexure and status tables are qualified with the TCDataSource
                ' database name, while the message tables stay unqualified for the DataSource
                ' connection. ResponderActive IN ('1','2') always applies.
                lsSQL.Append("SELECT  ").Append(" Msg.MsgSrcId ") _
                               .Append(", MsgDocument.DocId, ") _
                               .Append(" MT.TargetId,MT.TARGETPOSTID, MT.ResponderActive ") _
                               .Append(",MF.FlowId, MF.InwardNo, MF.OutwardNo,MF.InwardDate,MF.OutwardDate ") _
                          .Append(",MF.MsgFlowSrcClsId,MF.MsgFlowSrcId, ").Append(" Prop.ProposalId, MsgDocument.Currentsequence").Append(" FROM Message Msg ") _
                               .Append("INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId ") _
                               .Append("LEFT OUTER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID ") _
                               .Append("LEFT OUTER JOIN OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id And Msg.MsgSrcClsId = OrgP.ClsId  ") _
                              .Append("LEFT OUTER JOIN " & clsFunctions.GetDatabaseName("TCDataSource") & "." & clsDataAccessFunctions.DBUser & "ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId ") _
                              .Append("LEFT OUTER JOIN " & clsFunctions.GetDatabaseName("TCDataSource") & "." & clsDataAccessFunctions.DBUser & "BP_Proposal_AnnexureA1 PropA1 ON PropA1.ProposalId=PROP.ProposalID ") _
                              .Append("LEFT OUTER JOIN " & clsFunctions.GetDatabaseName("TCDataSource") & "." & clsDataAccessFunctions.DBUser & "BP_Proposal_Status BPS ON BPS.ProposalID = PROP.ProposalID ") _
                               .Append("LEFT OUTER JOIN Message_Flow_Target MT ON Msg.MsgID = MT.MsgID AND MF.FlowId = MT.FlowId ") _
                               .Append("LEFT OUTER JOIN Person P ON P.PersonId = PROP.ArchitectId ") _
                               .Append("WHERE MsgClsId = 6 AND MsgSubClsId = 1 And MT.ResponderActive IN ('1','2') ")

                ' -1 leaves the type or sub-type open.
                If piMsgTypId <> -1 Then
                    lsSQL.Append(" AND Msg.MsgTypId = ") _
                        .Append(piMsgTypId)
                End If
                If piMsgSubTypId <> -1 Then
                    lsSQL.Append(" AND Msg.MsgSubTypId = ") _
                        .Append(piMsgSubTypId)
                End If
                If psState <> "" Then
                    lsSQL.Append(" AND Msg.State IN (") _
                        .Append(psState).Append(") ")
                End If
                ' The cutoff's time is replaced with 00:00:00.000, so the bound is midnight at the
                ' start of the cutoff day and messages inward later that day are excluded.
                If ldtStartDate <> #1/1/1900# Then
                    lsSQL.Append(" AND MF.InwardDate <= ").Append(clsFunctions.GetQuote(ldtStartDate.ToString("MM-dd-yyyy 00:00:00.000")))
                End If
                ' Restricts flow targets to the designation's posts gathered above.
                If lsTagrtPostId.Trim() <> "" Then
                    lsSQL.Append(" AND MT.TARGETPOSTID IN (").Append(lsTagrtPostId).Append(" ) ")
                End If

                ' Each member adds the DocSubStatus literal equal to its own enum value. A number
                ' with no member adds no document filter.
                If enDocumentFlag = enDocument.Document_Not_Recieve Then
                    lsSQL.Append(" AND BPS.DocSubStatus =0")

                ElseIf enDocumentFlag = enDocument.Document_Recieve Then
                    lsSQL.Append(" AND BPS.DocSubStatus =1")

                ElseIf enDocumentFlag = enDocument.Document_Verified Then
                    lsSQL.Append(" AND BPS.DocSubStatus =3")

                ElseIf enDocumentFlag = enDocument.Document_Send Then
                    lsSQL.Append(" AND BPS.DocSubStatus =4")

                ElseIf enDocumentFlag = enDocument.Document_Not_Valid Then
                    lsSQL.Append(" AND BPS.DocSubStatus =2")

                End If

                ' Returned only inside the branch where the designation has people. The other
                ' paths fall through to Nothing.
                Return (clsDataAccessFunctions.GetData(lsSQL.ToString(), , , "DataSource").Tables(0))
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "Message", "BP_Proposal_Status", "GetAllPendingFiles", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts proposals of one case sub-type at one drawing sub-status whose message is in state 50
    ''' or 1. When piMsgId is set, only those whose message started earlier are counted, giving how
    ''' many such proposals precede that one by start date. Inner joins leave out proposals without
    ''' a status row or message. On error, the failure is logged and the Integer default 0 is
    ''' returned.
    ''' </summary>
    Public Function GetFilePandancy(ByVal piDwgSubStatus As Integer, ByVal piCaseSubType As Integer, Optional ByVal piMsgId As Integer = 0, Optional ByVal piMsgTypId As Integer = 0, Optional ByVal piMsgSubTypId As Integer = -1, Optional ByVal psIsPlotVerified As String = "", Optional ByVal psTaxStatus As String = "") As Integer
        Dim lsSQL As String, piCount As Integer

        Try
            lsSQL = "Select COUNT(BP.ProposalID) as Count From ELLANO_TemplateProposals BP Inner Join Message Msg On Msg.MsgId=BP.DocID " &
                    " Inner Join BP_Proposal_Status BPS On BPS.ProposalID=BP.ProposalID " &
                    " Where BP.CaseSubType=" & piCaseSubType & " And BPS.DwgSubStatus=" & piDwgSubStatus & " And Msg.State In (50,1) "
            If piMsgId > 0 Then
                ' If piMsgId names no message, the subquery yields NULL, no comparison is true,
                ' and the count is 0.
                lsSQL = lsSQL & " And Msg.StartDate < (Select StartDate From Message Where MsgId=" & piMsgId & ")"
            End If
            ' piMsgTypId filters only when positive, while piMsgSubTypId uses -1 as its off value,
            ' so a sub-type of 0 is still applied.
            If piMsgTypId > 0 Then
                lsSQL = lsSQL & " And Msg.msgTypId = " & piMsgTypId
            End If
            If piMsgSubTypId <> -1 Then
                lsSQL = lsSQL & " And Msg.MsgSubTypId = " & piMsgSubTypId
            End If
            ' Plot verification and tax status take ready lists, for example "0,1", and are
            ' skipped when blank.
            If Trim(psIsPlotVerified) <> "" Then
                lsSQL = lsSQL & " And BPS.IsPlotVerified IN ( " & psIsPlotVerified & ")"
            End If
            If Trim(psTaxStatus) <> "" Then
                lsSQL = lsSQL & " And BPS.TaxStatus IN ( " & psTaxStatus & ")"
            End If
            ' COUNT always returns exactly one row, so Rows(0) exists whenever the query itself
            ' succeeds.
            piCount = clsDataAccessFunctions.GetData(lsSQL.ToString(), , , "DataSource").Tables(0).Rows(0).Item("Count")
            Return piCount
        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_Proposal_Status", "GetFilePandancy", ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Lists proposals with their auto-scrutiny status and a folder path, on TCDataSource.
    ''' bGetSingleRecord limits the result to the first row under the chosen order and adds
    ''' QueueNumber to the columns. Errors are logged and Nothing is returned.
    ''' </summary>
    Public Function GetAllProposals_AutoScrutiny(Optional ByVal msScrutinyStatus As String = "", Optional ByVal bGetSingleRecord As Boolean = False, Optional ByVal psSortBy As String = " AutoScrutinyDate ", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal psQueueNumber As String = "") As DataSet
        Dim lsSQL As String
        Try
            ' The queue number is compared inside quotes, so it is escaped first.
            psQueueNumber = EscapeSqlText(psQueueNumber)
            If bGetSingleRecord Then
                ' Path joins FolderName and the run key with '/' after turning every '/' in the
                ' key into '_'. Example: "F1" and "A/15" give "F1/A_15". A NULL in either part
                ' makes Path NULL. "Where 1=1" lets every optional filter start with And.
                lsSQL = " Select Top 1 BP.ProposalID, CASE BP.BCPNO  WHEN '' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo , CaseType, RevNo, FolderName+'/'+Replace(AutoDCRRunKey,'/','_') as Path, AutoScrutinyStatus, AutoScrutinyDate, AutoScrutinyRemarks, QueueNumber From ELLANO_TEmplateProposals BP Inner Join BP_Proposal_Status BPS On BPS.ProposalId=BP.ProposalID Where 1=1 "
                If Trim(msScrutinyStatus) <> "" Then
                    ' The scrutiny status list is inserted as given, for example "0,2".
                    lsSQL = lsSQL & " And AutoScrutinyStatus IN (" & msScrutinyStatus & ")"
                End If

                If Trim(psQueueNumber) <> "" Then
                    ' The queue number must match exactly, with no wildcards added.
                    lsSQL = lsSQL & " And QueueNumber ='" & psQueueNumber & "'"
                End If
            Else
                ' Returns the same columns as the single-record form except QueueNumber.
                lsSQL = " Select BP.ProposalID, CASE BP.BCPNO  WHEN '' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo , CaseType, RevNo, FolderName+'/'+Replace(AutoDCRRunKey,'/','_') as Path, AutoScrutinyStatus, AutoScrutinyDate, AutoScrutinyRemarks From ELLANO_TEmplateProposals BP Inner Join BP_Proposal_Status BPS On BPS.ProposalId=BP.ProposalID Where 1=1 "
                If Trim(msScrutinyStatus) <> "" Then
                    lsSQL = lsSQL & " And AutoScrutinyStatus IN (" & msScrutinyStatus & ")"
                End If

                If Trim(psQueueNumber) <> "" Then
                    lsSQL = lsSQL & " And QueueNumber ='" & psQueueNumber & "'"
                End If
            End If
            ' TOP 1 is applied after ORDER BY. With the defaults, the single record is the one
            ' with the latest AutoScrutinyDate, and pbSortAscending True picks the earliest
            ' instead.
            If Not psSortBy = "" Then
                lsSQL = lsSQL & " Order By " & psSortBy
                If Not pbSortAscending Then
                    lsSQL += "  DESC "
                End If
            End If
            Return clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_Proposal_Status", "GetAllProposals_AutoScrutiny", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists proposals with their sanction CC number and date, architect, area and attachments, on
    ''' TCDataSource. Record_Attachments is left-joined on ReferenceId, so a proposal appears once
    ''' per attachment, or once with the Isnull defaults (0, '' and 01/01/1900) when it has none.
    ''' Person, Record$Location and Message are inner joins, so a proposal missing any of them is
    ''' left out. Errors are logged and Nothing is returned.
    ''' </summary>
    Public Function GetApprovedDwgProposals(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psAreaCode As String = "", Optional ByVal piMsgTypId As Integer = -1, Optional ByVal piMsgSubTypId As Integer = -1, Optional ByVal msFileNo As String = "", Optional ByVal psPlotNo As String = "", Optional ByVal psFinalPlotNo As String = "", Optional ByVal psHissaNo As String = "", Optional ByVal psTikaNo As String = "", Optional ByVal psGutNo As String = "", Optional ByVal psCTSNo As String = "", Optional ByVal psSortBy As String = " ApprovalDate ", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal psCAseTrack As String = "", Optional ByVal psProposalStatus As String = "", Optional ByVal psType As enOwnerType = enOwnerType.All, Optional ByVal psName As String = "", Optional ByVal piOtherSubStatus As Integer = -1, Optional ByVal bIncludeFastTrack As Boolean = False) As DataSet
        Dim lsSQL As String
        Try
            ' Values placed inside quotes below are escaped. Area code and proposal status remain
            ' ready lists.
            psCAseTrack = EscapeSqlText(psCAseTrack)
            msFileNo = EscapeSqlText(msFileNo)
            psPlotNo = EscapeSqlText(psPlotNo)
            psFinalPlotNo = EscapeSqlText(psFinalPlotNo)
            psHissaNo = EscapeSqlText(psHissaNo)
            psTikaNo = EscapeSqlText(psTikaNo)
            psGutNo = EscapeSqlText(psGutNo)
            psCTSNo = EscapeSqlText(psCTSNo)
            psName = EscapeSqlText(psName)

            ' getPropertyAddress is evaluated per returned row, so the cost grows with the
            ' attachment rows as well as the proposals.
            lsSQL = "Select Prop.ProposalId, CASE Prop.BCPNO  WHEN '' THEN Prop.TempNo  ELSE Prop.BCPNO END  AS FileNo, PROP.ApprovalDate, Isnull(TS.CCNo,'') as CCNo, Isnull(TS.CCDate,'01/01/1900') as CCDate, PROP.CaseType, Prop.OwnerFName,Prop.OwnerMName, Prop.OwnerLName, PROP.InwardDate as InwardDate, PROP.CaseTrack ,IsNull(Prop.ReservationID,0) as ReservationID, Prop.AutoDCRRunKey,isnull(Prop.ApplicantName, '') as ApplicantName, Prop.CaseSubType, isnull(Prop.ApplicantAddress, '') as ApplicantAddress, Prop.ProposedProject, P.Name as ArchitectName, PROP.PlotNo, PROP.FinalPlotNo,PROP.HissaNo,PROP.CTSNo,PROP.TikaNo,PROP.GutNo, PROP.FolderName, PROP.ArchitectId, PROP.CaseDept, PROP.ProposalStatus , Isnull(RA.ReferenceId,0) as ReferenceId, Isnull(RA.Attachment,'') as Attachment, Isnull(RA.AttachID,0) as AttachID, Isnull(AttachedOn,'01/01/1900') as AttachedOn, Isnull(RA.AttachedFileName,'') as AttachedFileName, Isnull(RA.Remarks,'') as Remarks, Isnull(RA.RecordType,'') as RecordType, Isnull(RA.AttachedBy,0) as AttachedBy, RL.LocationName as AreaName, PROP.PlotArea, dbo.getPropertyAddress(PROP.ProposalID) as PropertyAddress " &
                    "From ELLANO_TemplateProposals PROP " &
                    "Inner Join Message Msg On PROP.DocId=Msg.MsgId " &
                    "Inner Join Person P On P.PersonId=PROP.ArchitectId " &
                    " Inner Join Record$Location RL On RL.LocationId=PROP.AreaCode " &
                    " Left Outer Join BP_Proposal_Status BS On BS.Proposalid=PROP.Proposalid " &
                    " Left Outer Join ELLANO_TemplateSanctions TS On TS.ProposalId=PROP.Proposalid " &
                    " Left Outer Join Record_Attachments RA On RA.ReferenceId=PROP.ProposalId" &
                    " Where 1=1 "
            ' -1 leaves the message type and sub-type open.
            If piMsgTypId <> -1 Then
                lsSQL = lsSQL & " AND Msg.MsgTypId = " & piMsgTypId
            End If
            If piMsgSubTypId <> -1 Then
                lsSQL = lsSQL & " AND Msg.MsgSubTypId = " & piMsgSubTypId
            End If
            If Trim(psAreaCode) <> "" Then
                lsSQL = lsSQL & " AND PROP.AreaCode In (" & psAreaCode & ")"
            End If
            If Trim(psCAseTrack) <> "" Then
                ' The case track is wrapped as one quoted value, so input A,B becomes the single
                ' value 'A,B' and not two values.
                lsSQL = lsSQL & " AND PROP.CaseTrack In ('" & psCAseTrack & "')"
            End If
            If Trim(psProposalStatus) <> "" Then
                lsSQL = lsSQL & " AND PROP.ProposalStatus In (" & psProposalStatus & ")"
            End If
            If msFileNo.Trim() <> "" Then
                ' The file number is matched anywhere in BCPNO only. TempNo is not searched, even
                ' though FileNo shows it when BCPNO is empty.
                lsSQL = lsSQL & " AND PROP.BCPNO Like '%" & msFileNo.Trim() & "%'"
            End If
            If psPlotNo.Trim() <> "" Then
                lsSQL = lsSQL & "  AND PROP.PlotNo Like '" & psPlotNo.Trim() & "%'"
            End If
            If psFinalPlotNo.Trim() <> "" Then
                lsSQL = lsSQL & "  AND PROP.FinalPlotNo Like '" & psFinalPlotNo.Trim() & "%'"
            End If
            If psHissaNo.Trim() <> "" Then
                lsSQL = lsSQL & " AND PROP.HissaNo Like '" & psHissaNo.Trim() & "%'"
            End If
            If psTikaNo.Trim() <> "" Then
                lsSQL = lsSQL & " AND PROP.TikaNo Like '" & psTikaNo.Trim() & "%'"
            End If
            If psGutNo.Trim() <> "" Then
                lsSQL = lsSQL & "  AND PROP.GutNo Like '" & psGutNo.Trim() & "%'"
            End If
            If psCTSNo.Trim() <> "" Then
                lsSQL = lsSQL & "  AND PROP.CTSNo Like '" & psCTSNo.Trim() & "%'"
            End If
            ' -1 skips the test. Any other value must equal OtherSubStatus, which also removes
            ' proposals without a status row.
            If piOtherSubStatus <> -1 Then
                lsSQL = lsSQL & " AND BS.OtherSubStatus In (" & piOtherSubStatus & ")"
            End If
            ' With bIncludeFastTrack, only proposals with a non-empty FastTrackNo remain. A NULL
            ' fails the <> test and is excluded too.
            If bIncludeFastTrack Then
                lsSQL = lsSQL & "  AND PROP.FastTrackNo <>'' "
            End If
            ' For Owner the name is a prefix of the first, middle or last name, so "Ab" matches
            ' any of the three. For Architect it is a prefix of ArchitectTypeName. A blank name
            ' adds nothing.
            If psType <> enOwnerType.All Then
                If psType = enOwnerType.Architect Then
                    If Trim(psName) <> "" Then
                        lsSQL = lsSQL & "  AND PROP.ArchitectTypeName Like '" & psName.Trim() & "%'"
                    End If
                ElseIf psType = enOwnerType.Owner Then
                    If Trim(psName) <> "" Then
                        lsSQL = lsSQL & " AND ((PROP.OwnerFName Like '" & psName.Trim() & "%' ) OR (PROP.OwnerMName Like '" & psName.Trim() & "%' ) OR (PROP.OwnerLName Like '" & psName.Trim() & "%' ))"
                    End If
                End If
            End If
            ' Approval dates are widened to whole days, and #1/1/1900# means no bound.
            If pdtFromDate <> #1/1/1900# Then
                lsSQL = lsSQL & " AND PROP.ApprovalDate >= " & clsFunctions.GetQuote(pdtFromDate.ToString("MM-dd-yyyy 00:00:00.000"))
            End If
            If pdtToDate <> #1/1/1900# Then
                lsSQL = lsSQL & " AND PROP.ApprovalDate <= " & clsFunctions.GetQuote(pdtToDate.ToString("MM-dd-yyyy 23:59:59.000"))
            End If
            ' The sort column is inserted as given. DESC applies when pbSortAscending is False,
            ' which is the default.
            If Not psSortBy = "" Then
                lsSQL = lsSQL & " Order By " & psSortBy
                If Not pbSortAscending Then
                    lsSQL += "  DESC "
                End If
            End If

            Return clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_Proposal_Status", "GetApprovedDwgProposals", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same listing as GetApprovedDwgProposals, but the certificate comes from
    ''' ELLANO_PlintCertificate. PCCNo and PCCDate are aliased to CCNo and CCDate so both results
    ''' share column names, and ApplicationType is added. ProposalId is not selected, and there are
    ''' no other-sub-status or fast-track filters. Errors are logged and Nothing is returned.
    ''' </summary>
    Public Function GetApprovedOCCProposals(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psAreaCode As String = "", Optional ByVal piMsgTypId As Integer = -1, Optional ByVal piMsgSubTypId As Integer = -1, Optional ByVal msFileNo As String = "", Optional ByVal psPlotNo As String = "", Optional ByVal psFinalPlotNo As String = "", Optional ByVal psHissaNo As String = "", Optional ByVal psTikaNo As String = "", Optional ByVal psGutNo As String = "", Optional ByVal psCTSNo As String = "", Optional ByVal psSortBy As String = " ApprovalDate ", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal psCAseTrack As String = "", Optional ByVal psProposalStatus As String = "", Optional ByVal psType As enOwnerType = enOwnerType.All, Optional ByVal psName As String = "") As DataSet
        Dim lsSQL As String
        Try
            ' Values placed inside quotes are escaped, as in the drawing listing.
            psCAseTrack = EscapeSqlText(psCAseTrack)
            msFileNo = EscapeSqlText(msFileNo)
            psPlotNo = EscapeSqlText(psPlotNo)
            psFinalPlotNo = EscapeSqlText(psFinalPlotNo)
            psHissaNo = EscapeSqlText(psHissaNo)
            psTikaNo = EscapeSqlText(psTikaNo)
            psGutNo = EscapeSqlText(psGutNo)
            psCTSNo = EscapeSqlText(psCTSNo)
            psName = EscapeSqlText(psName)

            ' As in the drawing listing, the left join to Record_Attachments yields one row per
            ' attachment.
            lsSQL = "Select CASE Prop.BCPNO  WHEN '' THEN Prop.TempNo  ELSE Prop.BCPNO END  AS FileNo, PROP.ApprovalDate, Isnull(TS.PCCNo,'') as CCNo, Isnull(TS.PCCDate,'01/01/1900') as CCDate, TS.ApplicationType, PROP.CaseType, Prop.OwnerFName,Prop.OwnerMName, Prop.OwnerLName, PROP.InwardDate as InwardDate, PROP.CaseTrack ,IsNull(Prop.ReservationID,0) as ReservationID, Prop.AutoDCRRunKey,isnull(Prop.ApplicantName, '') as ApplicantName, Prop.CaseSubType, isnull(Prop.ApplicantAddress, '') as ApplicantAddress, Prop.ProposedProject, P.Name as ArchitectName, PROP.PlotNo, PROP.FinalPlotNo,PROP.HissaNo,PROP.CTSNo,PROP.TikaNo,PROP.GutNo, PROP.FolderName, PROP.ArchitectId, PROP.CaseDept, PROP.ProposalStatus , Isnull(RA.ReferenceId,0) as ReferenceId, Isnull(RA.Attachment,'') as Attachment, Isnull(RA.AttachID,0) as AttachID, Isnull(AttachedOn,'01/01/1900') as AttachedOn, Isnull(RA.AttachedFileName,'') as AttachedFileName, Isnull(RA.Remarks,'') as Remarks, Isnull(RA.RecordType,'') as RecordType, Isnull(RA.AttachedBy,0) as AttachedBy, RL.LocationName as AreaName, PROP.PlotArea, dbo.getPropertyAddress(PROP.ProposalID) as PropertyAddress " &
                    "From ELLANO_TemplateProposals PROP " &
                    "Inner Join Message Msg On PROP.DocId=Msg.MsgId " &
                    "Inner Join Person P On P.PersonId=PROP.ArchitectId " &
                    " Inner Join Record$Location RL On RL.LocationId=PROP.AreaCode " &
                    " Left Outer Join BP_Proposal_Status BS On BS.Proposalid=PROP.Proposalid " &
                    " Left Outer Join ELLANO_PlintCertificate TS On TS.ProposalId=PROP.Proposalid " &
                    " Left Outer Join Record_Attachments RA On RA.ReferenceId=PROP.ProposalId" &
                    " Where 1=1 "
            If piMsgTypId <> -1 Then
                lsSQL = lsSQL & " AND Msg.MsgTypId = " & piMsgTypId
            End If
            If piMsgSubTypId <> -1 Then
                lsSQL = lsSQL & " AND Msg.MsgSubTypId = " & piMsgSubTypId
            End If
            If Trim(psAreaCode) <> "" Then
                lsSQL = lsSQL & " AND PROP.AreaCode In (" & psAreaCode & ")"
            End If
            If Trim(psCAseTrack) <> "" Then
                lsSQL = lsSQL & " AND PROP.CaseTrack In ('" & psCAseTrack & "')"
            End If
            If Trim(psProposalStatus) <> "" Then
                lsSQL = lsSQL & " AND PROP.ProposalStatus In (" & psProposalStatus & ")"
            End If
            If msFileNo.Trim() <> "" Then
                lsSQL = lsSQL & " AND PROP.BCPNO Like '%" & msFileNo.Trim() & "%'"
            End If
            If psPlotNo.Trim() <> "" Then
                lsSQL = lsSQL & "  AND PROP.PlotNo Like '" & psPlotNo.Trim() & "%'"
            End If
            If psFinalPlotNo.Trim() <> "" Then
                lsSQL = lsSQL & "  AND PROP.FinalPlotNo Like '" & psFinalPlotNo.Trim() & "%'"
            End If
            If psHissaNo.Trim() <> "" Then
                lsSQL = lsSQL & " AND PROP.HissaNo Like '" & psHissaNo.Trim() & "%'"
            End If
            If psTikaNo.Trim() <> "" Then
                lsSQL = lsSQL & " AND PROP.TikaNo Like '" & psTikaNo.Trim() & "%'"
            End If
            If psGutNo.Trim() <> "" Then
                lsSQL = lsSQL & "  AND PROP.GutNo Like '" & psGutNo.Trim() & "%'"
            End If
            If psCTSNo.Trim() <> "" Then
                lsSQL = lsSQL & "  AND PROP.CTSNo Like '" & psCTSNo.Trim() & "%'"
            End If
            ' The name filter works as in GetApprovedDwgProposals: a prefix over the owner names
            ' or ArchitectTypeName, skipped for All.
            If psType <> enOwnerType.All Then
                If psType = enOwnerType.Architect Then
                    If Trim(psName) <> "" Then
                        lsSQL = lsSQL & "  AND PROP.ArchitectTypeName Like '" & psName.Trim() & "%'"
                    End If
                ElseIf psType = enOwnerType.Owner Then
                    If Trim(psName) <> "" Then
                        lsSQL = lsSQL & " AND ((PROP.OwnerFName Like '" & psName.Trim() & "%' ) OR (PROP.OwnerMName Like '" & psName.Trim() & "%' ) OR (PROP.OwnerLName Like '" & psName.Trim() & "%' ))"
                    End If
                End If
            End If
            ' Approval dates are widened to whole days, and #1/1/1900# means no bound.
            If pdtFromDate <> #1/1/1900# Then
                lsSQL = lsSQL & " AND PROP.ApprovalDate >= " & clsFunctions.GetQuote(pdtFromDate.ToString("MM-dd-yyyy 00:00:00.000"))
            End If
            If pdtToDate <> #1/1/1900# Then
                lsSQL = lsSQL & " AND PROP.ApprovalDate <= " & clsFunctions.GetQuote(pdtToDate.ToString("MM-dd-yyyy 23:59:59.000"))
            End If
            If Not psSortBy = "" Then
                lsSQL = lsSQL & " Order By " & psSortBy
                If Not pbSortAscending Then
                    lsSQL += "  DESC "
                End If
            End If

            Return clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_Proposal_Status", "GetApprovedOCCProposals", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the BCPNO of proposals with the given statuses, case track "RT" and message mode.
    ''' They must have an ELLANO_TemplateSanctions row when the sub-type is 0, or an
    ''' ELLANO_PlintCertificate row otherwise, optionally dated on or after pdtFromDate. piStatus is
    ''' a ready list. Errors are logged and Nothing is returned.
    ''' </summary>
    Public Function CheckScanCopyAttached(ByVal pdtFromDate As Date, ByVal piStatus As String, ByVal piTargetPostId As Integer, ByVal piMessageMode As Integer, Optional ByVal piMsgTypId As Integer = -1, Optional ByVal piMsgSubTypId As Integer = -1, Optional ByVal piArchitectId As Integer = 0, Optional ByVal penAuthorityType As enAuthorityType = enAuthorityType.Officer) As DataSet
        Dim lsSQL As String, lobjDataset As DataSet
        Try
            If penAuthorityType = enAuthorityType.Officer Then
                lsSQL = "Select Prop.BCPNO  " & " From ELLANO_TemplateProposals PROP " _
            & "Inner Join Message Msg On PROP.DocId=Msg.MsgId "
                ' Sub-type 0 selects the sanctions table and CCDate. The later "<> -1" test then
                ' also adds MsgSubTypId = 0.
                If piMsgSubTypId = 0 Then
                    ' The correlated TOP 1 keeps only each message's highest FlowID, so the post
                    ' filter below tests only the latest flow target.
                    lsSQL = lsSQL & "Inner Join ELLANO_TemplateSanctions TC On TC.ProposalId=PROP.ProposalId " _
                        & "Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " _
                        & "Where MFT.FLOWID IN ( select Top 1 (FlowID) From Message_Flow_Target MT  Where MT.MSGID=msg.MSGID Order By FlowID DESC) And Prop.ProposalStatus IN (" & piStatus & ")" _
                        & " And Prop.CaseTrack = " & clsFunctions.GetQuote("RT")
                Else
                    lsSQL = lsSQL & "Inner Join ELLANO_PlintCertificate TC On TC.ProposalId=PROP.ProposalId " _
                       & "Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " _
                       & "Where MFT.FLOWID IN ( select Top 1 (FlowID) From Message_Flow_Target MT  Where MT.MSGID=msg.MSGID Order By FlowID DESC) And Prop.ProposalStatus IN (" & piStatus & ")" _
                       & " And Prop.CaseTrack = " & clsFunctions.GetQuote("RT")
                End If

                ' Message mode is always constrained, since piMessageMode has no off value.
                lsSQL = lsSQL & " And Msg.MessageMode=" & piMessageMode
                If piMsgTypId <> -1 Then
                    lsSQL = lsSQL & " AND Msg.MsgTypId = " & piMsgTypId
                End If
                If piMsgSubTypId <> -1 Then
                    lsSQL = lsSQL & " AND Msg.MsgSubTypId = " & piMsgSubTypId
                End If
                ' A piTargetPostId of 0 or less skips the post filter and keeps every latest
                ' target.
                If piTargetPostId > 0 Then
                    lsSQL = lsSQL & " And MFT.TargetPostId IN (" & piTargetPostId & ")"
                End If
                ' A piArchitectId of 0 or less skips the architect filter.
                If piArchitectId > 0 Then
                    lsSQL = lsSQL & " And PROP.ArchitectId IN (" & piArchitectId & ")"
                End If

                ' The date column follows the table chosen above: CCDate for sanctions, PCCDate
                ' otherwise.
                If piMsgSubTypId = 0 Then
                    If pdtFromDate <> #1/1/1900# Then
                        lsSQL = lsSQL & " AND TC.CCDate >= " & clsFunctions.GetQuote(pdtFromDate.ToString("MM-dd-yyyy 00:00:00.000"))
                    End If
                Else
                    If pdtFromDate <> #1/1/1900# Then
                        lsSQL = lsSQL & " AND TC.PCCDate >= " & clsFunctions.GetQuote(pdtFromDate.ToString("MM-dd-yyyy 00:00:00.000"))
                    End If
                End If

                lobjDataset = clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource")
            Else
                ' The architect form has no flow-target join, so no target post can be applied
                ' even though piTargetPostId is still passed.
                If piMsgSubTypId = 0 Then
                    lsSQL = "Select Prop.BCPNO  " & " From ELLANO_TemplateProposals PROP " _
                    & "Inner Join Message Msg On PROP.DocId=Msg.MsgId " _
                    & "Inner Join ELLANO_TemplateSanctions TC On TC.ProposalId=PROP.ProposalId " _
                    & "Where" _
                    & " Prop.ProposalStatus IN (" & piStatus & ")" _
                    & " And Prop.CaseTrack = " & clsFunctions.GetQuote("RT")
                Else
                    lsSQL = "Select Prop.BCPNO  " & " From ELLANO_TemplateProposals PROP " _
                   & "Inner Join Message Msg On PROP.DocId=Msg.MsgId " _
                   & "Inner Join ELLANO_PlintCertificate TC On TC.ProposalId=PROP.ProposalId " _
                   & "Where" _
                   & " Prop.ProposalStatus IN (" & piStatus & ")" _
                   & " And Prop.CaseTrack = " & clsFunctions.GetQuote("RT")

                End If

                ' The architect form shares the officer form's message-mode, type, sub-type,
                ' architect and date filters.
                lsSQL = lsSQL & " And Msg.MessageMode=" & piMessageMode
                If piMsgTypId <> -1 Then
                    lsSQL = lsSQL & " AND Msg.MsgTypId = " & piMsgTypId
                End If
                If piMsgSubTypId <> -1 Then
                    lsSQL = lsSQL & " AND Msg.MsgSubTypId = " & piMsgSubTypId
                End If
                If piArchitectId > 0 Then
                    lsSQL = lsSQL & " And PROP.ArchitectId IN (" & piArchitectId & ")"
                End If
                If piMsgSubTypId = 0 Then
                    If pdtFromDate <> #1/1/1900# Then
                        lsSQL = lsSQL & " AND TC.CCDate >= " & clsFunctions.GetQuote(pdtFromDate.ToString("MM-dd-yyyy 00:00:00.000"))
                    End If
                Else
                    If pdtFromDate <> #1/1/1900# Then
                        lsSQL = lsSQL & " AND TC.PCCDate >= " & clsFunctions.GetQuote(pdtFromDate.ToString("MM-dd-yyyy 00:00:00.000"))
                    End If
                End If

                lobjDataset = clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource")
            End If

            Return lobjDataset

        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_Proposal_Status", "CheckScanCopyAttached", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Finds the message of the given type and sub-type linked to a proposal through
    ''' BP_ProposalMessages and returns the first MsgId, or 0 when none matches. On error, the
    ''' failure is logged and the Integer default 0 is returned as well. It runs through GetData's
    ''' default connection.
    ''' </summary>
    Public Function GetProcessMessageId(ByVal piMsgTypId As Integer, ByVal piMsgSubTypId As Integer, ByVal piProposalId As Integer) As Integer
        Dim objDs As DataSet, lsSQL As String
        Try
            lsSQL = "Select MsgId From Message Msg Inner Join  BP_ProposalMessages BP On BP.MessageId=Msg.MsgId Where MsgTypId=" & piMsgTypId & " and MsgSubtypId=" & piMsgSubTypId & " And ProposalId=" & piProposalId

            objDs = clsDataAccessFunctions.GetData(lsSQL)
            If objDs.Tables(0).Rows.Count > 0 Then
                ' If several messages match, the first row returned wins.
                Return objDs.Tables(0).Rows(0).Item("MsgId")
            Else
                Return 0
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_Proposal_Status", "GetProcessMessageId", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists proposals with their signing flags and LastSignedOn, oldest approval first. Inner
    ''' joins to the status row and BP_SanctionDetails leave out a proposal lacking either. The
    ''' signing flags must match exactly, and the status and date ranges are optional. It runs
    ''' through GetData's default connection. Errors are logged and Nothing is returned.
    ''' </summary>
    Public Function GetSignedProposalList(ByVal piCertificateSinged As Integer, ByVal piDrawingSigned As Integer, Optional ByVal piProposalStatus As Integer = 0, Optional ByVal pdtLastSignedOnFromDate As Date = #1/1/1900#, Optional ByVal pdtLastSignedOnToDate As Date = #1/1/1900#, Optional ByVal pdtApprovalDateFromDate As Date = #1/1/1900#, Optional ByVal pdtApprovalDateToDate As Date = #1/1/1900#) As DataSet
        Dim lobjDs As DataSet, lsSQL As String
        Try
            lsSQL = "Select BP.ProposalID, BP.DocID,  ApprovalDate , FolderName, AutoDCRRunKey, IsCertificateSigned, " _
                    & " CASE BP.BCPNO  WHEN '' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo, ProposalStatus, IsDrawingSigned, LastSignedOn" _
                    & " From ELLANO_TemplateProposals BP Inner Join BP_Proposal_Status BPS On BP.ProposalID=BPS.ProposalID " _
                    & "Inner Join BP_SanctionDetails SAC On BP.ProposalID=SAC.ProposalID " _
                    & "Where IsCertificateSigned=" & piCertificateSinged & " and IsDrawingSigned=" & piDrawingSigned
            ' A piProposalStatus of 0 or less skips the status filter.
            If piProposalStatus > 0 Then
                lsSQL = lsSQL & " And BP.ProposalStatus=" & piProposalStatus
            End If
            ' Approval and last-signed dates are widened to whole days, and #1/1/1900# means no
            ' bound.
            If pdtApprovalDateFromDate <> #1/1/1900# Then
                lsSQL = lsSQL & " AND ApprovalDate >= " & clsFunctions.GetQuote(pdtApprovalDateFromDate.ToString("MM-dd-yyyy 00:00:00.000"))
            End If

            If pdtApprovalDateToDate <> #1/1/1900# Then
                lsSQL = lsSQL & " AND ApprovalDate <=" & clsFunctions.GetQuote(pdtApprovalDateToDate.ToString("MM-dd-yyyy 23:59:59.000"))
            End If
            If pdtLastSignedOnFromDate <> #1/1/1900# Then
                lsSQL = lsSQL & " AND LastSignedOn >= " & clsFunctions.GetQuote(pdtLastSignedOnFromDate.ToString("MM-dd-yyyy 00:00:00.000"))
            End If

            If pdtLastSignedOnToDate <> #1/1/1900# Then
                lsSQL = lsSQL & " AND LastSignedOn <=" & clsFunctions.GetQuote(pdtLastSignedOnToDate.ToString("MM-dd-yyyy 23:59:59.000"))
            End If
            ' The order is always ascending by approval date, as this method takes no sort
            ' arguments.
            lsSQL = lsSQL & " Order By ApprovalDate ASC "
            lobjDs = clsDataAccessFunctions.GetData(lsSQL)
            Return lobjDs
        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "BP_Proposal_Status", "aydata", ex.Message)
        End Try
    End Function
#End Region

End Class
