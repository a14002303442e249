' Reads and writes rows of the TDR_TransactionSummary table. Each instance holds one row's columns
' in private fields, and every query is built as SQL text by string concatenation and run through
' clsDataAccessFunctions. All calls use the "TCDataSource" connection name, except where
' GetTDRSummaryByPropoId is given another. Save inserts the instance's fields, GetDetailById loads
' them back through Ini_Process, and Update writes a subset of them keyed by TrID; the remaining
' methods work only from their parameters and leave the fields untouched. Most read methods either
' sum TrArea per certificate number and type or return DataTables and DataSets for display,
' passing caller-supplied id lists through ToIntegerList and sort keys through ToSortExpression.
' Every public method catches its own exceptions, logs them through clsFunctions.ErrorLog and then
' falls out with its return type's default value instead of rethrowing.
Option Explicit On
Imports System
Imports RALNETEC.DataAccess
Public Class TDR_TransactionSummary

#Region "Transaction Class - Private Variables "

#Region "DB Fields Either Descriptive or Non-Descriptive"
    ''' <summary>
    ''' Row key. Update and Save depend on it: Update's WHERE clause uses it, Save stores whatever
    ''' AddData returns here, and Ini_Process fills it when a row is loaded.
    ''' </summary>
    Private miTrID As Int32
    Private miFirmID As Int32
    Private miProposalID As Int32
    Private msTrNo As String
    Private mdtTrDate As DateTime
    Private mdtTrVerificationDate As DateTime
    ''' <summary>
    ''' Held as the enum so that concatenating it into SQL writes its numeric code, for example
    ''' Credit becomes 2.
    ''' </summary>
    Private miTrType As enTransactionType
    Private msTrRemarks As String
    ''' <summary>
    ''' The area totals elsewhere in this class are SUM(TrArea) over matching rows, so the value
    ''' saved here counts toward every balance reported for this certificate number and type.
    ''' </summary>
    Private mdTrArea As Double
    Private miTrStatus As enTransactionStatus
    Private msDRCNo As String
    Private miDRCType As enDRCType
    Private miApplicationType As enDRCAppType
    Private miIsBaseline As Short
    Private mdtValidityDate As DateTime
    ''' <summary>
    ''' The availability queries below only list rows where IsRevalidate is 0, so a non-zero value
    ''' set here or through UpdateValidityDate removes the row from those lists.
    ''' </summary>
    Private miIsRevalidate As Short
    Private mdAvailableArea As Double
    Private miReservationID As Int32
    Private msOwnershipLand As String
    Private mdCurrentMarketRate As Double

    ''' <summary>
    ''' Save and Update write these three columns, and several queries select them, but Ini_Process
    ''' does not copy them when a row is loaded.
    ''' </summary>
    Private mdtMRateCrtDate As DateTime
    Private mdReadyRecRate As Double
    Private msCertificateFilePath As String
#End Region

#End Region

#Region "Transaction Class - Properties"

    ''' <summary>
    ''' Each property only passes its value to or from its field, with no checks. Ini_Process
    ''' assigns through these setters, while Save and Update read the fields directly, so logic
    ''' added to a setter runs when rows are loaded or callers assign values, not when rows are
    ''' written.
    ''' </summary>
    Public Property TrID() As Int32
        Get
            Return miTrID
        End Get
        Set(ByVal Value As Int32)
            miTrID = Value
        End Set
    End Property

    Public Property FirmID() As Int32
        Get
            Return miFirmID
        End Get
        Set(ByVal Value As Int32)
            miFirmID = Value
        End Set
    End Property

    Public Property ProposalID() As Int32
        Get
            Return miProposalID
        End Get
        Set(ByVal Value As Int32)
            miProposalID = Value
        End Set
    End Property

    Public Property TrNo() As String
        Get
            Return msTrNo
        End Get
        Set(ByVal Value As String)
            msTrNo = Value
        End Set
    End Property

    Public Property TrDate() As DateTime
        Get
            Return mdtTrDate
        End Get
        Set(ByVal Value As DateTime)
            mdtTrDate = Value
        End Set
    End Property

    Public Property TrVerificationDate() As DateTime
        Get
            Return mdtTrVerificationDate
        End Get
        Set(ByVal Value As DateTime)
            mdtTrVerificationDate = Value
        End Set
    End Property

    Public Property TrType() As enTransactionType
        Get
            Return miTrType
        End Get
        Set(ByVal Value As enTransactionType)
            miTrType = Value
        End Set
    End Property

    Public Property TrRemarks() As String
        Get
            Return msTrRemarks
        End Get
        Set(ByVal Value As String)
            msTrRemarks = Value
        End Set
    End Property

    Public Property TrArea() As Double
        Get
            Return mdTrArea
        End Get
        Set(ByVal Value As Double)
            mdTrArea = Value
        End Set
    End Property

    Public Property TrStatus() As enTransactionStatus
        Get
            Return miTrStatus
        End Get
        Set(ByVal Value As enTransactionStatus)
            miTrStatus = Value
        End Set
    End Property

    Public Property DRCNo() As String
        Get
            Return msDRCNo
        End Get
        Set(ByVal Value As String)
            msDRCNo = Value
        End Set
    End Property

    Public Property DRCType() As enDRCType
        Get
            Return miDRCType
        End Get
        Set(ByVal Value As enDRCType)
            miDRCType = Value
        End Set
    End Property

    Public Property ApplicationType() As enDRCAppType
        Get
            Return miApplicationType
        End Get
        Set(ByVal Value As enDRCAppType)
            miApplicationType = Value
        End Set
    End Property

    Public Property IsBaseline() As Short
        Get
            Return miIsBaseline
        End Get
        Set(ByVal Value As Short)
            miIsBaseline = Value
        End Set
    End Property

    Public Property ValidityDate() As DateTime
        Get
            Return mdtValidityDate
        End Get
        Set(ByVal Value As DateTime)
            mdtValidityDate = Value
        End Set
    End Property

    Public Property IsRevalidate() As Short
        Get
            Return miIsRevalidate
        End Get
        Set(ByVal Value As Short)
            miIsRevalidate = Value
        End Set
    End Property

    Public Property AvailableArea() As Double
        Get
            Return mdAvailableArea
        End Get
        Set(ByVal Value As Double)
            mdAvailableArea = Value
        End Set
    End Property

    Public Property ReservationID() As Int32
        Get
            Return miReservationID
        End Get
        Set(ByVal Value As Int32)
            miReservationID = Value
        End Set
    End Property

    Public Property OwnershipLand() As String
        Get
            Return msOwnershipLand
        End Get
        Set(ByVal Value As String)
            msOwnershipLand = Value
        End Set
    End Property

    Public Property CurrentMarketRate() As Double
        Get
            Return mdCurrentMarketRate
        End Get
        Set(ByVal Value As Double)
            mdCurrentMarketRate = Value
        End Set
    End Property

    Public Property MRateCrtDate() As DateTime
        Get
            Return mdtMRateCrtDate
        End Get
        Set(ByVal Value As DateTime)
            mdtMRateCrtDate = Value
        End Set
    End Property

    Public Property ReadyRecRate() As Double
        Get
            Return mdReadyRecRate
        End Get
        Set(ByVal Value As Double)
            mdReadyRecRate = Value
        End Set
    End Property

    Public Property CertificateFilePath() As String
        Get
            Return msCertificateFilePath
        End Get
        Set(ByVal Value As String)
            msCertificateFilePath = Value
        End Set
    End Property


#End Region

#Region "Transaction Class - Public Enumration"

    ''' <summary>
    ''' All (-1) is never stored. GetTransactionDetails and GetTrDetails treat it as "no TrType
    ''' filter". Debit 1 and Credit 2 match the CASE TrType text in those queries.
    ''' </summary>
    Public Enum enTransactionType
        All = -1
        Debit = 1
        Credit = 2
    End Enum

    ''' <summary>
    ''' Codes 1 to 4 match the CASE DRCTYPE texts built into the SELECT statements below; any other
    ''' stored code is shown as '-'.
    ''' </summary>
    Public Enum enDRCType
        Reservation = 1
        Road = 2
        Builtup = 3
        Slum_TDR = 4

    End Enum

    'Enum used to define which data list is to be extracted.
    Enum EnDataList
        ''' <summary>
        ''' Chooses which branch GetTransactionDetails and GetTrDetails run. WithFirm inner-joins
        ''' the firm table, so transactions with no matching firm row are dropped. WithOutFirm
        ''' left-joins it and blanks the missing names.
        ''' </summary>
        WithFirm = 1
        WithOutFirm = 2
    End Enum

    ''' <summary>
    ''' Transaction_Approved is 3, the same value as the literal "TrStatus= 3" in the availability
    ''' queries. All (-1) means no status filter.
    ''' </summary>
    Public Enum enTransactionStatus
        All = -1
        Transaction_Pending = 1
        Transaction_Rejected = 2
        Transaction_Approved = 3
    End Enum

    ''' <summary>
    ''' Transfer (1) and Utilization (2) appear as the literals ApplicationType=1 in the
    ''' revalidation lists and ApplicationType=2 in GetUtilizedArea.
    ''' </summary>
    Public Enum enDRCAppType
        Transfer = 1
        Utilization = 2
        Cancelation = 3
    End Enum

    ''' <summary>
    ''' Picks the HAVING clause in GetAvailableDRCHolderList. BalanceArea keeps groups whose TrArea
    ''' sum is above zero, and NilArea keeps groups whose sum is exactly zero.
    ''' </summary>
    Public Enum enTrArea
        BalanceArea = 0
        NilArea = 1
    End Enum

#End Region

#Region "Transaction Class - User Defined Functions"

    ''' <summary>
    ''' Inserts every field except TrID as a new row. Callers must fill the fields first, because
    ''' nothing is read from the database.
    ''' </summary>
    Public Function Save()
        Dim lsSQL As String
        Try
            ' Strings and dates go through clsFunctions.GetQuote, while numbers and enum codes are
            ' concatenated as they are. The value list must stay in the same order as the column
            ' list above it.
            lsSQL = "INSERT INTO TDR_TransactionSummary(FirmID, ProposalID, TrNo, TrDate, TrVerificationDate,TrType,TrRemarks,TrArea,TrStatus,DRCNo,DRCType,ApplicationType,IsBaseline, ValidityDate, IsRevalidate, AvailableArea,ReservationID,OwnershipLand,CurrentMarketRate,MRateCrtDate,ReadyRecRate,CertificateFilePath)" & vbCrLf & _
                        "VALUES (" & miFirmID & "," & miProposalID & "," & clsFunctions.GetQuote(msTrNo, False) & "," & clsFunctions.GetQuote(mdtTrDate, False) & "," & clsFunctions.GetQuote(mdtTrVerificationDate, False) & "," & miTrType & "," & clsFunctions.GetQuote(msTrRemarks, False) & "," & mdTrArea & "," & miTrStatus & "," & clsFunctions.GetQuote(msDRCNo, False) & "," & _
                        miDRCType & "," & miApplicationType & "," & miIsBaseline & "," & clsFunctions.GetQuote(mdtValidityDate, False) & "," & miIsRevalidate & "," & mdAvailableArea & "," & miReservationID & "," & clsFunctions.GetQuote(OwnershipLand, False) & "," & mdCurrentMarketRate & "," & clsFunctions.GetQuote(mdtMRateCrtDate, False) & "," & mdReadyRecRate & "," & clsFunctions.GetQuote(msCertificateFilePath, False) & ")"
            ' Whatever AddData returns becomes miTrID. If any step throws, the error is only
            ' logged and miTrID keeps its earlier value. The function never assigns a return
            ' value, so callers always get Nothing back.
            miTrID = clsDataAccessFunctions.AddData(lsSQL, "TDR_TransactionSummary", "TCDataSource", Nothing)
        Catch loEx As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "TDR_TransactionSummary", "Save", loEx.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Rewrites only the columns listed below for the row whose TrID equals miTrID. FirmID,
    ''' ProposalID, TrNo, TrDate, TrType, DRCType, ApplicationType, IsBaseline, ValidityDate and
    ''' IsRevalidate keep their stored values. The statement runs inside a transaction.
    ''' </summary>
    Public Function Update()
        Dim bTrans As Boolean
        Dim lsSQL As String

        Try
            ' The flag BeginTrans returns is passed back to both CommitTrans and RollBackTrans, so
            ' it must be kept for the whole call.
            bTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSQL = "UPDATE TDR_TransactionSummary SET "
            lsSQL &= " TrVerificationDate =" & clsFunctions.GetQuote(mdtTrVerificationDate, False) & "," & vbCrLf
            lsSQL &= " TrStatus =" & miTrStatus & "," & vbCrLf
            lsSQL &= " AvailableArea =" & mdAvailableArea & "," & vbCrLf
            lsSQL &= " OwnershipLand =" & clsFunctions.GetQuote(msOwnershipLand, False) & "," & vbCrLf
            lsSQL &= " CurrentMarketRate =" & mdCurrentMarketRate & "," & vbCrLf
            lsSQL &= " ReservationID =" & miReservationID & "," & vbCrLf
            lsSQL &= " MRateCrtDate =" & clsFunctions.GetQuote(mdtMRateCrtDate, False) & "," & vbCrLf
            lsSQL &= " ReadyRecRate =" & mdReadyRecRate & "," & vbCrLf
            lsSQL &= " TrArea =" & mdTrArea & "," & vbCrLf
            lsSQL &= " DRCNo =" & clsFunctions.GetQuote(msDRCNo, False) & "," & vbCrLf
            lsSQL &= " CertificateFilePath =" & clsFunctions.GetQuote(msCertificateFilePath, False) & "," & vbCrLf
            ' This is the only SET item without a trailing comma. Any new column must be added
            ' above it, ending with its own comma, so that WHERE still follows a complete list.
            lsSQL &= " TrRemarks = " & clsFunctions.GetQuote(TrRemarks, False)

            ' miTrID must already have been set by Save or GetDetailById; otherwise the statement
            ' targets whatever row matches the field's current value.
            lsSQL &= " WHERE TrID = " & miTrID
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(bTrans, "TCDataSource")
        Catch loEx As Exception
            ' The rollback comes before the log call, so a failure inside ErrorLog cannot leave
            ' the transaction open.
            clsDataAccessFunctions.RollBackTrans(bTrans, "TCDataSource")
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS", "TDR_TransactionSummary", "Update", loEx.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Always sets IsRevalidate, and adds ValidityDate and TrVerificationDate only when their year
    ''' is after 1900. The 1/1/1900 defaults therefore mean "leave unchanged", and so does any other
    ''' date within 1900.
    ''' </summary>
    Public Function UpdateValidityDate(ByVal piTrId As Int32, ByVal piIsRevalidate As Int16, Optional ByVal pdtTrValidityDate As DateTime = #1/1/1900#, Optional ByVal pdtVerificationDate As DateTime = #1/1/1900#)
        Dim lsSQL As String

        Try
            lsSQL = "UPDATE TDR_TransactionSummary SET "
            lsSQL &= " IsRevalidate =" & piIsRevalidate & " "
            ' Example: UpdateValidityDate(5, 1) builds "UPDATE TDR_TransactionSummary SET
            ' IsRevalidate =1  WHERE TrID = 5". Adding a 2025 validity date inserts ",
            ' ValidityDate =…" before the WHERE.
            If pdtTrValidityDate.Year > 1900 Then
                lsSQL &= ", ValidityDate =" & clsFunctions.GetQuote(pdtTrValidityDate, False) & " "
            End If

            If pdtVerificationDate.Year > 1900 Then
                lsSQL &= ", TrVerificationDate =" & clsFunctions.GetQuote(pdtVerificationDate, False)
            End If
            lsSQL &= " WHERE TrID = " & piTrId
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
        Catch loEx As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS", "TDR_TransactionSummary", "UpdateValidityDate", loEx.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the stored TrArea of one row. This changes every SUM(TrArea) total that includes
    ''' that row, such as GetAvailableArea and GetAvailableDRCHolderList. No transaction is used.
    ''' </summary>
    Public Function UpdateTrArea(ByVal piTrId As Int32, ByVal pdTrArea As Double)
        Dim lsSQL As String

        Try
            lsSQL = "UPDATE TDR_TransactionSummary SET "
            lsSQL &= " TrArea =" & pdTrArea & " "
            lsSQL &= " WHERE TrID = " & piTrId
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
        Catch loEx As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS", "TDR_TransactionSummary", "UpdateTrArea", loEx.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Updates every row with the given ProposalId, not a single TrID. All transactions of a
    ''' proposal therefore get the same validity date and status in one statement.
    ''' </summary>
    Public Function ApproveTransection(ByVal piProposlaId As Int32, ByVal pdtTrValidityDate As DateTime, ByVal penTrStatus As enTransactionStatus)
        Dim lsSQL As String

        Try
            lsSQL = "UPDATE TDR_TransactionSummary SET "
            lsSQL &= " ValidityDate =" & clsFunctions.GetQuote(pdtTrValidityDate, False) & ","
            lsSQL &= " TrStatus =" & penTrStatus
            lsSQL &= " WHERE ProposalId = " & piProposlaId
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
        Catch loEx As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS", "TDR_TransactionSummary", "ApproveTransection", loEx.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up the TrID for one firm, proposal and transaction type. It returns 0 when no row
    ''' matches, and also after a logged failure.
    ''' </summary>
    Public Function GetTransactionId(ByVal piFirmId As Int32, ByVal piProposalId As Int32, ByVal piTransactionType As enTransactionType) As Int32
        Dim lsSQL As String
        Dim lodt As DataSet
        Dim liTransactionID As Int32
        Try
            liTransactionID = 0
            lsSQL = "Select TrID From TDR_TransactionSummary Where FirmId=" & piFirmId & " And ProposalId=" & piProposalId & " And TrType=" & piTransactionType
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            ' With several matches, only the first row is used. The query has no ORDER BY, so
            ' which row comes first is up to the database.
            If lodt.Tables(0).Rows.Count > 0 Then
                liTransactionID = CInt(lodt.Tables(0).Rows(0).Item("TrID"))
            Else
                liTransactionID = 0
            End If
            Return liTransactionID
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetTransactionId", ex.Message)
        Finally
            lsSQL = Nothing
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Joins proposals to sanction details by certificate number (CCNO) and CertificateType, which
    ''' is compared to the enum's numeric code. It returns the first BCPNO found, or "-" when there
    ''' is none. A NULL BCPNO fails CStr, and that error is logged, leaving Nothing as the result.
    ''' </summary>
    Public Function GetFolioNo(ByVal piDCRNO As String, ByVal psDCRType As enDRCType) As String
        Dim lsSQL As String
        Dim lodt As DataSet
        Try
            Dim lsBCPNo As String
            lsBCPNo = ""
            ' Single quotes in the certificate number are doubled, so a value like AB'1 stays
            ' inside its string literal.
            lsSQL = "Select BCPNO From ELLANO_TemplateProposals BP Inner Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalID Where CCNO='" & Replace(piDCRNO, "'", "''") & "' And CertificateType=" & psDCRType
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lodt.Tables(0).Rows.Count > 0 Then
                lsBCPNo = CStr(lodt.Tables(0).Rows(0).Item("BCPNO"))
            Else
                lsBCPNo = "-"
            End If
            Return lsBCPNo
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetFolioNo", ex.Message)
        Finally
            lsSQL = Nothing
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the same proposal and sanction join as GetFolioNo but returns the proposal id, with 0
    ''' when nothing matches.
    ''' </summary>
    Public Function GetBaseProposalId(ByVal piDCRNO As String, ByVal psDCRType As enDRCType) As Int32
        Dim lsSQL As String
        Dim lodt As DataSet
        Try
            Dim lsProposalId As String
            ' The id is held in a String and only turned back into an integer by CInt on return; 0
            ' is stored here as "0".
            lsProposalId = 0
            lsSQL = "Select BP.ProposalId From ELLANO_TemplateProposals BP Inner Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalID Where CCNO='" & Replace(piDCRNO, "'", "''") & "' And CertificateType=" & psDCRType
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lodt.Tables(0).Rows.Count > 0 Then
                lsProposalId = CStr(lodt.Tables(0).Rows(0).Item("ProposalId"))
            Else
                lsProposalId = 0
            End If
            Return CInt(lsProposalId)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetFolioNo", ex.Message)
        Finally
            lsSQL = Nothing
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the FirmId of the first transaction row for the proposal. Isnull turns a NULL FirmId
    ''' into 0, and a proposal with no rows also gives 0.
    ''' </summary>
    Public Function GetBaseProposalIdFirmId(ByVal piBaseProposalId As Int32) As Int32
        Dim lsSQL As String
        Dim lodt As DataSet
        Try
            Dim lsProposalId As String
            lsProposalId = 0
            lsSQL = "Select Isnull(FirmId,0) as FirmId From TDR_TransactionSummary Where ProposalId=" & piBaseProposalId
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lodt.Tables(0).Rows.Count > 0 Then
                lsProposalId = CStr(lodt.Tables(0).Rows(0).Item("FirmId"))
            Else
                lsProposalId = 0
            End If
            Return CInt(lsProposalId)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetBaseProposalIdFirmId", ex.Message)
        Finally
            lsSQL = Nothing
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds up TrArea over every row for one firm, certificate number and type, whatever the row's
    ''' status or application type. Example: rows of 1000, -300 and -200 give 500.
    ''' </summary>
    Public Function GetAvailableArea(ByVal piFirmId As Int32, ByVal psDRCNo As String, ByVal psDRCType As enDRCType) As Double
        Dim lsSQL As String
        Dim lodt As DataSet
        Try
            Dim ldblArea As Double
            ldblArea = 0.0
            ' An aggregate with no GROUP BY always returns exactly one row, and Isnull makes it 0
            ' when no row matches. So the Else branch below is only a fallback.
            lsSQL = "Select  Isnull(SUM(trArea),0) as TotalArea From TDR_TransactionSummary Where FirmId=" & piFirmId & " And DRCNo='" & Replace(psDRCNo, "'", "''") & "' And DRCType=" & psDRCType
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lodt.Tables(0).Rows.Count > 0 Then
                ldblArea = CDbl(lodt.Tables(0).Rows(0).Item("TotalArea"))
            Else
                ldblArea = 0.0
            End If

            Return ldblArea
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetAvailableArea", ex.Message)
        Finally
            lsSQL = Nothing
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same total as GetAvailableArea but without the firm filter, so it adds TrArea across every
    ''' firm's rows for the certificate.
    ''' </summary>
    Public Function GetAvailableDRCArea(ByVal psDRCNo As String, ByVal psDRCType As enDRCType) As Double
        Dim lsSQL As String
        Dim lodt As DataSet
        Try
            Dim ldblArea As Double
            ldblArea = 0.0
            lsSQL = "Select  Isnull(SUM(trArea),0) as TotalArea From TDR_TransactionSummary Where DRCNo='" & Replace(psDRCNo, "'", "''") & "' And DRCType=" & psDRCType
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lodt.Tables(0).Rows.Count > 0 Then
                ldblArea = CDbl(lodt.Tables(0).Rows(0).Item("TotalArea"))
            Else
                ldblArea = 0.0
            End If

            Return ldblArea
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetAvailableDRCArea", ex.Message)
        Finally
            lsSQL = Nothing
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds only rows with ApplicationType 2 (Utilization) for the certificate, across all firms
    ''' and statuses.
    ''' </summary>
    Public Function GetUtilizedArea(ByVal psDRCNo As String, ByVal psDRCType As enDRCType) As Double
        Dim lsSQL As String
        Dim lodt As DataSet
        Try
            Dim ldblArea As Double
            ldblArea = 0.0
            lsSQL = "Select  Isnull(SUM(trArea),0) as TotalArea From TDR_TransactionSummary Where DRCNo='" & Replace(psDRCNo, "'", "''") & "' And DRCType=" & psDRCType & " And ApplicationType=2 "
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lodt.Tables(0).Rows.Count > 0 Then
                ldblArea = CDbl(lodt.Tables(0).Rows(0).Item("TotalArea"))
            Else
                ldblArea = 0.0
            End If

            Return ldblArea
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetUtilizedArea", ex.Message)
        Finally
            lsSQL = Nothing
            lodt = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Loads one row into this instance by TrID. When nothing matches, the fields keep their
    ''' current values and no error is raised. The function never assigns a return value.
    ''' </summary>
    Public Function GetDetailById(ByVal piTrID As Long)
        Dim lsSQL As String
        Dim lodt As DataTable

        Try

            ' "Where 1 = 1" lets every condition be appended with a leading AND.
            lsSQL = "Select TrID, FirmID, ProposalID, TrNo, TrDate, TrVerificationDate,TrType,TrRemarks,TrArea,TrStatus,DRCNo, DRCType,ApplicationType,IsBaseline, ValidityDate, IsRevalidate, AvailableArea,ReservationID,OwnershipLand,CurrentMarketRate,MRateCrtDate,ReadyRecRate,CertificateFilePath " & _
                    " From TDR_TransactionSummary Where 1 = 1  "
            lsSQL &= " AND   TrID = " & piTrID
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If lodt.Rows.Count > 0 Then
                ' Only the first returned row is copied. Errors raised while copying, such as a
                ' NULL column, are caught and logged below.
                Call Ini_Process(lodt.Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetDetailById", ex.Message)
        Finally
            lsSQL = Nothing
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every transaction row of a proposal, without status filters, in whatever order the
    ''' database gives. psDataSource allows a connection name other than "TCDataSource".
    ''' </summary>
    Public Function GetTDRSummaryByPropoId(ByVal piProposalId As Long, Optional ByVal psDataSource As String = "TCDataSource") As DataTable
        Dim lsSQL As String
        Dim lodT As DataTable
        Try
            lsSQL = "Select TrID, FirmID, ProposalID, TrNo, TrDate, TrVerificationDate,TrType,TrRemarks,TrArea,TrStatus,DRCNo, DRCType,ApplicationType,IsBaseline, ValidityDate, IsRevalidate, AvailableArea,ReservationID,OwnershipLand,CurrentMarketRate,MRateCrtDate,ReadyRecRate,CertificateFilePath" & _
                    " From TDR_TransactionSummary "
            lsSQL &= " Where  ProposalID = " & piProposalId
            lodT = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, psDataSource, Nothing).Tables(0)
            Return lodT
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetTDRSummaryByPropoId", ex.Message)
        Finally
            lsSQL = Nothing
            lodT = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists one firm's transactions with code columns turned into text and an owner name from
    ''' DBO.GetTransfreeName. Each optional filter is applied only when its text is not blank. The
    ''' type, application and status filters take comma-separated numeric codes.
    ''' </summary>
    Public Function GetTransactionSummary(ByVal piFirmId As Long, Optional ByVal piDCRNO As String = "", Optional ByVal psDCRType As String = "", Optional ByVal psDCRAppType As String = "", Optional ByVal psTransectionType As String = "", Optional ByVal psTransectionStatus As String = "") As DataSet
        Dim lsSQL As String
        Dim lodt As DataSet

        Try
            lsSQL = "Select TrID, FirmID, ProposalID, TrNo, TrDate, TrVerificationDate,TrType,TrRemarks,TrArea,TrStatus,DRCNo, CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & _
                    "WHEN 2 THEN 'Road'" & vbTab & _
                    "WHEN 3 THEN 'BuiltUp' " & vbTab & _
                    "WHEN 4 THEN 'Slum TDR' ELSE '-' " & _
                    "END AS DRCTypeName, CASE ApplicationType " & _
                    "WHEN 1 THEN 'Transfer'" & vbTab & _
                    "WHEN 2 THEN 'Utilization' WHEN 3 THEN 'Cancelation' ELSE '-' " & vbTab & _
                    "END AS ApplicationTypeName, ValidityDate, DRCType,ApplicationType,IsBaseline,AvailableArea,ReservationID,OwnershipLand, " & _
                    "DBO.GetTransfreeName(ProposalID, TrType, ApplicationType) as OwnerName,MRateCrtDate,ReadyRecRate,CertificateFilePath    From TDR_TransactionSummary "
            lsSQL &= " Where FirmId = " & piFirmId
            If Trim(piDCRNO) <> "" Then
                lsSQL += " And DRCNo='" & Replace(piDCRNO, "'", "''") & "'"
            End If
            If Trim(psDCRType) <> "" Then
                ' Example: psDCRType " 1, 3" becomes "And DRCType IN (1,3)". A non-numeric item
                ' makes ToIntegerList throw, which ends here as a logged error and a Nothing
                ' result.
                lsSQL += " And DRCType IN (" & ToIntegerList(psDCRType) & ")"
            End If
            If Trim(psDCRAppType) <> "" Then
                lsSQL += " And ApplicationType IN (" & ToIntegerList(psDCRAppType) & ")"
            End If
            If Trim(psTransectionType) <> "" Then
                lsSQL += " And TrType IN (" & ToIntegerList(psTransectionType) & ")"
            End If
            If Trim(psTransectionStatus) <> "" Then
                lsSQL += " And TrStatus IN (" & ToIntegerList(psTransectionStatus) & ")"
            End If
            ' Rows come back in ascending TrId order.
            lsSQL += " Order By TrId ASC "
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            GetTransactionSummary = lodt
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetDetailById", ex.Message)
        Finally
            lsSQL = Nothing
            lodt = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Lists approved (TrStatus 3), non-revalidated certificates of the given firms, with TrArea
    ''' summed per group. It joins proposals and locations so that it can filter by area code and
    ''' show the location name.
    ''' </summary>
    Public Function GetAvailableDRCForUtilization(ByVal psFirmId As String, ByVal iSectorId As Int32) As DataTable
        Dim lsSQL As String
        Dim lodt As DataTable

        Try
            lsSQL = "Select FirmId, DRCNo, DRCType, Sum(TrArea) as TotalArea,ValidityDate, AreaCode,RL.LocationName,MRateCrtDate,ReadyRecRate,CertificateFilePath,CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & _
                    "WHEN 2 THEN 'Road'" & vbTab & _
                    "WHEN 3 THEN 'BuiltUp' WHEN 4 THEN 'Slum TDR' ELSE '-' " & vbTab & _
                    "END AS DRCTypeName From TDR_TransactionSummary TS Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=TS.ProposalId Inner Join Record$Location RL On RL.LocationID=BP.AreaCode Where 1=1 "

            lsSQL += " And  TrStatus= 3 And IsRevalidate=0 "
            lsSQL += " And  FirmId IN (" & ToIntegerList(psFirmId) & ")"

            ' Turns the caller's sector id into the list of area codes it may draw from, for
            ' example 130 gives "2,130,131,132". The query then keeps only proposals whose
            ' AreaCode is in that list.
            Dim lsSectors As String = GetUtilizationSector(iSectorId)
            ' An unknown sector id makes GetUtilizationSector return Nothing. In VB, Nothing
            ' compares equal to "", so the area filter is skipped and all areas are returned.
            If lsSectors <> "" Then
                lsSQL += " And  BP.AreaCode IN (" & ToIntegerList(lsSectors) & ")"
            End If

            ' Every non-summed column is part of the grouping. Rows of one certificate that differ
            ' in ValidityDate, location or rate fields therefore appear as separate totals.
            lsSQL += " Group By FirmID,DRCNo, DRCType,ValidityDate,AreaCode,LocationName, MRateCrtDate,ReadyRecRate,CertificateFilePath "
            lsSQL += "  Order by DRCNo, DRCTYPE ASC "

            lodt = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lodt
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "TDR_TransactionSummary", "GetAvailableDRCForUtilization", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists approved, non-revalidated certificates of the given firms, with TrArea summed per
    ''' certificate and per the other grouped columns. Sorting is either caller-chosen or by DRCNo
    ''' then DRCType.
    ''' </summary>
    Public Function GetAvailableDRC(ByVal psFirmId As String, Optional ByVal psSortBy As String = "", Optional ByVal pbSortAscending As Boolean = False) As DataTable
        Dim lsSQL As String
        Dim lodt As DataTable

        Try
            lsSQL = "Select FirmId, DRCNo, DRCType, Sum(TrArea) as TotalArea,ValidityDate,ReservationID,OwnershipLand,MRateCrtDate,ReadyRecRate,CertificateFilePath,CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & _
                    "WHEN 2 THEN 'Road'" & vbTab & _
                    "WHEN 3 THEN 'BuiltUp' WHEN 4 THEN 'Slum TDR' ELSE '-' " & vbTab & _
                    "END AS DRCTypeName From TDR_TransactionSummary Where 1=1 "
            lsSQL += " And  TrStatus= 3 And IsRevalidate=0 "
            lsSQL += " And  FirmId IN (" & ToIntegerList(psFirmId) & ")"
            lsSQL += " Group By FirmId, DRCNo, DRCType, ValidityDate, ReservationID,OwnershipLand,MRateCrtDate,ReadyRecRate,CertificateFilePath "
            If psSortBy <> "" Then
                lsSQL += " Order By " & ToSortExpression(psSortBy)
                ' DESC is added only when descending order is asked for and the sort text has no
                ' direction yet. Example: "DRCNo" with the default False gives "Order By [DRCNo]
                ' DESC", while "DRCNo asc" becomes "[DRCNo] ASC" and nothing is added.
                If pbSortAscending = False AndAlso Not (lsSQL.EndsWith(" ASC") OrElse lsSQL.EndsWith(" DESC")) Then
                    lsSQL += " DESC "
                End If
            Else
                lsSQL += "  Order by DRCNo, DRCTYPE ASC "
            End If
            lodt = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lodt
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "TDR_TransactionSummary", "GetAvailableDRC", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns each distinct certificate number that one firm holds in approved, non-revalidated
    ''' rows of the listed DRC types.
    ''' </summary>
    Public Function GetAvailableDRCNo(ByVal piFirmId As Int32, ByVal psDCRType As String) As DataTable
        Dim lsSQL As String
        Dim lodt As DataTable

        Try
            lsSQL = "Select Distinct DRCNo From TDR_TransactionSummary Where 1=1 "

            lsSQL += " And  TrStatus= 3 And IsRevalidate=0 "
            lsSQL += " And  FirmId IN (" & piFirmId & ")"
            lsSQL += " And  DRCType IN (" & ToIntegerList(psDCRType) & ")"
            lodt = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lodt
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "TDR_TransactionSummary", "GetAvailableDRCNo", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gives the same grouped totals as GetAvailableDRC, narrowed to one certificate number and a
    ''' list of DRC types. The single number is written as a one-item IN list.
    ''' </summary>
    Public Function GetAvailableDRCForUse(ByVal psFirmId As String, ByVal piDCRNO As String, ByVal psDCRType As String) As DataTable
        Dim lsSQL As String
        Dim lodt As DataTable

        Try
            lsSQL = "Select FirmId, DRCNo, DRCType, Sum(TrArea) as TotalArea,ValidityDate,ReservationID,OwnershipLand,MRateCrtDate,ReadyRecRate,CertificateFilePath, CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & _
                    "WHEN 2 THEN 'Road'" & vbTab & _
                    "WHEN 3 THEN 'BuiltUp' WHEN 4 THEN 'Slum TDR' ELSE '-' " & vbTab & _
                    "END AS DRCTypeName From TDR_TransactionSummary Where 1=1 "

            lsSQL += " And  TrStatus= 3 And IsRevalidate=0 "
            lsSQL += " And  FirmId IN (" & ToIntegerList(psFirmId) & ")"
            lsSQL += " And  DRCNo IN ('" & Replace(piDCRNO, "'", "''") & "')"
            lsSQL += " And  DRCType IN (" & ToIntegerList(psDCRType) & ")"

            lsSQL += " Group By FirmId, DRCNo, DRCType, ValidityDate,ReservationID,OwnershipLand,MRateCrtDate,ReadyRecRate,CertificateFilePath "

            lodt = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lodt
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "TDR_TransactionSummary", "GetAvailableDRC", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists Transfer rows (ApplicationType 1) with positive TrArea for the given firms, one row
    ''' per TrId, with the proposal's BCPNO. The month, revalidation flag and sort are optional.
    ''' </summary>
    Public Function GetRevalidationDRC(ByVal psFirmId As String, Optional ByVal piMonth As Integer = 0, Optional ByVal psSortBy As String = "", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal piIsRevalidate As Int16 = -1) As DataTable
        Dim lsSQL As String
        Dim lodt As DataTable

        Try
            lsSQL = "Select Distinct TrId, TS.ProposalID, BP.BCPNO, FirmId, DRCNo, DRCType, TrArea as TotalArea,ValidityDate,TS.ReservationID,TS.OwnershipLand,TS.MRateCrtDate,TS.ReadyRecRate,TS.CertificateFilePath,CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & _
                    "WHEN 2 THEN 'Road'" & vbTab & _
                    "WHEN 3 THEN 'BuiltUp' WHEN 4 THEN 'Slum TDR' ELSE '-' " & vbTab & _
                    "END AS DRCTypeName From TDR_TransactionSummary TS Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=TS.ProposalId Where 1=1 And ApplicationType=1 And TrArea > 0 "
            lsSQL += " And  FirmId IN (" & ToIntegerList(psFirmId) & ")"
            If piMonth > 0 Then
                ' DATEDIFF(MONTH, …) counts month boundaries crossed between ValidityDate and now.
                ' Example: a validity date in March checked in June gives 3, so piMonth 3 includes
                ' the row and piMonth 4 excludes it.
                lsSQL += " And DATEDIFF(MONTH,ValidityDate,getDate()) >=" & piMonth
            End If
            ' -1 means no IsRevalidate filter, so 0 can still be asked for explicitly.
            If piIsRevalidate <> -1 Then
                lsSQL += " And  IsRevalidate IN (" & piIsRevalidate & ")"
            End If
            If psSortBy <> "" Then
                lsSQL += " Order By " & ToSortExpression(psSortBy)
                ' Here DESC is added whenever pbSortAscending is False, without checking for a
                ' direction already given in psSortBy.
                If pbSortAscending = False Then
                    lsSQL += " DESC "
                End If
            Else
                lsSQL += "  Order by DRCNo, DRCTYPE, ValidityDate ASC "
            End If
            lodt = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lodt
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "TDR_TransactionSummary", "GetRevalidationDRC", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Like GetRevalidationDRC but with no TrArea &gt; 0 condition and an optional firm list. An
    ''' empty psFirmId lists every firm's Transfer rows.
    ''' </summary>
    Public Function GetPendingRevalidationDRC(Optional ByVal psFirmId As String = "", Optional ByVal piMonth As Integer = 0, Optional ByVal piIsRevalidate As Int16 = 0, Optional ByVal psSortBy As String = "", Optional ByVal pbSortAscending As Boolean = False) As DataTable
        Dim lsSQL As String
        Dim lodt As DataTable

        Try
            lsSQL = "Select Distinct TrID, FirmId, DRCNo, DRCType, TrArea as TotalArea,ValidityDate, TS.ProposalID, BP.BCPNO,TS.MRateCrtDate,TS.ReadyRecRate,TS.CertificateFilePath,CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & _
                    "WHEN 2 THEN 'Road'" & vbTab & _
                    "WHEN 3 THEN 'BuiltUp' WHEN 4 THEN 'Slum TDR' ELSE '-' " & vbTab & _
                    "END AS DRCTypeName From TDR_TransactionSummary TS Inner Join ELLANO_TemplateProposals BP On BP.ProposalID=TS.ProposalId Where 1=1 And ApplicationType=1 "
            If Trim(psFirmId) <> "" Then
                lsSQL += " And  FirmId IN (" & ToIntegerList(psFirmId) & ")"
            End If
            If piMonth > 0 Then
                lsSQL += " And DATEDIFF(MONTH,ValidityDate,getDate()) >=" & piMonth
            End If
            ' The IsRevalidate filter applies only for values above 0, so the default 0 means no
            ' filter rather than "IsRevalidate = 0".
            If piIsRevalidate > 0 Then
                lsSQL += " And  IsRevalidate IN (" & piIsRevalidate & ")"
            End If
            If psSortBy <> "" Then
                lsSQL += " Order By " & ToSortExpression(psSortBy)
                If pbSortAscending = False Then
                    lsSQL += " DESC "
                End If
            Else
                lsSQL += "  Order by DRCNo, DRCTYPE ASC "
            End If
            lodt = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lodt
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "TDR_TransactionSummary", "GetPendingRevalidationDRC", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists distinct proposals that have transaction rows, joined to their message and status
    ''' records. It keeps only messages of the given type and subtype, and turns status, DRC type
    ''' and application type codes into text.
    ''' </summary>
    Public Function GetAllTransaction(ByVal piMsgType As Int32, ByVal piMsgSubTypId As Int32, Optional ByVal psFirmId As String = "", Optional ByVal psTransectionStatus As enTransactionStatus = enTransactionStatus.Transaction_Pending, Optional ByVal piDRCType As Int32 = 0, Optional ByVal piAppType As String = "", Optional ByVal psSortBy As String = "", Optional ByVal pbSortAscending As Boolean = False) As DataTable
        Dim lsSQL As String
        Dim lodt As DataTable

        Try
            lsSQL = "Select Distinct BP.ProposalID, BCPNO, InwardDate, ProposalStatus, DRCNo, DRCType, ApplicationType, ArchitectID, DeveloperName, OwnerPeth,TD.MRateCrtDate,TD.ReadyRecRate,TD.CertificateFilePath," & _
                    "CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & _
                    "WHEN 2 THEN 'Road'" & vbTab & _
                    "WHEN 3 THEN 'BuiltUp' WHEN 4 THEN 'Slum TDR' ELSE '-' " & vbTab & _
                    "END AS DRCTypeName, CASE ProposalStatus " & _
                    "WHEN 1 THEN 'Pending'" & vbTab & _
                    "WHEN 2 THEN 'Rejected'" & vbTab & _
                    "WHEN 3 THEN 'Approved' " & vbTab & _
                    "ELSE '-' " & vbTab & _
                    "END AS ProposalStatusName, CASE ApplicationType " & _
                    "WHEN 1 THEN 'Transfer'" & vbTab & _
                    "WHEN 2 THEN 'Utilization' WHEN 3 THEN 'Cancelation' ELSE '-' " & vbTab & _
                    "END AS ApplicationTypeName, " & _
                    "ValidityDate From ELLANO_TemplateProposals BP Inner Join Message Msg On Msg.MsgId=BP.DocID Inner Join BP_Proposal_Status BPS On BPS.ProposalID=BP.ProposalID Inner Join TDR_TransactionSummary TD On TD.ProposalID=BP.ProposalID Where Msg.MsgTypId=" & piMsgType & " And MsgSubTypId=" & piMsgSubTypId
            If Trim(psFirmId) <> "" Then
                lsSQL += " And  TD.FirmId IN (" & ToIntegerList(psFirmId) & ")"
            End If

            ' The status is always filtered. Concatenating the enum writes its numeric code, so
            ' the default Transaction_Pending gives "ProposalStatus IN (1)".
            lsSQL += " And  ProposalStatus IN (" & psTransectionStatus & ")"
            If piDRCType > 0 Then
                lsSQL += " And  TD.DRCType IN (" & piDRCType & ")"
            End If
            If Trim(piAppType) <> "" Then
                lsSQL += " And  TD.ApplicationType IN (" & ToIntegerList(piAppType) & ")"
            End If
            If psSortBy <> "" Then
                lsSQL += " Order By " & ToSortExpression(psSortBy)
                If pbSortAscending = False Then
                    lsSQL += " DESC "
                End If
            Else
                lsSQL += "  Order by DRCNo, DRCTYPE ASC "
            End If
            lodt = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lodt
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "TDR_TransactionSummary", "GetAllTransaction", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns transaction rows with code columns turned into text, in the shape chosen by
    ''' psListType. Numeric and enum filters apply only when above 0 or not All; string filters
    ''' apply only when not blank.
    ''' </summary>
    Public Function GetTransactionDetails(Optional ByVal piProposalId As Long = 0, Optional ByVal piFirmId As Long = 0, Optional ByVal piDCRNO As String = "", Optional ByVal psDCRType As String = "", Optional ByVal psDCRAppType As String = "", Optional ByVal psTransectionType As enTransactionType = enTransactionType.All, Optional ByVal psTransectionStatus As enTransactionStatus = enTransactionStatus.All, Optional ByVal psListType As EnDataList = EnDataList.WithFirm) As DataSet
        Dim lsSQL As String
        Dim lodt As DataSet
        Try

            If psListType = EnDataList.WithFirm Then
                ' The status text is aliased TrTypeName as well, the same name as the type text
                ' before it, so reading these columns by name needs care.
                lsSQL = "Select TrID, TS.FirmID, BP.BCPNo,  TS.ProposalID, TrNo, TrDate, TrVerificationDate,TrType,TrRemarks,TrArea,TrStatus,DRCNo,TS.MRateCrtDate,TS.ReadyRecRate,TS.CertificateFilePath," & _
                            " CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & _
                             "WHEN 2 THEN 'Road'" & _
                             " WHEN 3 THEN 'BuiltUp' WHEN 4 THEN 'Slum TDR' ELSE '-' END AS DRCTypeName," & _
                             " CASE ApplicationType" & _
                             " WHEN 1 THEN 'Transfer'" & _
                             " WHEN 2 THEN 'Utilization' WHEN 3 THEN 'Cancelation' ELSE '-' END AS ApplicationTypeName, TrStatus," & _
                             " CASE TrType" & _
                             " WHEN 1 THEN 'Debit' WHEN 2 THEN 'Credit' ELSE '-' " & vbTab & _
                             "END AS TrTypeName, CASE TrStatus" & _
                             " WHEN 1 THEN 'Pending'" & _
                             " WHEN 2 THEN 'Rejected'" & vbTab & _
                             "WHEN 3 THEN 'Approved'" & _
                             " ELSE '-'" & _
                             " END AS TrTypeName, DRCType,ApplicationType,IsBaseline, FD.FirmName, ValidityDate,TS.ReservationID,TS.OwnershipLand, " & _
                            "DBO.GetTransfreeName(TS.ProposalID, TrType, ApplicationType) as OwnerName " & _
                            "From TDR_TransactionSummary TS" & _
                        " Inner Join B_FirmDetails FD On FD.FirmId=TS.FirmId" & _
                        " Left Outer Join ELLANO_TemplateProposals BP On BP.ProposalId=TS.ProposalId" & _
                        " Where 1=1 "
                If piProposalId > 0 Then
                    lsSQL &= " AND   TS.ProposalID = " & piProposalId
                End If
                If piFirmId > 0 Then
                    lsSQL &= " AND TS.FirmId = " & piFirmId
                End If
                If Trim(piDCRNO) <> "" Then
                    lsSQL += " And DRCNo='" & Replace(piDCRNO, "'", "''") & "'"
                End If
                If Trim(psDCRType) <> "" Then
                    lsSQL += " And DRCType IN (" & ToIntegerList(psDCRType) & ")"
                End If
                If Trim(psDCRAppType) <> "" Then
                    lsSQL += " And ApplicationType IN (" & ToIntegerList(psDCRAppType) & ")"
                End If
                ' The enum's numeric code goes straight into a one-item IN list, for example Debit
                ' gives "TrType IN (1)".
                If psTransectionType <> enTransactionType.All Then
                    lsSQL += " And TrType IN (" & psTransectionType & ")"
                End If
                If psTransectionStatus <> enTransactionStatus.All Then
                    lsSQL += " And TrStatus IN (" & psTransectionStatus & ")"
                End If
                lsSQL += " Order By TrId, TS.ProposalId ASC "
                lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
                GetTransactionDetails = lodt
                ' Leaves after the WithFirm query, so at most one of the two branches runs. Any
                ' other psListType value assigns nothing and the result is Nothing.
                Exit Function

            End If

            If psListType = EnDataList.WithOutFirm Then
                ' Left-joins firms and proposals and turns missing BCPNo and FirmName into empty
                ' strings, so transactions with no firm row still appear. This branch also selects
                ' CurrentMarketRate.
                lsSQL = "Select TrID, TS.FirmID, Isnull(BP.BCPNo,'') as BCPNo,  TS.ProposalID, TrNo, TrDate, TrVerificationDate,TrType,TrRemarks,TrArea,TrStatus,DRCNo,TS.MRateCrtDate,TS.ReadyRecRate,TS.CertificateFilePath," & _
                        " CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & _
                         "WHEN 2 THEN 'Road'" & _
                         " WHEN 3 THEN 'BuiltUp' WHEN 4 THEN 'Slum TDR' ELSE '-' END AS DRCTypeName," & _
                         " CASE ApplicationType" & _
                         " WHEN 1 THEN 'Transfer'" & _
                         " WHEN 2 THEN 'Utilization' WHEN 3 THEN 'Cancelation' ELSE '-' END AS ApplicationTypeName, TrStatus," & _
                         " CASE TrType" & _
                         " WHEN 1 THEN 'Debit' WHEN 2 THEN 'Credit' ELSE '-' " & vbTab & _
                         "END AS TrTypeName, CASE TrStatus" & _
                         " WHEN 1 THEN 'Pending'" & _
                         " WHEN 2 THEN 'Rejected'" & vbTab & _
                         "WHEN 3 THEN 'Approved'" & _
                         " ELSE '-'" & _
                         " END AS TrTypeName, DRCType,ApplicationType,IsBaseline, Isnull(FD.FirmName,'') as FirmName, ValidityDate,TS.ReservationID,TS.OwnershipLand,TS.CurrentMarketRate, " & _
                        "DBO.GetTransfreeName(TS.ProposalID, TrType, ApplicationType) as OwnerName " & _
                        "From TDR_TransactionSummary TS" & _
                        " Left Outer Join B_FirmDetails FD On FD.FirmId=TS.FirmId" & _
                        " Left Outer Join ELLANO_TemplateProposals BP On BP.ProposalId=TS.ProposalId" & _
                        " Where 1=1 "
                If piProposalId > 0 Then
                    lsSQL &= " AND   TS.ProposalID = " & piProposalId
                End If
                If piFirmId > 0 Then
                    lsSQL &= " AND TS.FirmId = " & piFirmId
                End If
                If Trim(piDCRNO) <> "" Then
                    lsSQL += " And DRCNo='" & Replace(piDCRNO, "'", "''") & "'"
                End If
                If Trim(psDCRType) <> "" Then
                    lsSQL += " And DRCType IN (" & ToIntegerList(psDCRType) & ")"
                End If
                If Trim(psDCRAppType) <> "" Then
                    lsSQL += " And ApplicationType IN (" & ToIntegerList(psDCRAppType) & ")"
                End If
                If psTransectionType <> enTransactionType.All Then
                    lsSQL += " And TrType IN (" & psTransectionType & ")"
                End If
                If psTransectionStatus <> enTransactionStatus.All Then
                    lsSQL += " And TrStatus IN (" & psTransectionStatus & ")"
                End If
                lsSQL += " Order By TrId, TS.ProposalId ASC "
                lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
                GetTransactionDetails = lodt
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetTransactionDetails", ex.Message)
        Finally
            lsSQL = Nothing
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the row's columns into the properties by name. Each Object value is converted
    ''' implicitly to the property type, so a DBNull in any column throws InvalidCastException.
    ''' Properties assigned before that column keep their new values.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Me.TrID = pyDataRow.Item("TrID")
        Me.FirmID = pyDataRow.Item("FirmID")
        Me.ProposalID = pyDataRow.Item("ProposalID")
        Me.TrNo = pyDataRow.Item("TrNo")
        Me.TrDate = pyDataRow.Item("TrDate")
        Me.TrVerificationDate = pyDataRow.Item("TrVerificationDate")
        Me.TrType = pyDataRow.Item("TrType")
        Me.TrRemarks = pyDataRow.Item("TrRemarks")
        Me.TrArea = pyDataRow.Item("TrArea")
        Me.TrStatus = pyDataRow.Item("TrStatus")
        Me.DRCNo = pyDataRow.Item("DRCNo")
        Me.DRCType = pyDataRow.Item("DRCType")
        Me.ApplicationType = pyDataRow.Item("ApplicationType")
        Me.IsBaseline = pyDataRow.Item("IsBaseline")
        Me.ValidityDate = pyDataRow.Item("ValidityDate")
        Me.IsRevalidate = pyDataRow.Item("IsRevalidate")
        Me.AvailableArea = pyDataRow.Item("AvailableArea")
        Me.ReservationID = pyDataRow.Item("ReservationID")
        Me.OwnershipLand = pyDataRow.Item("OwnershipLand")
        Me.CurrentMarketRate = pyDataRow.Item("CurrentMarketRate")
    End Sub


    ''' <summary>
    ''' Maps a sector id to a comma-separated list of area codes. Ids in the same group return the
    ''' same list, for example 3 and 133 both give "3,133".
    ''' </summary>
    Private Function GetUtilizationSector(ByVal iSectorId As Int32) As String
        Dim lsSectorStr As String
        Select Case iSectorId
            Case 1
                lsSectorStr = "1"
            Case 2
                lsSectorStr = "2,130,131,132"
            Case 130
                lsSectorStr = "2,130,131,132"
            Case 131
                lsSectorStr = "2,130,131,132"
            Case 132
                lsSectorStr = "2,130,131,132"
            Case 3
                lsSectorStr = "3,133"
            Case 133
                lsSectorStr = "3,133"
            Case 4
                lsSectorStr = "1,2,130,131,132,3,133,4,81,12,162"
            Case 81
                lsSectorStr = "1,2,130,131,132,3,133,4,81,12,162"
            Case 82
                lsSectorStr = "1,2,130,131,132,3,133,4,81,82,161,12,162,13,163"
            Case 161
                lsSectorStr = "1,2,130,131,132,3,133,4,81,82,161,12,162,13,163"
            Case 10
                lsSectorStr = "10"
            Case 12
                lsSectorStr = "1,2,130,131,132,3,133,4,81,12,162"
            Case 162
                lsSectorStr = "1,2,130,131,132,3,133,4,81,12,162"
            Case 13
                lsSectorStr = "1,2,130,131,132,3,133,4,81,82,161,12,162,13,163"
            Case 163
                lsSectorStr = "1,2,130,131,132,3,133,4,81,82,161,12,162,13,163"
            Case 14
                lsSectorStr = "1,2,130,131,132,3,133,4,81,82,161,12,162,13,163,14,15"
            Case 15
                lsSectorStr = "1,2,130,131,132,3,133,4,81,82,161,12,162,13,163,14,15"
        End Select
        ' Ids with no Case leave lsSectorStr unassigned, so the function returns Nothing.
        ' GetAvailableDRCForUtilization reads that as "no area filter".
        Return lsSectorStr
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated list as plain integers, so only digits, signs and commas reach
    ''' the IN clauses. Items are split on commas, empty and blank items are dropped, and each item
    ''' is trimmed and parsed as a Long using invariant culture.
    ''' </summary>
    Private Function ToIntegerList(ByVal psList As String) As String
        Dim loValues As New System.Collections.Generic.List(Of String)
        For Each lsItem As String In psList.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            If Trim(lsItem) <> "" Then
                ' Example: " 1, +2,,3 " becomes "1,2,3". Text that is not a whole number throws
                ' FormatException, and a value beyond the Long range throws OverflowException;
                ' both go to the caller's catch.
                loValues.Add(Long.Parse(Trim(lsItem), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        Return String.Join(",", loValues)
    End Function

    ''' <summary>
    ''' Turns a comma-separated sort list into bracket-quoted column names. A trailing ASC or DESC
    ''' is kept in upper case. Example: "TS.ValidityDate desc, DRCNo" gives "[TS].[ValidityDate]
    ''' DESC, [DRCNo]".
    ''' </summary>
    Private Function ToSortExpression(ByVal psSortBy As String) As String
        Dim loTerms As New System.Collections.Generic.List(Of String)
        For Each lsTerm As String In psSortBy.Split(","c)
            Dim lsName As String = Trim(lsTerm)
            Dim lsDirection As String = ""
            Dim liSpace As Integer = lsName.LastIndexOf(" "c)
            ' A direction is looked for only after a space that is not at the start, so a term
            ' that is just "DESC" is treated as a column name. A space inside a name with no
            ' direction word, as in "Total Area", stays inside the brackets.
            If liSpace > 0 Then
                Dim lsLast As String = lsName.Substring(liSpace + 1).ToUpperInvariant()
                If lsLast = "ASC" OrElse lsLast = "DESC" Then
                    lsDirection = " " & lsLast
                    lsName = Trim(lsName.Substring(0, liSpace))
                End If
            End If
            Dim loParts As New System.Collections.Generic.List(Of String)
            For Each lsPart As String In lsName.Split("."c)
                ' Each dotted part loses one pair of outer brackets it may already have, and any ]
                ' left inside is doubled. This keeps the name in a single quoted identifier:
                ' "[DRCNo]" and "DRCNo" both give "[DRCNo]".
                loParts.Add("[" & Trim(lsPart).TrimStart("["c).TrimEnd("]"c).Replace("]", "]]") & "]")
            Next
            loTerms.Add(String.Join(".", loParts) & lsDirection)
        Next
        Return String.Join(", ", loTerms)
    End Function

    ''' <summary>
    ''' Lists, per certificate number, type and firm, the approved (TrStatus 3) balance as
    ''' SUM(TrArea), together with firm details, values from the DBO helper functions and DRC type
    ''' text. The optional filters narrow the firm, number and type, and menTrArea selects the
    ''' balance condition.
    ''' </summary>
    Public Function GetAvailableDRCHolderList(Optional ByVal piFirmId As Int32 = 0, Optional ByVal psDRCNO As String = "", Optional ByVal psDCRType As String = "", Optional ByVal menTrArea As enTrArea = enTrArea.BalanceArea) As DataTable
        Dim lsSQL As String
        Dim lodt As DataTable

        Try
            lsSQL = "Select DRCNO, DRCType, TD.FirmID, FD.FirmName, FD.Address,DBO.GetTransferArea(DRCNO, DRCType, TD.FirmID) as TransferArea,TD.MRateCrtDate,TD.ReadyRecRate,TD.CertificateFilePath, DBO.GetBaseFileNO(DRCNO, DRCType) as FileNO, SUM(trArea) as BalanceArea, DBO.GetTotalDRCArea(DRCNO, DRCType) as TotalArea, " & _
                    "CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & _
                    "WHEN 2 THEN 'Road'" & _
                    " WHEN 3 THEN 'BuiltUp' WHEN 4 THEN 'Slum TDR' ELSE '-' " & _
                    "END AS DRCTypeName From TDR_TransactionSummary TD Inner Join B_FirmDetails FD On TD.FirmID=FD.FirmId Where TrStatus=3 "
            If piFirmId > 0 Then
                lsSQL += " And  TD.FirmId IN (" & piFirmId & ")"
            End If
            If Trim(psDRCNO) <> "" Then
                lsSQL += " And  DRCNO='" & Replace(psDRCNO, "'", "''") & "'"
            End If
            If Trim(psDCRType) <> "" Then
                ' DRCType is compared to a quoted string here, not an IN list, so psDCRType holds
                ' one code.
                lsSQL += " And  DRCType='" & Replace(psDCRType, "'", "''") & "'"
            End If
            lsSQL += " Group By DRCNO, DRCType, TD.FirmID,FD.FirmName, FD.Address, TD.MRateCrtDate,TD.ReadyRecRate,TD.CertificateFilePath "
            ' With BalanceArea only groups with a positive total are kept, and with NilArea only
            ' groups totalling exactly 0. Groups with a negative total match neither condition.
            If menTrArea = enTrArea.BalanceArea Then
                lsSQL += " Having SUM(trArea)>0 "
            ElseIf menTrArea = enTrArea.NilArea Then
                lsSQL += " Having SUM(trArea)=0 "
            End If

            lodt = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lodt
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "TDR_TransactionSummary", "GetAvailableDRCHolderList", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Gives the firm's net TrArea for a certificate, minus the selling_Area of its advertisements
    ''' whose Offer_ValidityDate has not yet passed. Example: a net 500 with live offers of 120
    ''' returns 380.
    ''' </summary>
    Public Function GetAvailableAreaForSell(ByVal piFirmId As Int32, ByVal psDRCNo As String, ByVal psDRCType As enDRCType) As Double
        Dim lsSQL As String
        Dim lodt As DataSet
        Try
            Dim ldblArea As Double
            Dim ldblAdvArea As Double
            Dim ldblTransArea As Double
            ldblArea = 0.0
            lsSQL = "Select  Isnull(SUM(trArea),0) as TotalArea From TDR_TransactionSummary Where FirmId=" & piFirmId & " And DRCNo='" & Replace(psDRCNo, "'", "''") & "' And DRCType=" & psDRCType
            lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lodt.Tables(0).Rows.Count > 0 Then
                ldblArea = CDbl(lodt.Tables(0).Rows(0).Item("TotalArea"))
            Else
                ldblArea = 0.0
            End If
            ' Offers are only looked up when the net area is positive. A zero or negative net is
            ' returned unchanged.
            If (ldblArea > 0) Then
                lsSQL = ""
                ' The current time is written in invariant ISO form (yyyy-MM-ddTHH:mm:ss), so the
                ' comparison does not depend on the server culture's date format.
                lsSQL = "Select  Isnull(SUM(selling_Area),0) as TotalArea From TDR_Advertisement Where FirmId=" & piFirmId & " And DRCNo='" & Replace(psDRCNo, "'", "''") & "' And DRCType=" & psDRCType & " And Offer_ValidityDate >='" & Now.ToString("yyyy-MM-dd'T'HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'"
                lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
                If lodt.Tables(0).Rows.Count > 0 Then
                    ldblAdvArea = CDbl(lodt.Tables(0).Rows(0).Item("TotalArea"))
                Else
                    ldblAdvArea = 0.0
                End If
                ' Isnull makes the offer sum 0 when there are no live offers, and then the net
                ' area is returned as it is.
                If ldblAdvArea > 0 Then
                    ldblTransArea = ldblArea - ldblAdvArea
                Else
                    ldblTransArea = ldblArea
                End If
            Else
                ldblTransArea = ldblArea
            End If

            Return ldblTransArea
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetAvailableAreaForSell", ex.Message)
        Finally
            lsSQL = Nothing
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the same two-branch pattern as GetTransactionDetails but joins B_ProjectDetails for
    ''' FileNo and leaves out the application type text, CurrentMarketRate and the ReservationID and
    ''' OwnershipLand columns.
    ''' </summary>
    Public Function GetTrDetails(Optional ByVal piProposalId As Long = 0, Optional ByVal piFirmId As Long = 0, Optional ByVal piDCRNO As String = "", Optional ByVal psDCRType As String = "", Optional ByVal psDCRAppType As String = "", Optional ByVal psTransectionType As enTransactionType = enTransactionType.All, Optional ByVal psTransectionStatus As enTransactionStatus = enTransactionStatus.All, Optional ByVal psListType As EnDataList = EnDataList.WithFirm) As DataSet
        Dim lsSQL As String
        Dim lodt As DataSet
        Try

            If psListType = EnDataList.WithFirm Then
                lsSQL = "Select TrID, TS.FirmID, BP.FileNo,  TS.ProposalID, TrNo, TrDate, TrVerificationDate,TrType,TrRemarks,TrArea,TrStatus,DRCNo, TS.MRateCrtDate,TS.ReadyRecRate,TS.CertificateFilePath,CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & _
                        "WHEN 2 THEN 'Road'" & _
                        " WHEN 3 THEN 'BuiltUp' WHEN 4 THEN 'Slum TDR' ELSE '-' END AS DRCTypeName, " & _
                        " TrStatus," & _
                        " CASE TrType" & _
                        " WHEN 1 THEN 'Debit' WHEN 2 THEN 'Credit' ELSE '-' " & vbTab & _
                        "END AS TrTypeName, CASE TrStatus" & _
                        " WHEN 1 THEN 'Pending'" & _
                        " WHEN 2 THEN 'Rejected'" & vbTab & _
                        "WHEN 3 THEN 'Approved'" & _
                        " ELSE '-'" & _
                        " END AS TrTypeName, DRCType,IsBaseline, FD.FirmName, ValidityDate, " & _
                        "DBO.GetTransfreeName(TS.ProposalID, TrType, TS.ApplicationType) as OwnerName " & _
                        "From TDR_TransactionSummary TS" & _
                     " Inner Join B_FirmDetails FD On FD.FirmId=TS.FirmId" & _
                     " Left Outer Join B_ProjectDetails BP On BP.ProposalId=TS.ProposalId" & _
                     " Where 1=1 "
                If piProposalId > 0 Then
                    lsSQL &= " AND   TS.ProposalID = " & piProposalId
                End If
                If piFirmId > 0 Then
                    lsSQL &= " AND TS.FirmId = " & piFirmId
                End If
                If Trim(piDCRNO) <> "" Then
                    lsSQL += " And DRCNo='" & Replace(piDCRNO, "'", "''") & "'"
                End If
                If Trim(psDCRType) <> "" Then
                    lsSQL += " And DRCType IN (" & ToIntegerList(psDCRType) & ")"
                End If
                If Trim(psDCRAppType) <> "" Then
                    lsSQL += " And ApplicationType IN (" & ToIntegerList(psDCRAppType) & ")"
                End If
                If psTransectionType <> enTransactionType.All Then
                    lsSQL += " And TrType IN (" & psTransectionType & ")"
                End If
                If psTransectionStatus <> enTransactionStatus.All Then
                    lsSQL += " And TrStatus IN (" & psTransectionStatus & ")"
                End If
                lsSQL += " Order By TrId, TS.ProposalId ASC "
                lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
                GetTrDetails = lodt
                Exit Function

            End If

            ' This branch returns FileNo under the alias BCPNo. It applies no ApplicationType
            ' filter, even when psDCRAppType is given.
            If psListType = EnDataList.WithOutFirm Then
                lsSQL = "Select TrID, TS.FirmID, Isnull(BP.FileNo,'') as BCPNo,  TS.ProposalID, TrNo, TrDate, TrVerificationDate,TrType,TrRemarks,TrArea,TrStatus,DRCNo,TS.MRateCrtDate,TS.ReadyRecRate,TS.CertificateFilePath, CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & _
                        "WHEN 2 THEN 'Road'" & _
                        " WHEN 3 THEN 'BuiltUp' WHEN 4 THEN 'Slum TDR' ELSE '-' END AS DRCTypeName, " & _
                        " TrStatus," & _
                        " CASE TrType" & _
                        " WHEN 1 THEN 'Debit' WHEN 2 THEN 'Credit' ELSE '-' " & vbTab & _
                        "END AS TrTypeName, CASE TrStatus" & _
                        " WHEN 1 THEN 'Pending'" & _
                        " WHEN 2 THEN 'Rejected'" & vbTab & _
                        "WHEN 3 THEN 'Approved'" & _
                        " ELSE '-'" & _
                        " END AS TrTypeName, DRCType,IsBaseline, Isnull(FD.FirmName,'') as FirmName, ValidityDate" & _
                        " From TDR_TransactionSummary TS" & _
                        " Left Outer Join B_FirmDetails FD On FD.FirmId=TS.FirmId" & _
                        " Left Outer Join B_ProjectDetails BP On BP.ProposalId=TS.ProposalId" & _
                        " Where 1=1 "
                If piProposalId > 0 Then
                    lsSQL &= " AND   TS.ProposalID = " & piProposalId
                End If
                If piFirmId > 0 Then
                    lsSQL &= " AND TS.FirmId = " & piFirmId
                End If
                If Trim(piDCRNO) <> "" Then
                    lsSQL += " And DRCNo='" & Replace(piDCRNO, "'", "''") & "'"
                End If
                If Trim(psDCRType) <> "" Then
                    lsSQL += " And DRCType IN (" & ToIntegerList(psDCRType) & ")"
                End If
                If psTransectionType <> enTransactionType.All Then
                    lsSQL += " And TrType IN (" & psTransectionType & ")"
                End If
                If psTransectionStatus <> enTransactionStatus.All Then
                    lsSQL += " And TrStatus IN (" & psTransectionStatus & ")"
                End If
                lsSQL += " Order By TrId, TS.ProposalId ASC "
                lodt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
                GetTrDetails = lodt
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetTransactionDetails", ex.Message)
        Finally
            lsSQL = Nothing
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes the row that matches both the proposal id and the TrID, inside a transaction. If
    ''' either value differs, nothing is deleted and no error is raised.
    ''' </summary>
    Public Function Delete(ByVal piProposalId As Int32, ByVal psTransactionId As String)
        Dim bTrans As Boolean
        Dim lsSQL As String

        Try
            bTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' TrID is compared to a quoted literal with single quotes doubled, so psTransactionId
            ' is passed as text rather than as a number.
            lsSQL = " Delete From TDR_TransactionSummary Where ProposalId = " & piProposalId & " And TrID='" & Replace(psTransactionId, "'", "''") & "'"
            clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(bTrans, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "TDR_TransactionSummary", "Delete", ex.Message)
            clsDataAccessFunctions.RollBackTrans(bTrans, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function
#End Region

End Class
