Option Strict Off
Imports System.Text
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
''' <summary>
''' Holds one challan row from BPTMC_TemplateChallan as properties, and holds the SQL that inserts,
''' updates, deletes and queries challans. The Get methods load the first row they return into this
''' object through Ini_CALRERAChallan. The create and update paths write the current property values
''' and then adjust the proposal's payment sub-status. Challan budget details are kept in
''' BUDGETDETAILS and written through CALRERABudgetChallanDetails.
''' </summary>
Public Class CALRERAChallan

#Region "Enumerations"

    ''' <summary>
    ''' Values are stored as integers in the ChallanStatus column. AllChallans is used by the Get
    ''' methods to mean "no status filter". Draft rows are left out of GetChallanRecord unless the
    ''' caller asks for drafts. Status 0 (UnPaid) is the only status that DeleteChallan and
    ''' DeleteUnPaidChallan will remove.
    ''' </summary>
    Public Enum ChallanStatusEnum
        None = -1
        UnPaid = 0
        Paid = 1
        AllChallans = 2
        Reconcilation = 3
        Partially_Paid = 4
        Draft = 5       'Challan Entry Only
    End Enum

    ''' <summary>
    ''' Action code passed to the history stored procedures by MakeChallanHistory and
    ''' MakeHistoryOfChallan.
    ''' </summary>
    Enum enChallanHistoryType
        None = 0
        Delete = 1
        Update = 2
    End Enum

#End Region
#Region "Variables"
    ''' <summary>
    ''' Set from the AddData result when a challan is created, or from a loaded row. Update and
    ''' delete statements use it as their key, and CreateBudget copies it into each budget detail.
    ''' </summary>
    Private mlChallanId As Long
    ''' <summary>
    ''' A value of 0 or less means the challan has no proposal. The insert then writes NULL, the
    ''' update filters on ChallanID alone, and the proposal status steps are skipped on update.
    ''' </summary>
    Private mlProposalID As Long
    ''' <summary>
    ''' These dates default to a sentinel value rather than to Date.MinValue. The query methods
    ''' treat a to-date whose year is not after 1900 as unset and replace it with today.
    ''' </summary>
    Private mdtCreatedOn As Date = #1/1/1900#
    Private mdtLastModified As Date = #1/1/1900#
    Private miCreatorClsId As Integer
    Private mlCreatorId As Long
    Private msChallanNo As String
    Private mdtChallandate As Date = #1/1/1900#
    Private msChallanType As String
    Private mdTotalChallanAmount As Double
    Private msPaymentMode As String
    Private msPayOrderNo As String
    Private msBranchName As String
    Private msBankName As String
    Private mdtVerificationDate As Date = #1/1/1900#
    ''' <summary>
    ''' An enum field starts at 0, so a new object is UnPaid until it is set or loaded.
    ''' </summary>
    Private miChallanStatus As ChallanStatusEnum
    Private msChallanBudgetHeadID As String
    Private mdTotalAmountBySystem As Double
    Private mdPrevPaidAmount As Double
    Private mdPrevPaymentDate As Date = #1/1/1900#
    Private msPrevReceiptNo As String
    Private msFileNo As String
    Private msArchitectName As String
    Private msOwnerName As String
    Private msOwnerAddress As String
    Private miAssignID As Integer
    Private miFirmId As Integer
    ''' <summary>
    ''' Short flags are written to the database as numbers exactly as they are set, with no
    ''' conversion.
    ''' </summary>
    Private miIsAttemptedOnline As Short
    Private miIsRecepitAutomatic As Short
#End Region

    ''' <summary>
    ''' A list of CALRERABudgetChallanDetails objects. The caller fills it, or getBudgetDetails
    ''' fills it from the database. CreateBudget writes it after the challan insert.
    ''' </summary>
    Private marrBUDGETDETAILS As New ArrayList
#Region "Properties"

    ''' <summary>
    ''' Returns the status last set or loaded. The insert writes it as a bare number and the update
    ''' writes it through GetQuote.
    ''' </summary>
    Property ChallanStatus() As ChallanStatusEnum
        Get
            ChallanStatus = miChallanStatus
        End Get
        Set(ByVal Value As ChallanStatusEnum)
            miChallanStatus = Value
        End Set
    End Property


    Property ChallanId() As Long
        Get
            ChallanId = mlChallanId
        End Get
        Set(ByVal Value As Long)
            mlChallanId = Value
        End Set
    End Property

    ''' <summary>
    ''' Ini_CALRERAChallan loads this through Isnull(ProposalID,0), so a challan without a proposal
    ''' reads back as 0 and not as DBNull.
    ''' </summary>
    Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Property CreatedOn() As Date
        Get
            CreatedOn = mdtCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdtCreatedOn = Value
        End Set
    End Property

    Property LastModified() As Date
        Get
            LastModified = mdtLastModified
        End Get
        Set(ByVal Value As Date)
            mdtLastModified = Value
        End Set
    End Property

    Property CreatorClsId() As Integer
        Get
            CreatorClsId = miCreatorClsId
        End Get
        Set(ByVal Value As Integer)
            miCreatorClsId = Value
        End Set
    End Property

    Property CreatorId() As Long
        Get
            CreatorId = mlCreatorId
        End Get
        Set(ByVal Value As Long)
            mlCreatorId = Value
        End Set
    End Property

    Property ChallanNo() As String
        Get
            ChallanNo = msChallanNo
        End Get
        Set(ByVal Value As String)
            msChallanNo = Value
        End Set
    End Property

    Property Challandate() As Date
        Get
            Challandate = mdtChallandate
        End Get
        Set(ByVal Value As Date)
            mdtChallandate = Value
        End Set
    End Property

    Property ChallanType() As String
        Get
            ChallanType = msChallanType
        End Get
        Set(ByVal Value As String)
            msChallanType = Value
        End Set
    End Property

    Property TotalChallanAmount() As Double
        Get
            TotalChallanAmount = mdTotalChallanAmount
        End Get
        Set(ByVal Value As Double)
            mdTotalChallanAmount = Value
        End Set
    End Property

    Property PaymentMode() As String
        Get
            PaymentMode = msPaymentMode
        End Get
        Set(ByVal Value As String)
            msPaymentMode = Value
        End Set
    End Property

    Property PayOrderNo() As String
        Get
            PayOrderNo = msPayOrderNo
        End Get
        Set(ByVal Value As String)
            msPayOrderNo = Value
        End Set
    End Property

    Property BranchName() As String
        Get
            BranchName = msBranchName
        End Get
        Set(ByVal Value As String)
            msBranchName = Value
        End Set
    End Property

    Property BankName() As String
        Get
            BankName = msBankName
        End Get
        Set(ByVal Value As String)
            msBankName = Value
        End Set
    End Property

    Property VerificationDate() As Date
        Get
            VerificationDate = mdtVerificationDate
        End Get
        Set(ByVal Value As Date)
            mdtVerificationDate = Value
        End Set
    End Property

    Property ChallanBudgetHeadID() As String
        Get
            ChallanBudgetHeadID = msChallanBudgetHeadID
        End Get
        Set(ByVal Value As String)
            msChallanBudgetHeadID = Value
        End Set
    End Property


    Property TotalAmountBySystem() As Double
        Get
            TotalAmountBySystem = mdTotalAmountBySystem
        End Get
        Set(ByVal Value As Double)
            mdTotalAmountBySystem = Value
        End Set
    End Property


    Property PrevPaidAmount() As Double
        Get
            PrevPaidAmount = mdPrevPaidAmount
        End Get
        Set(ByVal Value As Double)
            mdPrevPaidAmount = Value
        End Set
    End Property

    Property PrevPaymentDate() As Date
        Get
            PrevPaymentDate = mdPrevPaymentDate
        End Get
        Set(ByVal Value As Date)
            mdPrevPaymentDate = Value
        End Set
    End Property

    Property PrevReceiptNo() As String
        Get
            PrevReceiptNo = msPrevReceiptNo
        End Get
        Set(ByVal Value As String)
            msPrevReceiptNo = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores the caller's list reference, so later changes made by the caller to that
    ''' list are seen by CreateBudget.
    ''' </summary>
    Property BUDGETDETAILS() As ArrayList
        Get
            BUDGETDETAILS = marrBUDGETDETAILS
        End Get
        Set(ByVal Value As ArrayList)
            marrBUDGETDETAILS = Value
        End Set
    End Property

    Property FileNo() As String
        Get
            FileNo = msFileNo
        End Get
        Set(ByVal Value As String)
            msFileNo = Value
        End Set
    End Property

    Property ArchitectName() As String
        Get
            ArchitectName = msArchitectName
        End Get
        Set(ByVal Value As String)
            msArchitectName = Value
        End Set
    End Property

    Property OwnerName() As String
        Get
            OwnerName = msOwnerName
        End Get
        Set(ByVal Value As String)
            msOwnerName = Value
        End Set
    End Property

    Property OwnerAddress() As String
        Get
            OwnerAddress = msOwnerAddress
        End Get
        Set(ByVal Value As String)
            msOwnerAddress = Value
        End Set
    End Property

    Property AssignID() As Integer
        Get
            AssignID = miAssignID
        End Get
        Set(ByVal Value As Integer)
            miAssignID = Value
        End Set
    End Property
    Property FirmId() As Long
        Get
            FirmId = miFirmId
        End Get
        Set(ByVal value As Long)
            miFirmId = value
        End Set
    End Property
    Property IsAttemptedOnline() As Short
        Get
            IsAttemptedOnline = miIsAttemptedOnline
        End Get
        Set(ByVal Value As Short)
            miIsAttemptedOnline = Value
        End Set
    End Property
    Property IsRecepitAutomatic() As Short
        Get
            IsRecepitAutomatic = miIsRecepitAutomatic
        End Get
        Set(ByVal Value As Short)
            miIsRecepitAutomatic = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Inserts the current property values as one challan row. It stores the key returned by
    ''' AddData in mlChallanId and returns that key. It does not open a transaction, so callers that
    ''' need atomic writes wrap it, as CreateCALRERAChallan does.
    ''' </summary>
    Private Function CreateCALRERAChallanWithNoTransaction()
        Dim lsSql, lsCompleteSQL, lsDataSourceType As String
        Try
            ' The column list and both VALUES lists below must stay in the same order. Any column
            ' added here must be added in all three places.
            lsSql = "INSERT INTO BPTMC_TemplateChallan( ProposalID, CreatedOn, LastModified, CreatorClsId, " & vbCrLf & _
                               " CreatorId, ChallanNo, Challandate, ChallanType, TotalChallanAmount, " & vbCrLf & _
                             " PaymentMode, PayOrderNo, BranchName, BankName, VerificationDate , ChallanStatus, ChallanBudgetHeadID, TotalAmountBySystem, " & vbCrLf & _
                               " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, FileNo, ArchitectName, OwnerName, OwnerAddress," & _
                               "AssignID, FirmId, IsAttemptedOnline, IsRecepitAutomatic "
            lsSql = lsSql & ")" & vbCrLf & _
                        "VALUES("
            ' With a positive proposal the id is written as a number. Otherwise the ProposalID
            ' column gets NULL, and every other value is the same in both branches.
            If mlProposalID > 0 Then
                lsSql = lsSql & mlProposalID & "," & _
                                      GetQuote(mdtCreatedOn) & "," & vbCrLf & _
                                      GetQuote(mdtLastModified) & "," & _
                                      miCreatorClsId & "," & _
                                      mlCreatorId & "," & vbCrLf & _
                                      GetQuote(msChallanNo) & "," & _
                                      GetQuote(mdtChallandate) & "," & _
                                      GetQuote(msChallanType) & "," & vbCrLf & _
                                      mdTotalChallanAmount & "," & _
                                      GetQuote(msPaymentMode) & "," & _
                                      GetQuote(msPayOrderNo) & "," & vbCrLf & _
                                      GetQuote(msBranchName) & "," & _
                                      GetQuote(msBankName) & "," & _
                                      GetQuote(mdtVerificationDate) & "," & _
                                      ChallanStatus & "," & _
                                      GetQuote(msChallanBudgetHeadID) & "," & _
                                      mdTotalAmountBySystem & "," & vbCrLf & _
                                      mdPrevPaidAmount & "," & _
                                      GetQuote(mdPrevPaymentDate) & "," & _
                                      GetQuote(msPrevReceiptNo) & "," & _
                                      GetQuote(msFileNo) & "," & vbCrLf & _
                                      GetQuote(msArchitectName) & "," & _
                                      GetQuote(msOwnerName) & "," & _
                                      GetQuote(msOwnerAddress) & "," & _
                                      GetQuote(miAssignID) & "," & _
                                      miFirmId & "," & _
                                      miIsAttemptedOnline & "," & _
                                      miIsRecepitAutomatic
                lsSql = lsSql & ")" & vbCrLf
            Else
                lsSql = lsSql & "NULL," & GetQuote(mdtCreatedOn) & "," & vbCrLf & _
                                       GetQuote(mdtLastModified) & "," & _
                                       miCreatorClsId & "," & _
                                       mlCreatorId & "," & vbCrLf & _
                                       GetQuote(msChallanNo) & "," & _
                                       GetQuote(mdtChallandate) & "," & _
                                       GetQuote(msChallanType) & "," & vbCrLf & _
                                       mdTotalChallanAmount & "," & _
                                       GetQuote(msPaymentMode) & "," & _
                                       GetQuote(msPayOrderNo) & "," & vbCrLf & _
                                       GetQuote(msBranchName) & "," & _
                                       GetQuote(msBankName) & "," & _
                                       GetQuote(mdtVerificationDate) & "," & _
                                       ChallanStatus & "," & _
                                       GetQuote(msChallanBudgetHeadID) & "," & _
                                       mdTotalAmountBySystem & "," & vbCrLf & _
                                       mdPrevPaidAmount & "," & _
                                       GetQuote(mdPrevPaymentDate) & "," & _
                                       GetQuote(msPrevReceiptNo) & "," & _
                                       GetQuote(msFileNo) & "," & vbCrLf & _
                                       GetQuote(msArchitectName) & "," & _
                                       GetQuote(msOwnerName) & "," & _
                                       GetQuote(msOwnerAddress) & "," & _
                                       GetQuote(miAssignID) & "," & _
                                       miFirmId & "," & _
                                       miIsAttemptedOnline & "," & _
                                       miIsRecepitAutomatic
                lsSql = lsSql & ")" & vbCrLf
            End If

            ' mlChallanId is assigned before the proposal status step and before CreateBudget
            ' runs. Budget details rely on this key to link to the new challan.
            mlChallanId = AddData(lsSql, "BPTMC_TemplateChallan", "TCDataSource")

            ' Checks whether BP_Proposal_Status exists by asking the catalogue for the current
            ' platform: the Tab view on Oracle, and user tables in sysobjects on SQL Server. For
            ' any other source type the query stays unset, and the status step is skipped.
            Try
                lsDataSourceType = UCase(GetDataSourceType())
                If lsDataSourceType = "ORACLE" Then
                    lsCompleteSQL = "SELECT count(*) as TabCount FROM Tab where UPPER(TNAME) =UPPER('BP_Proposal_Status')"
                ElseIf lsDataSourceType = "SQL" Then
                    lsCompleteSQL = "SELECT COUNT(*) as TabCount FROM sysobjects WHERE UPPER(Name)=UPPER(('BP_Proposal_Status')) And Type='U' "
                End If
            Catch ex As Exception
                ' If the source type cannot be read, the probe query is cleared so the status
                ' update is skipped without failing the insert.
                lsCompleteSQL = ""
            End Try

            If Trim(lsCompleteSQL) <> "" Then
                ' The probe runs on the "DataSource" connection while the insert runs on
                ' "TCDataSource". A count above zero means the status table is present.
                Dim liTabCount As Integer = GetData(lsCompleteSQL, , , "DataSource").Tables(0).Rows(0).Item("TabCount")
                If liTabCount > 0 Then
                    ' A new challan means the proposal again has something to pay, so its
                    ' PaymentSubStatus is reset to 0.
                    lsCompleteSQL = "Update BP_Proposal_Status Set PaymentSubStatus=0 Where ProposalId=" & mlProposalID
                    UpdateData(lsCompleteSQL, "TCDataSource")
                End If
            End If

            CreateCALRERAChallanWithNoTransaction = mlChallanId
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "CreateCALRERAChallanWithNoTransaction", ex.Message)
            ' The exception is rethrown after logging so that CreateCALRERAChallan can roll back.
            Throw ex
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates the challan and its budget details as one unit on "TCDataSource". The flag from
    ''' BeginTrans is handed to both CommitTrans and RollBackTrans.
    ''' </summary>
    Public Function CreateCALRERAChallan()
        Dim lbTransStarted As Boolean
        Try
            lbTransStarted = BeginTrans("TCDataSource")
            CreateCALRERAChallanWithNoTransaction()
            ' This must run after the insert, because it copies the newly assigned ChallanId into
            ' each budget detail.
            CreateBudget()
            CommitTrans(lbTransStarted, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "CreateCALRERAChallan", ex.Message)
            ' The challan row and any budget rows already written are rolled back together, and
            ' the original exception is rethrown.
            RollBackTrans(lbTransStarted, "TCDataSource")
            Throw
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Stamps each budget detail with this challan's id and inserts it. An empty list writes
    ''' nothing. Every item must be a CALRERABudgetChallanDetails, or the loop fails on the cast.
    ''' </summary>
    Private Function CreateBudget()
        Dim moCALRERABudgetChallanDetails As CALRERABudgetChallanDetails
        For Each moCALRERABudgetChallanDetails In BUDGETDETAILS
            moCALRERABudgetChallanDetails.ChallanID = Me.ChallanId
            moCALRERABudgetChallanDetails.CreateBudgetDetails()
        Next
    End Function

#Region "Retrieval"
    ''' <summary>
    ''' Builds a filtered challan query joined to proposals and returns the DataSet. It also loads
    ''' the first row, if there is one, into this object. Each optional argument adds a filter only
    ''' when it differs from its default ("ALL", -1, "", "0" or 0). On any error the error is logged
    ''' and the function returns Nothing.
    ''' </summary>
    Public Function GetChallanRecord(Optional ByVal plProposalID As Long = -1, _
                                            Optional ByVal plChallanID As Long = -1, _
                                            Optional ByVal psChallanType As String = "ALL", _
                                            Optional ByVal psChallanNo As String = "ALL", _
                                            Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                                            Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                            Optional ByVal miPaymentDue As ChallanStatusEnum = ChallanStatusEnum.AllChallans, _
                                            Optional ByVal psSortOnColumn As String = "", _
                                            Optional ByVal SortBy As SortOrder = SortOrder.Ascending, _
                                            Optional ByVal plPrevProposalID As Long = -1, _
                                            Optional ByVal psBCPNo As String = "", _
                                            Optional ByVal psChallanBudgetHeadID As String = "", _
                                            Optional ByVal pbDraftChallan As Boolean = False, _
                                            Optional ByVal menChallanType As clsEnums.enChallanType = clsEnums.enChallanType.Scrutiny, Optional ByVal miAssignID As String = "0", _
                                            Optional ByVal piFirmId As Integer = 0, Optional ByVal psPaymentMode As String = "", Optional ByVal psWardId As String = "") As DataSet

        Dim lsSql As String
        Dim loDs As New DataSet

        Try
            ' BCPNO falls back to TempNo when BCPNo is blank. Under SQL Server padding rules, an
            ' empty value compares equal to the single space in the CASE.
            lsSql = "SELECT   ChallanId, Isnull(TC.ProposalID,0) as ProposalID , CreatedOn, LastModified, CreatorClsId, " & vbCrLf & _
                    " CreatorId, ChallanNo, Challandate, ChallanType, TotalChallanAmount, Isnull(BP.DOCID,0) as DOCID , " & vbCrLf & _
                    " CASE Isnull(BP.BCPNO,'')  WHEN ' ' THEN Isnull(BP.TempNO,'')  ELSE Isnull(BP.BCPNO,'') END  AS BCPNO ," & vbCrLf & _
                            " PaymentMode, PayOrderNo, BranchName, BankName, VerificationDate , ChallanStatus,ChallanBudgetHeadID,TotalAmountBySystem, " & vbCrLf & _
                                " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, FileNo, ArchitectName, OwnerName, OwnerAddress , TC.AssignID, TC.FirmId, TC.IsAttemptedOnline, TC.IsRecepitAutomatic "

            lsSql = lsSql & " FROM BPTMC_TemplateChallan TC "
            ' Scrutiny and RadaRoda use an inner join, so only challans with a matching proposal
            ' are returned. The other listed types use a left join, which also returns challans
            ' whose ProposalID is NULL. Each join ends in "Where 1=1" so that every later filter
            ' can begin with AND.
            If menChallanType = clsEnums.enChallanType.Scrutiny Then
                lsSql = lsSql & " Inner Join ELLANO_TemplateProposals BP On BP.ProposalID=TC.ProposalID Where 1=1 "
            ElseIf menChallanType = clsEnums.enChallanType.RadaRoda Then
                lsSql = lsSql & " Inner Join ELLANO_TemplateProposals BP On BP.ProposalID=TC.ProposalID Where 1=1 "
            ElseIf menChallanType = clsEnums.enChallanType.General Then
                lsSql = lsSql & " Left Outer Join ELLANO_TemplateProposals BP On BP.ProposalID=TC.ProposalID Where 1=1 "
            ElseIf menChallanType = clsEnums.enChallanType.GeneralRadaRoda Then
                lsSql = lsSql & " Left Outer Join ELLANO_TemplateProposals BP On BP.ProposalID=TC.ProposalID Where 1=1 "
            ElseIf menChallanType = clsEnums.enChallanType.All Then
                lsSql = lsSql & " Left Outer Join ELLANO_TemplateProposals BP On BP.ProposalID=TC.ProposalID Where 1=1 "
            ElseIf menChallanType = clsEnums.enChallanType.Registration Then
                lsSql = lsSql & " Left Outer Join ELLANO_TemplateProposals BP On BP.ProposalID=TC.ProposalID Where 1=1 "
            ElseIf menChallanType = clsEnums.enChallanType.Transfer Then
                lsSql = lsSql & " Left Outer Join ELLANO_TemplateProposals BP On BP.ProposalID=TC.ProposalID Where 1=1 "
            ElseIf menChallanType = clsEnums.enChallanType.Utilization Then
                lsSql = lsSql & " Left Outer Join ELLANO_TemplateProposals BP On BP.ProposalID=TC.ProposalID Where 1=1 "
            ElseIf menChallanType = clsEnums.enChallanType.Cancellation Then
                lsSql = lsSql & " Left Outer Join ELLANO_TemplateProposals BP On BP.ProposalID=TC.ProposalID Where 1=1 "
            End If

            ' A previous proposal widens the match to both ids. For example, plProposalID 12 with
            ' plPrevProposalID 9 gives "TC.ProposalID in(12,9)". If only the previous id is given,
            ' the list becomes (-1,9).
            If plPrevProposalID <> -1 Then
                lsSql = lsSql & " AND TC.ProposalID in(" & plProposalID & "," & plPrevProposalID & ")"
            ElseIf plProposalID <> -1 Then
                lsSql = lsSql & " AND TC.ProposalID = " & plProposalID
            End If
            ' Ward ids must pass ValidatedIdList, or an ArgumentException is thrown and logged.
            ' Because this filters on BP, challans without a proposal drop out under the left
            ' joins.
            If Trim(psWardId) <> "" Then
                lsSql = lsSql & " AND BP.WardId in(" & ValidatedIdList(psWardId) & ")"
            End If
            ' A comma in the value means a list: it is reshaped by GetComma and used with IN. A
            ' single value is compared as a quoted literal.
            If psChallanBudgetHeadID <> "" Then
                If InStr(1, psChallanBudgetHeadID, ",") > 0 Then
                    psChallanBudgetHeadID = GetComma(psChallanBudgetHeadID)
                    lsSql = lsSql & " AND ChallanBudgetHeadID in(" & psChallanBudgetHeadID & ")"
                Else
                    ' Apostrophes are doubled so the value stays inside the literal. For example,
                    ' O'Neil becomes 'O''Neil'.
                    lsSql = lsSql & " AND ChallanBudgetHeadID =  '" & Replace(psChallanBudgetHeadID, "'", "''") & "'"
                End If
            End If

            If plChallanID <> -1 Then
                lsSql = lsSql & " AND ChallanId= " & plChallanID
            End If

            ' The "ALL" default skips the filter. Lists and single values are handled the same way
            ' as budget heads.
            If Not psChallanType = "ALL" Then
                If InStr(1, psChallanType, ",") > 0 Then
                    psChallanType = GetComma(psChallanType)
                    lsSql = lsSql & " AND ChallanType in(" & psChallanType & ")"
                Else
                    lsSql = lsSql & " AND ChallanType =  '" & Replace(psChallanType, "'", "''") & "'"
                End If
            End If

            If Not psChallanNo = "ALL" Then
                If InStr(1, psChallanNo, ",") > 0 Then
                    psChallanNo = GetComma(psChallanNo)
                    lsSql = lsSql & " AND ChallanNo in(" & psChallanNo & ")"
                Else
                    lsSql = lsSql & " AND ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"
                End If
            End If

            ' Payment modes are matched as a validated numeric list.
            If psPaymentMode <> "" Then
                lsSql = lsSql & " AND PaymentMode in(" & ValidatedIdList(psPaymentMode) & ")"
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = "01/01/1900"
            End If

            ' A to-date left at the sentinel default becomes today, so the range runs from the
            ' from-date up to the current day.
            If pdtToDate.Year <= 1900 Then
                pdtToDate = Today
            End If

            ' Both branches add the same ChallanDate range filter.
            If plProposalID = 0 And psChallanType = "ALL" And psChallanNo = "ALL" Then
                lsSql = lsSql & GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            Else
                lsSql = lsSql & GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If
            ' A specific status is matched exactly, unless drafts are requested. For example,
            ' UnPaid (0) with pbDraftChallan gives "ChallanStatus IN ( 0,5)".
            If miPaymentDue <> ChallanStatusEnum.AllChallans Then
                If pbDraftChallan Then
                    lsSql = lsSql & " AND ChallanStatus IN ( " & miPaymentDue & "," & ChallanStatusEnum.Draft & ")"
                Else
                    lsSql = lsSql & " AND ChallanStatus =  " & miPaymentDue
                End If

            Else
                ' With AllChallans, drafts are left out by default. Passing pbDraftChallan removes
                ' the status filter entirely.
                If Not pbDraftChallan Then
                    lsSql = lsSql & " AND ChallanStatus <> " & ChallanStatusEnum.Draft
                End If
            End If
            ' This is a substring match on either BCPNo or TempNo, after the input is trimmed and
            ' its quotes are doubled. For example, "104" matches "BCP/104/A".
            If psBCPNo.Trim.Length > 0 Then
                lsSql = lsSql & " And ( BP.BCPNo like '%" & psBCPNo.Trim.Replace("'", "''") & "%' OR BP.TempNo like '%" & psBCPNo.Trim.Replace("'", "''") & "%')"
            End If
            ' The default "0" means any assignee. Any other value must be a numeric id list.
            If miAssignID <> "0" Then
                lsSql = lsSql & " And  AssignID In (" & ValidatedIdList(miAssignID) & ")"
            End If
            If piFirmId > 0 Then
                lsSql = lsSql & " And  TC.FirmId =" & piFirmId
            End If

            ' A caller-supplied sort must pass ValidatedSortColumn. The chosen direction is then
            ' appended after it.
            If Len(Trim(psSortOnColumn)) > 0 Then
                psSortOnColumn = ValidatedSortColumn(psSortOnColumn)
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " DESC "
                End If
            Else
                ' Without a sort column the results are ordered by ChallanId. A SortBy that is
                ' neither Ascending nor Descending adds no ORDER BY clause at all.
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by ChallanId DESC"
                End If
            End If

            loDs = GetData(lsSql.ToString, , , "TCDataSource")

            ' Only the first row is copied into this object's properties. The full result is still
            ' returned to the caller.
            If loDs.Tables(0).Rows.Count > 0 Then
                Ini_CALRERAChallan(loDs.Tables(0).Rows(0))
            End If
            GetChallanRecord = loDs

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "GetChallanRecord", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Works like GetChallanRecord but only for challans that have a BPTMC_ReconcilChallan row, and
    ''' it adds the reconciliation columns. It always uses an inner join to proposals and has no
    ''' draft handling. The first row is loaded into this object, and on error the function returns
    ''' Nothing.
    ''' </summary>
    Public Function GetReconcileChallanRecord(Optional ByVal plProposalID As Long = -1, _
                                           Optional ByVal plChallanID As Long = -1, _
                                           Optional ByVal psChallanType As String = "ALL", _
                                           Optional ByVal psChallanNo As String = "ALL", _
                                           Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                                           Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                           Optional ByVal miPaymentDue As ChallanStatusEnum = ChallanStatusEnum.AllChallans, _
                                           Optional ByVal psSortOnColumn As String = "", _
                                           Optional ByVal SortBy As SortOrder = SortOrder.Ascending, _
                                           Optional ByVal plPrevProposalID As Long = -1, _
                                           Optional ByVal psBCPNo As String = "", _
                                           Optional ByVal psChallanBudgetHeadID As String = "", Optional ByVal psIsReconcil As String = "") As DataSet

        Dim lsSql As String
        Dim loDs As New DataSet

        Try
            lsSql = "SELECT   TC.ChallanId, Isnull(TC.ProposalID,0) as ProposalID , TC.CreatedOn, TC.LastModified, TC.CreatorClsId, " & vbCrLf & _
                    " TC.CreatorId, TC.ChallanNo, TC.Challandate, TC.ChallanType, TC.TotalChallanAmount, BP.DOCID, TC.TotalAmountBySystem, " & vbCrLf & _
                    " CASE BP.BCPNO  WHEN ' ' THEN BP.TempNO  ELSE BP.BCPNO END  AS BCPNO ," & vbCrLf & _
                            " TC.PaymentMode, TC.PayOrderNo, TC.BranchName, TC.BankName, TC.VerificationDate , TC.ChallanStatus, TC.ChallanBudgetHeadID, " & vbCrLf & _
                                " TC.PrevPaidAmount, TC.PrevPaymentDate, TC.PrevReceiptNo, TC.FileNo, TC.ArchitectName, TC.OwnerName, TC.OwnerAddress ,TC.AssignID, RC.ReconcilAmmount, RC.IsReconcil, TC.FirmId, TC.IsAttemptedOnline, RC.ReconcileDate, TC.IsRecepitAutomatic  "

            ' The inner join to the reconciliation table limits the results to challans already
            ' entered for reconciliation. A challan with several reconciliation rows appears once
            ' per row.
            lsSql = lsSql & " FROM BPTMC_TemplateChallan TC Inner Join BPTMC_ReconcilChallan RC On RC.ChallanID=TC.ChallanID "
            lsSql = lsSql & " Inner Join ELLANO_TemplateProposals BP On BP.ProposalID=TC.ProposalID Where 1=1 "



            If plPrevProposalID <> -1 Then
                lsSql = lsSql & " AND TC.ProposalID in(" & plProposalID & "," & plPrevProposalID & ")"
            ElseIf plProposalID <> -1 Then
                lsSql = lsSql & " AND TC.ProposalID = " & plProposalID
            End If

            If psChallanBudgetHeadID <> "" Then
                If InStr(1, psChallanBudgetHeadID, ",") > 0 Then
                    psChallanBudgetHeadID = GetComma(psChallanBudgetHeadID)
                    lsSql = lsSql & " AND TC.ChallanBudgetHeadID in(" & psChallanBudgetHeadID & ")"
                Else
                    lsSql = lsSql & " AND TC.ChallanBudgetHeadID =  '" & Replace(psChallanBudgetHeadID, "'", "''") & "'"
                End If
            End If

            If plChallanID <> -1 Then
                lsSql = lsSql & " AND TC.ChallanId= " & plChallanID
            End If

            ' Filters on the reconciliation flag values, given as a numeric list that has passed
            ' validation.
            If Trim(psIsReconcil) <> "" Then
                lsSql = lsSql & " AND RC.IsReconcil In (" & ValidatedIdList(psIsReconcil) & ")"
            End If

            If Not psChallanType = "ALL" Then
                If InStr(1, psChallanType, ",") > 0 Then
                    psChallanType = GetComma(psChallanType)
                    lsSql = lsSql & " AND TC.ChallanType in(" & psChallanType & ")"
                Else
                    lsSql = lsSql & " AND TC.ChallanType =  '" & Replace(psChallanType, "'", "''") & "'"
                End If
            End If


            If Not psChallanNo = "ALL" Then
                If InStr(1, psChallanNo, ",") > 0 Then
                    psChallanNo = GetComma(psChallanNo)
                    lsSql = lsSql & " AND TC.ChallanNo in(" & psChallanNo & ")"
                Else
                    lsSql = lsSql & " AND TC.ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"
                End If
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = "01/01/1900"
            End If

            If pdtToDate.Year <= 1900 Then
                pdtToDate = Today
            End If

            If plProposalID = 0 And psChallanType = "ALL" And psChallanNo = "ALL" Then
                lsSql = lsSql & GetDateRangeFilteration(pdtFromDate, pdtToDate, "TC.ChallanDate", " AND ", " BETWEEN ")
            Else
                lsSql = lsSql & GetDateRangeFilteration(pdtFromDate, pdtToDate, "TC.ChallanDate", " AND ", " BETWEEN ")
            End If

            ' A status other than AllChallans is matched exactly. No other status filter is
            ' applied here.
            If miPaymentDue <> ChallanStatusEnum.AllChallans Then
                lsSql = lsSql & " AND TC.ChallanStatus =  " & miPaymentDue
            End If
            If psBCPNo.Trim.Length > 0 Then
                lsSql = lsSql & " And ( BP.BCPNo like '%" & psBCPNo.Trim.Replace("'", "''") & "%' OR BP.TempNo like '%" & psBCPNo.Trim.Replace("'", "''") & "%')"
            End If
            If Len(Trim(psSortOnColumn)) > 0 Then
                psSortOnColumn = ValidatedSortColumn(psSortOnColumn)
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by TC.ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by TC.ChallanId DESC"
                End If
            End If

            loDs = GetData(lsSql.ToString, , , "TCDataSource")

            ' The first row is loaded through Ini_CALRERAChallan. The reconciliation columns are
            ' not copied, because this class has no properties for them.
            If loDs.Tables(0).Rows.Count > 0 Then
                Ini_CALRERAChallan(loDs.Tables(0).Rows(0))
            End If
            GetReconcileChallanRecord = loDs

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "GetReconcileChallanRecord", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns challans that have no row in BPTMC_ReconcilChallan yet, with the same filters as
    ''' GetChallanRecord except for drafts, ward, assignee and firm. Only challans that have a
    ''' proposal are included, because of the inner join.
    ''' </summary>
    Public Function GetPendingReconcileChallan(Optional ByVal plProposalID As Long = -1, _
                                          Optional ByVal plChallanID As Long = -1, _
                                          Optional ByVal psChallanType As String = "ALL", _
                                          Optional ByVal psChallanNo As String = "ALL", _
                                          Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                                          Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                          Optional ByVal miPaymentDue As ChallanStatusEnum = ChallanStatusEnum.AllChallans, _
                                          Optional ByVal psSortOnColumn As String = "", _
                                          Optional ByVal SortBy As SortOrder = SortOrder.Ascending, _
                                          Optional ByVal plPrevProposalID As Long = -1, _
                                          Optional ByVal psBCPNo As String = "", _
                                          Optional ByVal psChallanBudgetHeadID As String = "") As DataSet

        Dim lsSql As String
        Dim loDs As New DataSet

        Try
            lsSql = "SELECT   TC.ChallanId, Isnull(TC.ProposalID,0) as ProposalID , TC.CreatedOn, TC.LastModified, TC.CreatorClsId, " & vbCrLf & _
                    " CreatorId, TC.ChallanNo, TC.Challandate, TC.ChallanType, TC.TotalChallanAmount, BP.DOCID, " & vbCrLf & _
                    " CASE BP.BCPNO  WHEN ' ' THEN BP.TempNO  ELSE BP.BCPNO END  AS BCPNO ," & vbCrLf & _
                            " PaymentMode, PayOrderNo, BranchName, BankName, VerificationDate , ChallanStatus, ChallanBudgetHeadID, " & vbCrLf & _
                                " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, FileNo, ArchitectName, OwnerName, OwnerAddress ,TC.AssignID, TC.FirmId, TC.IsRecepitAutomatic, TC.TotalAmountBySystem, TC.IsAttemptedOnline  "

            lsSql = lsSql & " FROM BPTMC_TemplateChallan TC "
            lsSql = lsSql & " Inner Join ELLANO_TemplateProposals BP On BP.ProposalID=TC.ProposalID Where 1=1 "

            If plPrevProposalID <> -1 Then
                lsSql = lsSql & " AND TC.ProposalID in(" & plProposalID & "," & plPrevProposalID & ")"
            ElseIf plProposalID <> -1 Then
                lsSql = lsSql & " AND TC.ProposalID = " & plProposalID
            End If
            If psChallanBudgetHeadID <> "" Then
                If InStr(1, psChallanBudgetHeadID, ",") > 0 Then
                    psChallanBudgetHeadID = GetComma(psChallanBudgetHeadID)
                    lsSql = lsSql & " AND ChallanBudgetHeadID in(" & psChallanBudgetHeadID & ")"
                Else
                    lsSql = lsSql & " AND ChallanBudgetHeadID =  '" & Replace(psChallanBudgetHeadID, "'", "''") & "'"
                End If
            End If
            ' When a specific ChallanId is given, it is returned whether or not it has been
            ' reconciled. Without one, the NOT IN subquery keeps only challans with no
            ' reconciliation entry.
            If plChallanID <> -1 Then
                lsSql = lsSql & " AND ChallanId= " & plChallanID
            Else
                lsSql = lsSql & " AND ChallanId Not In (select ChallanID From BPTMC_ReconcilChallan) "
            End If

            If Not psChallanType = "ALL" Then
                If InStr(1, psChallanType, ",") > 0 Then
                    psChallanType = GetComma(psChallanType)
                    lsSql = lsSql & " AND ChallanType in(" & psChallanType & ")"
                Else
                    lsSql = lsSql & " AND ChallanType =  '" & Replace(psChallanType, "'", "''") & "'"
                End If
            End If


            If Not psChallanNo = "ALL" Then
                If InStr(1, psChallanNo, ",") > 0 Then
                    psChallanNo = GetComma(psChallanNo)
                    lsSql = lsSql & " AND ChallanNo in(" & psChallanNo & ")"
                Else
                    lsSql = lsSql & " AND ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"
                End If
            End If


            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = "01/01/1900"
            End If

            If pdtToDate.Year <= 1900 Then
                pdtToDate = Today
            End If


            If plProposalID = 0 And psChallanType = "ALL" And psChallanNo = "ALL" Then
                lsSql = lsSql & GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            Else
                lsSql = lsSql & GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If



            If miPaymentDue <> ChallanStatusEnum.AllChallans Then
                lsSql = lsSql & " AND ChallanStatus =  " & miPaymentDue
            End If
            If psBCPNo.Trim.Length > 0 Then
                lsSql = lsSql & " And ( BP.BCPNo like '%" & psBCPNo.Trim.Replace("'", "''") & "%' OR BP.TempNo like '%" & psBCPNo.Trim.Replace("'", "''") & "%')"
            End If

            If Len(Trim(psSortOnColumn)) > 0 Then
                psSortOnColumn = ValidatedSortColumn(psSortOnColumn)
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by ChallanId DESC"
                End If
            End If

            loDs = GetData(lsSql.ToString, , , "TCDataSource")

            If loDs.Tables(0).Rows.Count > 0 Then
                Ini_CALRERAChallan(loDs.Tables(0).Rows(0))
            End If
            GetPendingReconcileChallan = loDs

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "GetPendingReconcileChallan", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns reconciled challans together with their budget detail lines for listing. Unlike the
    ''' other Get methods, it does not load any row into this object. On error it logs and returns
    ''' Nothing.
    ''' </summary>
    Public Function GetReconcileChallanList(Optional ByVal plProposalID As Long = -1, _
                                          Optional ByVal plChallanID As Long = -1, _
                                          Optional ByVal psChallanType As String = "ALL", _
                                          Optional ByVal psChallanNo As String = "ALL", _
                                          Optional ByVal pdtInwardFromDate As Date = #1/1/1900#, _
                                          Optional ByVal pdtInwardToDate As Date = #1/1/1900#, _
                                          Optional ByVal miPaymentDue As ChallanStatusEnum = ChallanStatusEnum.AllChallans, _
                                          Optional ByVal psSortOnColumn As String = "", _
                                          Optional ByVal SortBy As SortOrder = SortOrder.Ascending, _
                                          Optional ByVal plPrevProposalID As Long = -1, _
                                          Optional ByVal psBCPNo As String = "", _
                                          Optional ByVal psChallanBudgetHeadID As String = "") As DataSet

        Dim lsSql As String
        Dim loDs As New DataSet

        Try
            ' DISTINCT removes only rows that are identical in every selected column. A challan
            ' with three budget lines still returns three rows, each with its own Amount, Area and
            ' Remarks.
            lsSql = "SELECT Distinct  TC.ChallanId, Isnull(ProposalType,'') as ProposalType, Isnull(TC.ProposalID,0) as ProposalID , TC.CreatedOn, TC.LastModified, TC.CreatorClsId, " & vbCrLf & _
                    " TC.CreatorId, TC.ChallanNo, TC.Challandate, TC.ChallanType, TC.TotalChallanAmount, TC.TotalAmountBySystem, BP.DOCID, " & vbCrLf & _
                    " CASE BP.BCPNO  WHEN ' ' THEN BP.TempNO  ELSE BP.BCPNO END  AS BCPNO , CB.Amount, CB.Area,CB.Remarks, " & vbCrLf & _
                            " TC.PaymentMode, TC.PayOrderNo, TC.BranchName, TC.BankName, TC.VerificationDate , TC.ChallanStatus, TC.ChallanBudgetHeadID, " & vbCrLf & _
                                " TC.PrevPaidAmount, TC.PrevPaymentDate, TC.PrevReceiptNo, TC.FileNo, TC.ArchitectName, TC.OwnerName, TC.OwnerAddress ,TC.AssignID, RC.ReconcilAmmount, RC.IsReconcil, TC.FirmId, TC.IsAttemptedOnline , TC.IsRecepitAutomatic "

            lsSql = lsSql & " FROM BPTMC_TemplateChallan TC Inner Join BPTMC_ReconcilChallan RC On RC.ChallanID=TC.ChallanID  Inner Join BPTMC_ChallanBudgetDetails CB On CB.ChallanID=TC.ChallanId "
            lsSql = lsSql & " Inner Join ELLANO_TemplateProposals BP On BP.ProposalID=TC.ProposalID Where 1=1 "

            If plPrevProposalID <> -1 Then
                lsSql = lsSql & " AND TC.ProposalID in(" & plProposalID & "," & plPrevProposalID & ")"
            ElseIf plProposalID <> -1 Then
                lsSql = lsSql & " AND TC.ProposalID = " & plProposalID
            End If
            If psChallanBudgetHeadID <> "" Then
                If InStr(1, psChallanBudgetHeadID, ",") > 0 Then
                    psChallanBudgetHeadID = GetComma(psChallanBudgetHeadID)
                    ' Here budget heads are matched against each budget line's BudgetID, not the
                    ' challan's ChallanBudgetHeadID. The result is therefore the lines for those
                    ' heads.
                    lsSql = lsSql & " AND CB.BudgetID in(" & psChallanBudgetHeadID & ")"
                Else
                    lsSql = lsSql & " AND CB.BudgetID =  '" & Replace(psChallanBudgetHeadID, "'", "''") & "'"
                End If
            End If

            If plChallanID <> -1 Then
                lsSql = lsSql & " AND TC.ChallanId= " & plChallanID
            End If


            If Not psChallanType = "ALL" Then
                If InStr(1, psChallanType, ",") > 0 Then
                    psChallanType = GetComma(psChallanType)
                    lsSql = lsSql & " AND TC.ChallanType in(" & psChallanType & ")"
                Else
                    lsSql = lsSql & " AND TC.ChallanType =  '" & Replace(psChallanType, "'", "''") & "'"
                End If
            End If


            If Not psChallanNo = "ALL" Then
                If InStr(1, psChallanNo, ",") > 0 Then
                    psChallanNo = GetComma(psChallanNo)
                    lsSql = lsSql & " AND TC.ChallanNo in(" & psChallanNo & ")"
                Else
                    lsSql = lsSql & " AND TC.ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"
                End If
            End If

            If Len(Trim(pdtInwardFromDate)) = 0 Then
                pdtInwardFromDate = "01/01/1900"
            End If

            If pdtInwardToDate.Year <= 1900 Then
                pdtInwardToDate = Today
            End If

            If plProposalID = 0 And psChallanType = "ALL" And psChallanNo = "ALL" Then
                ' The date range here applies to the proposal's InwardDate, not to the challan
                ' date.
                lsSql = lsSql & GetDateRangeFilteration(pdtInwardFromDate, pdtInwardToDate, "BP.InwardDate", " AND ", " BETWEEN ")
            Else
                lsSql = lsSql & GetDateRangeFilteration(pdtInwardFromDate, pdtInwardToDate, "BP.InwardDate", " AND ", " BETWEEN ")
            End If
            If miPaymentDue <> ChallanStatusEnum.AllChallans Then
                lsSql = lsSql & " AND TC.ChallanStatus =  " & miPaymentDue
            End If

            If psBCPNo.Trim.Length > 0 Then
                ' Unlike the other Get methods, BCPNo and TempNo are matched exactly here, not by
                ' substring.
                lsSql = lsSql & " And ( BP.BCPNo='" & psBCPNo.Trim.Replace("'", "''") & "' OR BP.TempNo ='" & psBCPNo.Trim.Replace("'", "''") & "')"
            End If

            If Len(Trim(psSortOnColumn)) > 0 Then
                psSortOnColumn = ValidatedSortColumn(psSortOnColumn)
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by TC.ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by TC.ChallanId DESC"
                End If
            End If

            loDs = GetData(lsSql.ToString, , , "TCDataSource")
            GetReconcileChallanList = loDs

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "GetChallanRecord", ex.Message)
        Finally
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Copies a result row into the properties. The row must contain every column named here, or
    ''' the column lookup throws. With Option Strict Off, a DBNull in a column mapped to a numeric
    ''' or date property fails the conversion, so the queries that feed this method select those
    ''' columns directly or through Isnull.
    ''' </summary>
    Friend Sub Ini_CALRERAChallan(ByVal pyDataRow As DataRow)
        ChallanId = pyDataRow("ChallanId")
        ProposalID = pyDataRow("ProposalID")
        CreatedOn = pyDataRow("CreatedOn")
        LastModified = pyDataRow("LastModified")
        CreatorClsId = pyDataRow("CreatorClsId")
        CreatorId = pyDataRow("CreatorId")
        ChallanNo = pyDataRow("ChallanNo")
        Challandate = pyDataRow("Challandate")
        ChallanType = pyDataRow("ChallanType")
        TotalChallanAmount = pyDataRow("TotalChallanAmount")
        PaymentMode = pyDataRow("PaymentMode")
        PayOrderNo = pyDataRow("PayOrderNo")
        BranchName = pyDataRow("BranchName")
        BankName = pyDataRow("BankName")
        VerificationDate = pyDataRow("VerificationDate")
        ' The stored integer converts to ChallanStatusEnum. An integer with no matching member is
        ' still kept as it is.
        ChallanStatus = pyDataRow("ChallanStatus")
        ChallanBudgetHeadID = pyDataRow("ChallanBudgetHeadID")
        PrevPaidAmount = pyDataRow("PrevPaidAmount")
        PrevPaymentDate = pyDataRow("PrevPaymentDate")
        PrevReceiptNo = pyDataRow("PrevReceiptNo")
        FileNo = pyDataRow("FileNo")
        ArchitectName = pyDataRow("ArchitectName")
        OwnerName = pyDataRow("OwnerName")
        OwnerAddress = pyDataRow("OwnerAddress")
        AssignID = pyDataRow("AssignID")
        TotalAmountBySystem = pyDataRow("TotalAmountBySystem")
        FirmId = pyDataRow("FirmId")
        IsAttemptedOnline = pyDataRow("IsAttemptedOnline")
        IsRecepitAutomatic = pyDataRow("IsRecepitAutomatic")
    End Sub

    ''' <summary>
    ''' Replaces BUDGETDETAILS with the details that CALRERABudgetChallanDetails returns for the
    ''' current ChallanId. A challan must therefore be loaded first. The function itself returns
    ''' nothing.
    ''' </summary>
    Friend Function getBudgetDetails()
        Dim loCALRERABudgetChallanDetails As New CALRERABudgetChallanDetails
        Me.marrBUDGETDETAILS = loCALRERABudgetChallanDetails.getBudgetDetails(Me.ChallanId)
    End Function

    ''' <summary>
    ''' Runs the update and the proposal status check inside one transaction on "TCDataSource". It
    ''' rolls back and rethrows on any error.
    ''' </summary>
    Public Function updateCALRERAChallan()
        Dim lbTransStarted As Boolean
        Try
            lbTransStarted = BeginTrans("TCDataSource")
            updateCALRERAChallanWithNoTransaction()
            CommitTrans(lbTransStarted, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lbTransStarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "updateCALRERAChallanWithNoTransaction", ex.Message)
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Overwrites every column of the challan row with the current property values, so unset
    ''' properties write their defaults. Afterwards, it marks the proposal's payment sub-status as 1
    ''' when all of the proposal's challans count as settled. It opens no transaction of its own.
    ''' </summary>
    Friend Function updateCALRERAChallanWithNoTransaction()
        Dim lsSql As String
        Dim lsCompleteSQL As String
        Dim liTabCount As Integer
        Dim lsDataSourceType As String

        Try
            lsSql = "UPDATE BPTMC_TemplateChallan SET "
            lsSql = lsSql & " CreatedOn =  " & GetQuote(mdtCreatedOn) & "," & vbCrLf & _
                                        " LastModified =  " & GetQuote(mdtLastModified) & "," & vbCrLf & _
                                        " CreatorClsId =  " & miCreatorClsId & "," & vbCrLf & _
                                        " CreatorId =  " & mlCreatorId & "," & vbCrLf & _
                                        " ChallanNo =  " & GetQuote(msChallanNo) & "," & vbCrLf & _
                                        " Challandate =  " & GetQuote(mdtChallandate) & "," & vbCrLf & _
                                        " ChallanType =  " & GetQuote(msChallanType) & "," & vbCrLf & _
                                        " TotalChallanAmount =  " & mdTotalChallanAmount & "," & vbCrLf & _
                                        " PaymentMode =  " & GetQuote(msPaymentMode) & "," & vbCrLf & _
                                        " PayOrderNo =  " & GetQuote(msPayOrderNo) & "," & vbCrLf & _
                                        " BranchName =  " & GetQuote(msBranchName) & "," & vbCrLf & _
                                        " BankName =  " & GetQuote(msBankName) & "," & vbCrLf & _
                                        " VerificationDate =  " & GetQuote(mdtVerificationDate) & "," & vbCrLf & _
                                        " ChallanStatus = " & GetQuote(miChallanStatus) & "," & vbCrLf & _
                                        " ChallanBudgetHeadID = " & GetQuote(msChallanBudgetHeadID) & "," & vbCrLf & _
                                        " TotalAmountBySystem = " & mdTotalAmountBySystem & "," & vbCrLf & _
                                        " PrevPaidAmount = " & mdPrevPaidAmount & "," & vbCrLf & _
                                        " PrevPaymentDate = " & GetQuote(mdPrevPaymentDate) & "," & vbCrLf & _
                                        " FileNo = " & GetQuote(msFileNo) & "," & vbCrLf & _
                                        " ArchitectName = " & GetQuote(msArchitectName) & "," & vbCrLf & _
                                        " OwnerName = " & GetQuote(msOwnerName) & "," & vbCrLf & _
                                        " OwnerAddress = " & GetQuote(msOwnerAddress) & "," & vbCrLf & _
                                        " AssignID = " & miAssignID & "," & vbCrLf & _
                                        " FirmId=" & miFirmId & "," & vbCrLf & _
                                        " IsAttemptedOnline=" & miIsAttemptedOnline & "," & vbCrLf & _
                                        " IsRecepitAutomatic=" & miIsRecepitAutomatic & "," & vbCrLf & _
                                        " PrevReceiptNo = " & GetQuote(msPrevReceiptNo)

            ' A positive ProposalID adds it to the key, so an update fails to match if the row
            ' belongs to a different proposal. Without a proposal, ChallanID alone selects the
            ' row.
            If ProposalID > 0 Then
                lsSql = lsSql & " WHERE ProposalID = " & ProposalID & " AND ChallanID = " & ChallanId
            Else
                lsSql = lsSql & " WHERE ChallanID = " & ChallanId
            End If
            UpdateData(lsSql, "TCDataSource")

            ' The proposal status step runs only for challans that belong to a proposal, and only
            ' when the BP_Proposal_Status table exists. The existence probe is the same one used
            ' on insert.
            If ProposalID > 0 Then
                lsDataSourceType = UCase(GetDataSourceType())
                If lsDataSourceType = "ORACLE" Then
                    lsCompleteSQL = "SELECT count(*) as TabCount FROM Tab where UPPER(TNAME) =UPPER('BP_Proposal_Status')"
                ElseIf lsDataSourceType = "SQL" Then
                    lsCompleteSQL = "SELECT COUNT(*) as TabCount FROM sysobjects WHERE UPPER(Name)=UPPER(('BP_Proposal_Status')) And Type='U' "
                End If
                If Trim(lsCompleteSQL) <> "" Then
                    liTabCount = GetData(lsCompleteSQL, , , "DataSource").Tables(0).Rows(0).Item("TabCount")
                    If liTabCount > 0 Then
                        ' This runs after the row update, so it counts this challan's new status
                        ' when it reads the same data.
                        Dim lbAllChallanPaid As Boolean = CheckAllChallanPaid(mlProposalID)
                        If lbAllChallanPaid Then
                            Dim loBP_Proposal_Status As New BP_Proposal_Status
                            loBP_Proposal_Status.GetByProcessID(mlProposalID, "TCDataSource")
                            ' Status 4 is left untouched. Any other status becomes 1 once every
                            ' challan of the proposal is paid or reconciled.
                            If loBP_Proposal_Status.PaymentSubStatus <> 4 Then
                                lsCompleteSQL = "Update BP_Proposal_Status Set PaymentSubStatus=1 Where ProposalId=" & mlProposalID
                                UpdateData(lsCompleteSQL, "TCDataSource")
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "updateCALRERAChallanWithNoTransaction", ex.Message)
            Throw ex
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns True when no challan of the proposal has a status other than Paid (1) or
    ''' Reconcilation (3). A proposal with no challans also gives True. On error it logs and returns
    ''' the default False.
    ''' </summary>
    Public Function CheckAllChallanPaid(ByVal piProposalId As Integer) As Boolean
        Dim lsSQL As String
        Dim liPendingChallanCount As Integer
        Try
            ' For example, statuses {1,3} give a pending count of 0, so the result is True.
            ' Statuses {1,0} give a count of 1, so the result is False.
            lsSQL = "SELECT COUNT(*) as ChallanCount FROM BPTMC_TemplateChallan WHERE ChallanStatus Not IN (1,3) And ProposalId =" & piProposalId
            liPendingChallanCount = GetData(lsSQL, , , "DataSource").Tables(0).Rows(0).Item("ChallanCount")
            If liPendingChallanCount > 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "CheckAllChallanPaid", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deletes a challan and its budget lines only while it is UnPaid. It returns the result of the
    ''' challan delete, and False when the status is anything else. Errors are logged and are not
    ''' rethrown.
    ''' </summary>
    Public Function DeleteChallan(ByVal plProposalID As Long, _
                                            ByVal plChallanID As Long) As Boolean

        Dim StBuilder As New System.Text.StringBuilder
        Dim lbBudgetDeleted As Boolean
        Dim liChallanStatus As Short = 2
        Try

            StBuilder.Append(" SELECT ChallanStatus FROM BPTMC_TemplateChallan WHERE Proposalid = ").Append(plProposalID).Append(" And ChallanID = ").Append(plChallanID)
            ' Reads the current status of this challan for this proposal. The initial value of 2
            ' is overwritten by this read.
            liChallanStatus = GetValue(StBuilder.ToString, "TCDataSource")
            If liChallanStatus = 0 Then
                StBuilder = New System.Text.StringBuilder
                ' Budget lines go first because they refer to the challan by ChallanID.
                StBuilder.Append(" DELETE FROM BPTMC_ChallanBudgetDetails WHERE ChallanID = ").Append(plChallanID)
                lbBudgetDeleted = DeleteData(StBuilder.ToString, "TCDataSource")

                StBuilder = New System.Text.StringBuilder
                ' Status 0 is checked again in the WHERE clause, so a row that became paid since
                ' the read is not deleted.
                StBuilder.Append(" DELETE FROM BPTMC_TemplateChallan WHERE Proposalid = ").Append(plProposalID).Append("And ChallanID = ").Append(plChallanID).Append(" AND ChallanStatus = 0 ")
                DeleteChallan = DeleteData(StBuilder.ToString, "TCDataSource")
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERAChallan", "DeleteChallan", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns challans joined to their proposals, filtered optionally by proposal, architect,
    ''' challan, type, number, date range and status. The first row is loaded into this object, and
    ''' on error the function returns Nothing.
    ''' </summary>
    Public Function GetArchitectWiseChallan(Optional ByVal plProposalID As Long = -1, _
                                           Optional ByVal plChallanID As Long = -1, _
                                           Optional ByVal plArchitectID As Long = -1, _
                                           Optional ByVal psChallanType As String = "ALL", _
                                           Optional ByVal psChallanNo As String = "ALL", _
                                           Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                                           Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                           Optional ByVal miPaymentDue As ChallanStatusEnum = ChallanStatusEnum.AllChallans, _
                                           Optional ByVal psSortOnColumn As String = "", _
                                           Optional ByVal SortBy As SortOrder = SortOrder.Ascending) As DataSet

        Dim lsSql As String
        Dim loDs As New DataSet

        Try
            lsSql = "SELECT   TM.ChallanId, Isnull(TM.ProposalID,0) as ProposalID , TM.CreatedOn, TM.LastModified, TM.CreatorClsId, BP.BCPNO, BP.TempNo, " & vbCrLf & _
                    " TM.CreatorId, TM.ChallanNo, TM.Challandate, TM.ChallanType, TM.TotalChallanAmount, TM.TotalAmountBySystem, " & vbCrLf & _
                            " TM.PaymentMode, TM.PayOrderNo, TM.BranchName, TM.BankName, TM.VerificationDate , TM.ChallanStatus, TM.ChallanBudgetHeadID, BP.ArchitectID, " & vbCrLf & _
                                " TM.PrevPaidAmount, TM.PrevPaymentDate, TM.PrevReceiptNo ,  TM.FileNo, TM.ArchitectName, TM.OwnerName, TM.OwnerAddress,TM.AssignID, TM.FirmId, TM.IsAttemptedOnline, TM.IsRecepitAutomatic "

            ' There is no WHERE here. The AND filters that follow extend the ON clause of the
            ' inner join, which for an inner join narrows the rows in the same way.
            lsSql = lsSql & " FROM BPTMC_TemplateChallan TM Inner Join ELLANO_TemplateProposals BP on TM.ProposalID=BP.ProposalID "
            ' The proposal filter applies only for ids above 0. The architect and challan filters
            ' apply for any value other than -1.
            If plProposalID > 0 Then
                lsSql = lsSql & " AND TM.ProposalID= " & plProposalID
            End If
            If plArchitectID <> -1 Then
                lsSql = lsSql & " AND BP.ArchitectID= " & plArchitectID
            End If

            If plChallanID <> -1 Then
                lsSql = lsSql & " AND TM.ChallanId= " & plChallanID
            End If

            If Not psChallanType = "ALL" Then
                If InStr(1, psChallanType, ",") > 0 Then
                    psChallanType = GetComma(psChallanType)
                    lsSql = lsSql & " AND ChallanType in(" & psChallanType & ")"
                Else
                    lsSql = lsSql & " AND ChallanType =  '" & Replace(psChallanType, "'", "''") & "'"
                End If
            End If


            If Not psChallanNo = "ALL" Then
                If InStr(1, psChallanNo, ",") > 0 Then
                    psChallanNo = GetComma(psChallanNo)
                    lsSql = lsSql & " AND TM.ChallanNo in(" & psChallanNo & ")"
                Else
                    lsSql = lsSql & " AND TM.ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"
                End If
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = "01/01/1900"
            End If

            If pdtToDate.Year <= 1900 Then
                pdtToDate = Today
            End If

            If plProposalID = 0 And psChallanType = "ALL" And psChallanNo = "ALL" Then
                lsSql = lsSql & GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            Else
                lsSql = lsSql & GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If

            If miPaymentDue <> ChallanStatusEnum.AllChallans Then
                lsSql = lsSql & " AND ChallanStatus =  " & miPaymentDue
            End If

            If Len(Trim(psSortOnColumn)) > 0 Then
                psSortOnColumn = ValidatedSortColumn(psSortOnColumn)
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by ChallanId DESC"
                End If
            End If

            loDs = GetData(lsSql.ToString, , , "TCDataSource")

            If loDs.Tables(0).Rows.Count > 0 Then
                Ini_CALRERAChallan(loDs.Tables(0).Rows(0))
            End If
            GetArchitectWiseChallan = loDs

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "GetArchitectWiseChallan", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Removes an unpaid challan found by its number, together with its budget lines, and logs the
    ''' removal to TempChallan_Log, all in one transaction. It returns the result of the challan
    ''' delete, or False when no unpaid challan has that number. Errors roll back and are rethrown.
    ''' </summary>
    Public Function DeleteUnPaidChallan(ByVal psChallanNO As String) As Boolean
        Dim lsStr, lsChallanNo As String
        Dim loDs, loTempDs As DataSet
        Dim lbAllBudgetHeadDeleted As Boolean = False
        Dim lRowsAffected, liChallanID, liProposalId As Integer
        Dim ldblAmount As Double
        Dim lbTransStarted As Boolean
        Try
            ' Only status 0 rows match. If several unpaid challans share the number, only the
            ' first one returned is removed.
            lsStr = " Select ProposalID, ChallanID, ChallanNo, TotalChallanAmount  from BPTMC_TemplateChallan Where ChallanStatus=0 And ChallanNo=" & GetQuote(psChallanNO)
            loDs = GetData(lsStr, , , "TCDataSource")
            If loDs.Tables(0).Rows.Count > 0 Then
                liProposalId = loDs.Tables(0).Rows(0)("ProposalID")
                liChallanID = loDs.Tables(0).Rows(0)("ChallanID")
                ldblAmount = loDs.Tables(0).Rows(0)("TotalChallanAmount")
                lsChallanNo = loDs.Tables(0).Rows(0)("ChallanNo")

                lbTransStarted = BeginTrans("TCDataSource")
                lsStr = "DELETE FROM BPTMC_ChallanBudgetDetails WHERE ChallanID = " & liChallanID
                lbAllBudgetHeadDeleted = DeleteData(lsStr.ToString, "TCDataSource")

                lsStr = "DELETE FROM BPTMC_TemplateChallan WHERE Proposalid = " & liProposalId & " And ChallanID=" & liChallanID
                lbAllBudgetHeadDeleted = DeleteData(lsStr.ToString, "TCDataSource")

                ' The log keeps the proposal, the challan id, the number, the amount and the
                ' deletion time read from the clock, so the removed challan can still be traced.
                lsStr = "Insert Into TempChallan_Log(ProposalID,ChallanID,ChallanNo,ChallanAmount,DeleteDate) Values"
                lsStr = lsStr & " (" & liProposalId & "," & liChallanID & "," & GetQuote(lsChallanNo) & "," & ldblAmount & "," & GetQuote(Now()) & " )"
                lRowsAffected = AddData(lsStr, "TempChallan_Log", "TCDataSource")
                CommitTrans(lbTransStarted, "TCDataSource")

                Return lbAllBudgetHeadDeleted
            Else
                Return False
            End If

        Catch ex As Exception
            ' If the lookup failed before BeginTrans, the flag is still False when it is passed to
            ' RollBackTrans.
            RollBackTrans(lbTransStarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERAChallan", "DeleteUnPaidChallan", ex.Message)
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Loads one challan by id into this object's properties. The function value is never assigned,
    ''' so callers read the properties instead. When no row matches, the properties keep their
    ''' previous values.
    ''' </summary>
    Public Function GetByChallanId(ByVal iChallanId As Integer)

        Dim lsSql As String
        Dim loDs As New DataSet

        Try
            lsSql = "Select ChallanId, Isnull(ProposalID,0) as ProposalID , CreatedOn, LastModified, CreatorClsId, CreatorId, " & _
                         "ChallanNo, Challandate, ChallanType, " & _
                         " TotalChallanAmount,PaymentMode,PayOrderNo, BranchName, BankName, VerificationDate, ChallanStatus, " & _
                         "ChallanBudgetHeadID, PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, FileNo , ArchitectName , OwnerName , " & _
                         "OwnerAddress,AssignID, TotalAmountBySystem, FirmId, IsAttemptedOnline, IsRecepitAutomatic from BPTMC_TemplateChallan Where ChallanId=" & iChallanId

            loDs = GetData(lsSql, , , "TCDataSource")
            If loDs.Tables(0).Rows.Count > 0 Then
                Ini_CALRERAChallan(loDs.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "GetByChallanId", ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns False when any challan already uses the same pay order number with the same bank and
    ''' payment mode, ignoring case. Otherwise it returns True. For example, an existing "po12" at
    ''' "abc bank" makes "PO12" at "ABC Bank" invalid for the same mode. On error it logs and
    ''' returns False.
    ''' </summary>
    Public Function IsPayOrderValid(ByVal miPaymentMode As Integer, ByVal msPayOrderNo As String, ByVal msBankName As String) As Boolean
        Dim loDs As DataSet
        Dim liCount As Integer
        Dim lbValid As Boolean = True
        Dim lsSQL As String

        Try
            lsSQL = " Select COUNT(*) as Count From BPTMC_TemplateChallan  Where UPPER(PayOrderNo)=UPPER('" & Replace(msPayOrderNo, "'", "''") & "') And  PaymentMode=" & miPaymentMode & _
                    " And  UPPER(BankName)=UPPER('" & Replace(msBankName, "'", "''") & "')"

            loDs = GetData(lsSQL, , , "TCDataSource")
            liCount = loDs.Tables(0).Rows(0).Item("Count")
            If liCount > 0 Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "IsPayOrderValid", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns True when any challan of the proposal has a budget line for one of the given budget
    ''' heads. The heads must be a numeric id list. Errors are logged and rethrown.
    ''' </summary>
    Public Function IsCheckChallan(ByVal piProposalId As Integer, ByVal msBudgetHeads As String, Optional ByVal sChallanIds As String = "") As Boolean
        Dim lsSQL As String
        Dim loDs As DataSet
        Dim lbValid As Boolean = True
        Dim liCount As Integer
        Dim lbIsPaymentDetails As Boolean

        Try
            lsSQL = " Select COUNT(*) as Count From BPTMC_TemplateChallan CH Inner Join BPTMC_ChallanBudgetDetails CB On CH.ChallanId=CB.ChallanId " & _
                    " Where CH.ProposalID= " & piProposalId & " And CB.BudgetID IN (" & ValidatedIdList(msBudgetHeads) & " )"

            ' The optional challan id list limits the check to those challans. For example, it can
            ' be used to ask whether a head is already billed on a given set of challans.
            If sChallanIds <> "" Then
                lsSQL = lsSQL & " AND CH.Challanid IN (" & ValidatedIdList(sChallanIds) & ")"
            End If
            loDs = GetData(lsSQL, , , "TCDataSource")
            liCount = loDs.Tables(0).Rows(0).Item("Count")
            If liCount > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "IsCheckChallan", ex.Message)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the ChallanHistory stored procedure with the challan id and the action. It returns True
    ''' only when UpdateData completes without throwing; otherwise it logs and returns False.
    ''' </summary>
    Public Function MakeChallanHistory(ByVal plChallanId As Long, ByVal plActionType As enChallanHistoryType) As Boolean
        Dim StBuilder As New System.Text.StringBuilder
        Dim lbSuccess As Boolean = False
        Try
            StBuilder.Append(" EXEC ChallanHistory ").Append(plChallanId).Append(",").Append(plActionType)
            UpdateData(StBuilder.ToString, "TCDataSource")
            lbSuccess = True
            Return lbSuccess
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERAChallan", "AddChallanHistory", ex.Message)
            lbSuccess = False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sums the budget line amounts for one budget head across all challans of a proposal. An
    ''' optional status list limits which challans count. Isnull turns an empty sum into 0. On error
    ''' it logs and returns 0.
    ''' </summary>
    Public Function GetTotalBudgetHeadAmount(ByVal piProposalId As Integer, ByVal piBudgetHeadId As Integer, Optional ByVal psChallanStatus As String = "") As Double
        Dim lsSql As String
        Dim loDs As DataSet
        Try
            Dim ldblChallanAmount As Double = 0

            ' The subquery's closing parenthesis is added in the branch below. For example,
            ' psChallanStatus "1,3" appends "And ChallanStatus IN (1,3))", which closes both the
            ' IN list and the subquery.
            lsSql = "Select  Isnull(SUM(Amount),0) as TotalAmount From BPTMC_ChallanBudgetDetails Where BudgetID=" & piBudgetHeadId & "  And ChallanId IN (Select ChallanID From BPTMC_TemplateChallan Where ProposalID=" & piProposalId
            If Trim(psChallanStatus) <> "" Then
                lsSql = lsSql & " And ChallanStatus IN (" & ValidatedIdList(psChallanStatus) & "))"
            Else
                lsSql = lsSql & " )"
            End If

            loDs = GetData(lsSql, , , "TCDataSource")
            If loDs.Tables(0).Rows.Count > 0 Then
                ldblChallanAmount = loDs.Tables(0).Rows(0).Item("TotalAmount")
            Else
                ldblChallanAmount = 0
            End If
            GetTotalBudgetHeadAmount = ldblChallanAmount

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "CALRERAChallan", "GetTotalBudgetHeadAmount", ex.Message)
        Finally
            lsSql = Nothing
            loDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the latest VerificationDate of the proposal's challans, but only when every one of
    ''' them has status 1. Any other status, including Reconcilation, returns the 1900 marker. A
    ''' proposal with no challans falls through to the Max query, which Isnull also turns into the
    ''' marker.
    ''' </summary>
    Public Function GetMaxPaymentDate(ByVal piProposalId As Integer) As Date
        Dim lsSql As String
        Dim loDs, loTempDs As DataSet
        Dim lbValid As Boolean = True
        Dim ldtMaxPaymentDate As Date
        Dim liChallanCount As Integer
        Try
            lsSql = " Select COUNT(*) as Count From BPTMC_TemplateChallan Where ChallanStatus  Not IN (1) And ProposaLId=" & piProposalId
            loDs = GetData(lsSql, , , "TCDataSource")
            liChallanCount = loDs.Tables(0).Rows(0).Item("Count")
            If liChallanCount > 0 Then
                ldtMaxPaymentDate = "01-01-1900 12:00:00.000"
            Else
                lsSql = " Select Isnull(Max(VerificationDate),'1900-01-01 12:00:00.000') as VerificationDate from BPTMC_TemplateChallan " & _
                        " Where ProposalId=" & piProposalId
                loTempDs = GetData(lsSql, , , "TCDataSource")
                ldtMaxPaymentDate = loTempDs.Tables(0).Rows(0).Item("VerificationDate")
            End If
            Return ldtMaxPaymentDate
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERAChallan", "GetMaxPaymentDate", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the DeleteChallanByMakingHistory stored procedure with the challan id and the user id.
    ''' It returns True when the call does not throw; otherwise it logs and returns False.
    ''' </summary>
    Public Function DeleteChallanByMakingHistory(ByVal plChallanId As Long, ByVal plDeletedBy As Long) As Boolean

        Dim StBuilder As New System.Text.StringBuilder
        Dim lbSuccess As Boolean = False
        Try

            StBuilder.Append(" EXEC DeleteChallanByMakingHistory ").Append(plChallanId).Append(",").Append(plDeletedBy)
            UpdateData(StBuilder.ToString, "TCDataSource")
            lbSuccess = True

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERAChallan", "DeleteChallanByMakingHistory", ex.Message)
        Finally
        End Try
        DeleteChallanByMakingHistory = lbSuccess
    End Function
    ''' <summary>
    ''' Runs the MakeChallanHistory stored procedure with the challan id, the modifying user and the
    ''' action. It returns True when the call does not throw, otherwise False.
    ''' </summary>
    Public Function MakeHistoryOfChallan(ByVal plChallanId As Long, ByVal plModifyBy As Long, ByVal plActionType As enChallanHistoryType) As Boolean
        Dim StBuilder As New System.Text.StringBuilder
        Dim lbSuccess As Boolean = False
        Try
            StBuilder.Append(" EXEC MakeChallanHistory ").Append(plChallanId).Append(",").Append(plModifyBy).Append(",").Append(plActionType)
            UpdateData(StBuilder.ToString, "TCDataSource")
            lbSuccess = True
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERAChallan", "MakeHistoryOfChallan", ex.Message)
        Finally
        End Try
        MakeHistoryOfChallan = lbSuccess
    End Function

    ''' <summary>
    ''' Accepts one or more column names made of word characters, dots and brackets, separated by
    ''' commas, each with an optional ASC or DESC. For example, "TC.ChallanNo, ChallanDate" passes,
    ''' and "ChallanNo;" throws an ArgumentException, which the calling Get method logs.
    ''' </summary>
    Private Shared Function ValidatedSortColumn(ByVal psSortOnColumn As String) As String
        If psSortOnColumn Is Nothing OrElse Not Regex.IsMatch(psSortOnColumn, "^\s*[\w\.\[\]]+(\s+(ASC|DESC))?(\s*,\s*[\w\.\[\]]+(\s+(ASC|DESC))?)*\s*$", RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("Invalid sort column.", "psSortOnColumn")
        End If
        Return psSortOnColumn
    End Function

    ''' <summary>
    ''' Accepts a comma-separated list of integers, each optionally negative and optionally in
    ''' single quotes. For example, "1, '2',-3" passes unchanged, while an empty string, Nothing or
    ''' "1 OR 1" throws an ArgumentException.
    ''' </summary>
    Private Shared Function ValidatedIdList(ByVal psList As String) As String
        If psList Is Nothing OrElse Not Regex.IsMatch(psList, "^\s*('-?\d+'|-?\d+)(\s*,\s*('-?\d+'|-?\d+))*\s*$") Then
            Throw New ArgumentException("Invalid id list.", "psList")
        End If
        Return psList
    End Function

End Class
