' Maps one challan receipt row of the B_ProposalChallanReceipt table onto an object and reads or
' writes that table with SQL text built at run time. The fields are shared state: Create and
' Update send their current values, while getReconcilationChallanByID and GetMyDetail copy the
' first matching row back into them through Ini_ReconcilChallan. A row is therefore usually
' loaded, or its ID set, before Update is called. The reconcile-date and status updates, the
' uniqueness checks and the ERP flag update work on their parameters alone and leave the fields
' untouched. Create runs inside a transaction and, like the update methods, logs and rethrows
' failures, whereas the two loaders and UpdateIsPostedtoERP log them and carry on.
Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess
''' <summary>
''' Each instance carries one receipt's values; the loaders overwrite the fields in place and Create
''' sets ID, so one instance can go from load to edit to Update without copying.
''' </summary>
Public Class B_ProposalChallanReceipt

#Region "Members"

    '     <summary>
    '     Member variable for storing ID value
    '     </summary>
    '     <remarks></remarks>
    Private mlID As Long = 0

    '     <summary>
    '     Member variable for storing ChallanId value
    '     </summary>
    '     <remarks></remarks>
    Private mlChallanId As Long = 0

    ''' <summary>
    ''' ReceiptNo is inserted by Create and read back by Ini_ReconcilChallan, but the Update
    ''' statement has no ReceiptNo column, so changing this field after the insert does not reach
    ''' the table through Update.
    ''' </summary>
    Private msReceiptNo As String
    '     <summary>
    '     Member variable for storing PaymentMode value
    '     </summary>
    '     <remarks></remarks>
    Private msPaymentMode As clsEnums.enPaymentMode

    '     <summary>
    '     Member variable for storing PayOrderNo value
    '     </summary>
    '     <remarks></remarks>
    Private msPayOrderNo As String

    '     <summary>
    '     Member variable for storing BankName value
    '     </summary>
    '     <remarks></remarks>
    Private msBankName As String

    '     <summary>
    '     Member variable for storing BranchName value
    '     </summary>
    '     <remarks></remarks>
    Private msBranchName As String

    '     <summary>
    '     Member variable for storing PaymentAmount value
    '     </summary>
    '     <remarks></remarks>
    Private mdPaymentAmount As Double = 0

    '     <summary>
    '     Member variable for storing PaymentDate value
    '     </summary>
    '     <remarks></remarks>
    Private mdtPaymentDate As Date = #1/1/1900#

    '     <summary>
    '     Member variable for storing ReceiptStatus value
    '     </summary>
    '     <remarks></remarks>
    Private miReceiptStatus As clsEnums.enReceiptStatus

    '     <summary>
    '     Member variable for storing ReconcileDate value
    '     </summary>
    '     <remarks></remarks>
    Private mdtReconcileDate As Date = #1/1/1900#
    ''' <summary>
    ''' BankID starts at -1, and Create appends it as a bare number, so a receipt created without
    ''' setting BankID is stored with -1 in that column.
    ''' </summary>
    Private miBankID As Integer = -1
    ''' <summary>
    ''' InstrumentDate has no initializer, so until it is set or loaded it holds the Date type's
    ''' default value, which Create and Update then send through GetQuote like the other dates.
    ''' </summary>
    Private mdtInstrumentDate As Date
    Private miReceivedById As Integer
    Private msRecvByName As String
    Private msCounterNo As String
    Private menIsReconcileReq As clsEnums.enReconcilationRequire
    ''' <summary>
    ''' These flag fields are Short and go into the SQL as bare numbers; UpdateIsPostedtoERP and
    ''' UpdateReconcileStatus change the same columns directly and do not refresh these fields.
    ''' </summary>
    Private miIsPostedtoERP As Short
    Private miIsCustomLogic As Short
    Private miVerifiedBy As Integer
    Private miIsPostedToAccounts As Short
    Private msAccountsGRNNum As String
    Private msAccountsScrollNum As String
    ''' <summary>
    ''' AccountsGRNDate keeps this starting value when a loaded row holds NULL in that column,
    ''' because Ini_ReconcilChallan assigns it only for non-null data; on a reused instance it keeps
    ''' the earlier row's value instead.
    ''' </summary>
    Private mdtAccountsGRNDate As Date = #1/1/1900#
    Private miAccountsGRNType As Integer
    Private msERPTrnsRefNum As String

    '     <summary>
    '     Member variable for storing PayScheduleID value
    '     </summary>
    '     <remarks></remarks>
    Private miPayScheduleID As Integer


    '     <summary>
    '     Member variable for storing Verifier's Name
    '     </summary>
    '     <remarks></remarks>
    Private msVerifiedByName As String
#End Region

#Region "Properties"
    '     <summary>
    '     Public property for getting/ setting ID value
    '     </summary>
    '     <value>Set the ID </value>
    '     <returns>Returns the ID</returns>
    '     <remarks></remarks>
    Public Property ID() As Long
        Get
            Return mlID
        End Get
        Set(ByVal Value As Long)
            ' ID doubles as a result flag: Create sets it from AddData or to -1 on failure, and
            ' both loaders set it to 0 when no row matches, so callers can test ID after those
            ' calls.
            mlID = Value
        End Set
    End Property

    '     <summary>
    '     Public property for getting/ setting ReceiptStatus value
    '     </summary>
    '     <value>Set the ReceiptStatus </value>
    '     <returns>Returns the ReceiptStatus</returns>
    '     <remarks></remarks>
    Public Property ReceiptStatus() As clsEnums.enReceiptStatus
        Get
            Return miReceiptStatus
        End Get
        Set(ByVal Value As clsEnums.enReceiptStatus)
            miReceiptStatus = Value
        End Set
    End Property

    '     <summary>
    '     Public property for getting/ setting ChallanId value
    '     </summary>
    '     <value>Set the ChallanId </value>
    '     <returns>Returns the ChallanId</returns>
    '     <remarks></remarks>
    Public Property ChallanId() As Long
        Get
            Return mlChallanId
        End Get
        Set(ByVal Value As Long)
            mlChallanId = Value
        End Set
    End Property

    Public Property ReceiptNo() As String
        Get
            Return msReceiptNo
        End Get
        Set(ByVal Value As String)
            msReceiptNo = Value
        End Set
    End Property

    '     <summary>
    '     Public property for getting/ setting PaymentMode value
    '     </summary>
    '     <value>Set the PaymentMode </value>
    '     <returns>Returns the PaymentMode</returns>
    '     <remarks></remarks>
    Public Property PaymentMode() As clsEnums.enPaymentMode
        Get
            Return msPaymentMode
        End Get
        Set(ByVal Value As clsEnums.enPaymentMode)
            msPaymentMode = Value
        End Set
    End Property

    '     <summary>
    '     Public property for getting/ setting PayOrderNo value
    '     </summary>
    '     <value>Set the PayOrderNo </value>
    '     <returns>Returns the PayOrderNo</returns>
    '     <remarks></remarks>
    Public Property PayOrderNo() As String
        Get
            Return msPayOrderNo
        End Get
        Set(ByVal Value As String)
            msPayOrderNo = Value
        End Set
    End Property

    '     <summary>
    '     Public property for getting/ setting BankName value
    '     </summary>
    '     <value>Set the BankName </value>
    '     <returns>Returns the BankName</returns>
    '     <remarks></remarks>
    Public Property BankName() As String
        Get
            Return msBankName
        End Get
        Set(ByVal Value As String)
            msBankName = Value
        End Set
    End Property

    '     <summary>
    '     Public property for getting/ setting BranchName value
    '     </summary>
    '     <value>Set the BranchName </value>
    '     <returns>Returns the BranchName</returns>
    '     <remarks></remarks>
    Public Property BranchName() As String
        Get
            Return msBranchName
        End Get
        Set(ByVal Value As String)
            msBranchName = Value
        End Set
    End Property

    '     <summary>
    '     Public property for getting/ setting PaymentAmount value
    '     </summary>
    '     <value>Set the PaymentAmount </value>
    '     <returns>Returns the PaymentAmount</returns>
    '     <remarks></remarks>
    Public Property PaymentAmount() As Double
        Get
            Return mdPaymentAmount
        End Get
        Set(ByVal Value As Double)
            mdPaymentAmount = Value
        End Set
    End Property

    '     <summary>
    '     Public property for getting/ setting PaymentDate value
    '     </summary>
    '     <value>Set the PaymentDate </value>
    '     <returns>Returns the PaymentDate</returns>
    '     <remarks></remarks>
    Public Property PaymentDate() As Date
        Get
            Return mdtPaymentDate
        End Get
        Set(ByVal Value As Date)
            mdtPaymentDate = Value
        End Set
    End Property

    '     <summary>
    '     Public property for getting/ setting ReconcileDate value
    '     </summary>
    '     <value>Set the ReconcileDate </value>
    '     <returns>Returns the ReconcileDate</returns>
    '     <remarks></remarks>
    Public Property ReconcileDate() As Date
        Get
            Return mdtReconcileDate
        End Get
        Set(ByVal Value As Date)
            mdtReconcileDate = Value
        End Set
    End Property
    Public Property BankID() As Integer
        Get
            Return miBankID
        End Get
        Set(ByVal Value As Integer)
            miBankID = Value
        End Set
    End Property
    Public Property InstrumentDate() As Date
        Get
            Return mdtInstrumentDate
        End Get
        Set(ByVal value As Date)
            mdtInstrumentDate = value
        End Set
    End Property
    Public Property ReceivedById() As Integer
        Get
            Return miReceivedById
        End Get
        Set(ByVal value As Integer)
            miReceivedById = value
        End Set
    End Property
    Public Property RecvByName() As String
        Get
            Return msRecvByName
        End Get
        Set(ByVal value As String)
            msRecvByName = value
        End Set
    End Property
    Public Property CounterNo() As String
        Get
            Return msCounterNo
        End Get
        Set(ByVal value As String)
            msCounterNo = value
        End Set
    End Property
    Public Property IsReconcileReq() As clsEnums.enReconcilationRequire
        Get
            Return menIsReconcileReq
        End Get
        Set(ByVal Value As clsEnums.enReconcilationRequire)
            menIsReconcileReq = Value
        End Set
    End Property
    Public Property IsPostedtoERP() As Short
        Get
            Return miIsPostedtoERP
        End Get
        Set(ByVal Value As Short)
            miIsPostedtoERP = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is Integer while its backing field is Short, so the setter narrows implicitly
    ''' and a value outside the Short range raises an overflow on assignment.
    ''' </summary>
    Public Property IsCustomLogic() As Integer
        Get
            Return miIsCustomLogic
        End Get
        Set(ByVal Value As Integer)
            miIsCustomLogic = Value
        End Set
    End Property
    Public Property VerifiedBy() As Integer
        Get
            Return miVerifiedBy
        End Get
        Set(ByVal Value As Integer)
            miVerifiedBy = Value
        End Set
    End Property
    Public Property IsPostedToAccounts() As Short
        Get
            Return miIsPostedToAccounts
        End Get
        Set(ByVal Value As Short)
            miIsPostedToAccounts = Value
        End Set
    End Property

    Public Property AccountsGRNNum() As String
        Get
            Return msAccountsGRNNum
        End Get
        Set(ByVal Value As String)
            msAccountsGRNNum = Value
        End Set
    End Property
    Public Property AccountsScrollNum() As String
        Get
            Return msAccountsScrollNum
        End Get
        Set(ByVal Value As String)
            msAccountsScrollNum = Value
        End Set
    End Property
    Public Property AccountsGRNDate() As Date
        Get
            Return mdtAccountsGRNDate
        End Get
        Set(ByVal Value As Date)
            mdtAccountsGRNDate = Value
        End Set
    End Property
    Public Property AccountsGRNType() As Integer
        Get
            Return miAccountsGRNType
        End Get
        Set(ByVal Value As Integer)
            miAccountsGRNType = Value
        End Set
    End Property
    Public Property ERPTrnsRefNum() As String
        Get
            Return msERPTrnsRefNum
        End Get
        Set(ByVal Value As String)
            msERPTrnsRefNum = Value
        End Set
    End Property

    '     <summary>
    '     Public property for getting/ setting PayScheduleID value
    '     </summary>
    '     <value>Set the PayScheduleID </value>
    '     <returns>Returns the PayScheduleID</returns>
    '     <remarks></remarks>
    Public Property PayScheduleID() As Integer
        Get
            ' PayScheduleID is neither inserted by Create, written by Update nor read by
            ' Ini_ReconcilChallan, so it keeps whatever the caller sets;
            ' getReconcilationChallanByID filters on that column through its own parameter
            ' instead.
            Return miPayScheduleID
        End Get
        Set(ByVal Value As Integer)
            miPayScheduleID = Value
        End Set
    End Property

    '     <summary>
    '     Public property for getting/ setting Verifier's Name
    '     </summary>
    '     <value>Set the Name </value>
    '     <returns>Returns the Name</returns>
    '     <remarks></remarks>
    Public Property VerifiedByName() As String
        Get
            Return msVerifiedByName
        End Get
        Set(ByVal Value As String)
            msVerifiedByName = Value
        End Set
    End Property
#End Region

#Region "Public Functions"

    '     <summary>
    '     Create new record
    '     </summary>
    '     <remarks></remarks>
    Public Function Create()
        Dim lsSQL As New StringBuilder
        Dim blnIsTrans As Boolean
        Try
            ' The Boolean returned by BeginTrans is handed back unchanged to CommitTrans on
            ' success and to RollBackTrans in the Catch, so both ends of the transaction depend on
            ' this one value.
            blnIsTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            ' The column list and the Values list are matched by position, 26 entries each, so a
            ' column added to one must be added at the same place in the other; ID and
            ' PayScheduleID are not part of the insert, and text, dates and the PaymentMode and
            ' ReceiptStatus values go through GetQuote while the numeric fields are appended bare.
            lsSQL.Append(" Insert Into B_ProposalChallanReceipt ").Append _
            ("(ChallanId,ReceiptNo,PaymentMode,PayOrderNo,BankName,BranchName,PaymentAmount,PaymentDate, ").Append _
            ("ReceiptStatus, ReconcileDate, BankID, InstrumentDate, ReceivedById, RecvByName, CounterNo, ").Append _
            ("IsReconcileReq, IsPostedtoERP,IsCustomLogic,VerifiedBy, ").Append _
            ("IsPostedToAccounts, AccountsGRNNum,AccountsScrollNum,AccountsGRNDate, AccountsGRNType, ERPTrnsRefNum, VerifiedByName)").Append _
            (" Values (").Append(mlChallanId).Append(",").
            Append(clsFunctions.GetQuote(msReceiptNo)).Append(",").
            Append(clsFunctions.GetQuote(Me.msPaymentMode)).Append(",").
            Append(clsFunctions.GetQuote(Me.msPayOrderNo)).Append(",").
            Append(clsFunctions.GetQuote(Me.msBankName)).Append(",").
            Append(clsFunctions.GetQuote(Me.msBranchName)).Append(",").
            Append(Me.mdPaymentAmount).Append(",").
            Append(clsFunctions.GetQuote(Me.mdtPaymentDate)).Append(",").
            Append(clsFunctions.GetQuote(Me.miReceiptStatus)).Append(",").
            Append(clsFunctions.GetQuote(Me.mdtReconcileDate)).Append(",").
            Append(miBankID).Append(",").
            Append(clsFunctions.GetQuote(InstrumentDate)).Append(",").
            Append(ReceivedById).Append(",").
            Append(clsFunctions.GetQuote(RecvByName)).Append(",").
            Append(clsFunctions.GetQuote(CounterNo)).Append(",").
            Append(IsReconcileReq).Append(",").
            Append(Me.IsPostedtoERP).Append(",").
            Append(Me.IsCustomLogic).Append(",").
            Append(Me.VerifiedBy).Append(",").
            Append(Me.IsPostedToAccounts).Append(",").
            Append(clsFunctions.GetQuote(AccountsGRNNum)).Append(",").
            Append(clsFunctions.GetQuote(AccountsScrollNum)).Append(",").
            Append(clsFunctions.GetQuote(AccountsGRNDate)).Append(",").
            Append(AccountsGRNType).Append(",").
            Append(clsFunctions.GetQuote(ERPTrnsRefNum)).Append(",").
            Append(clsFunctions.GetQuote(msVerifiedByName)).
            Append(")")
            ' ID is assigned only after the insert call returns, so if AddData throws, the Catch
            ' below leaves ID at -1 rather than a partly valid key.
            ID = clsDataAccessFunctions.AddData(lsSQL.ToString, "B_ProposalChallanReceipt", "TCDataSource")
            clsDataAccessFunctions.CommitTrans(blnIsTrans, "DataSource")
        Catch ex As Exception
            ' On any failure the transaction is rolled back, ID becomes -1, the message is logged
            ' and the exception is rethrown, so the caller both sees the error and finds ID set to
            ' -1.
            clsDataAccessFunctions.RollBackTrans(blnIsTrans, "DataSource")
            ID = -1
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_ChallanReceipt", "Create", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    '     <summary>
    '     Update existing record
    '     </summary>
    '     <remarks></remarks>
    Public Function Update()
        Dim lsSQL As New StringBuilder
        Try

            ' The SET list covers every column Create inserts except ReceiptNo, with BankID last
            ' and passed through GetQuote; every item ends with a comma except that last one, so a
            ' new column must go before BankID or the comma must be moved.
            lsSQL.Append(" UPDate B_ProposalChallanReceipt set  ").Append _
           (" ChallanId = ").Append(mlChallanId).Append(",").Append _
           ("PaymentMode = ").Append(clsFunctions.GetQuote(Me.msPaymentMode)).Append(",").Append _
           ("PayOrderNo = ").Append(clsFunctions.GetQuote(Me.msPayOrderNo)).Append(",").Append _
           ("BankName = ").Append(clsFunctions.GetQuote(Me.msBankName)).Append(",").Append _
           ("BranchName = ").Append(clsFunctions.GetQuote(Me.msBranchName)).Append(",").Append _
           ("PaymentAmount = ").Append(Me.mdPaymentAmount).Append(",").Append _
           ("PaymentDate = ").Append(clsFunctions.GetQuote(Me.mdtPaymentDate)).Append(",").Append _
           ("ReceiptStatus = ").Append(clsFunctions.GetQuote(Me.miReceiptStatus)).Append(",").Append _
           ("ReconcileDate = ").Append(clsFunctions.GetQuote(Me.mdtReconcileDate)).Append(",").Append _
           ("InstrumentDate = ").Append(clsFunctions.GetQuote(mdtInstrumentDate)).Append(",").Append _
           ("ReceivedById = ").Append(ReceivedById).Append(",").Append _
           ("RecvByName = ").Append(clsFunctions.GetQuote(RecvByName)).Append(",").Append _
           ("CounterNo = ").Append(clsFunctions.GetQuote(CounterNo)).Append(",").Append _
           ("IsReconcileReq = ").Append(Me.IsReconcileReq).Append(",").Append _
           ("IsPostedtoERP = ").Append(Me.IsPostedtoERP).Append(",").Append _
           ("IsCustomLogic = ").Append(Me.IsCustomLogic).Append(",").Append _
           ("VerifiedBy = ").Append(Me.VerifiedBy).Append(",").Append _
           ("IsPostedToAccounts = ").Append(Me.IsPostedToAccounts).Append(",").Append _
           ("AccountsGRNNum = ").Append(clsFunctions.GetQuote(Me.AccountsGRNNum)).Append(",").Append _
           ("AccountsScrollNum = ").Append(clsFunctions.GetQuote(Me.AccountsScrollNum)).Append(",").Append _
           ("AccountsGRNDate = ").Append(clsFunctions.GetQuote(Me.AccountsGRNDate)).Append(",").Append _
           ("AccountsGRNType = ").Append(Me.AccountsGRNType).Append(",").Append _
           ("ERPTrnsRefNum = ").Append(clsFunctions.GetQuote(Me.ERPTrnsRefNum)).Append(",").Append _
           ("VerifiedByName = ").Append(clsFunctions.GetQuote(Me.msVerifiedByName)).Append(",").Append _
           ("BankID = ").Append(clsFunctions.GetQuote(miBankID))
            ' The row is chosen only by mlID, so ID must hold the target key; after a failed load
            ' it is 0 and after a failed Create it is -1. Unlike Create, no transaction is opened
            ' here.
            lsSQL.Append(" where ID = ").Append(mlID)

            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")

        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84Head", "Update", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Changes only the ReconcileDate column of row piId; this instance's fields, including
    ''' ReconcileDate, stay as they were, so a later Update on a stale instance writes its old
    ''' ReconcileDate back.
    ''' </summary>
    Public Function UpdateReconcileDate(ByVal piId As Integer, ByVal dReconcileDate As Date)
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" UPDate B_ProposalChallanReceipt set  ").Append _
           ("").Append _
           ("ReconcileDate = ").Append(clsFunctions.GetQuote(dReconcileDate))
            lsSQL.Append(" where ID = ").Append(piId)

            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")

        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalChallanReceipt", "UpdUpdateReconcileDateate", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Counts the receipts of one challan whose IsCustomLogic is 0; for three receipts flagged 0, 1
    ''' and 0 the result is 2. There is no Try block, so query errors reach the caller without being
    ''' logged.
    ''' </summary>
    Public Function GetUnCutomLogicAppliedCount(ByVal ChallanId As Integer) As Integer
        Dim lsSQL As New StringBuilder
        Dim data As Object
        lsSQL.Append("SELECT COUNT(*) from B_ProposalChallanReceipt WHERE IsCustomLogic=0 AND ChallanId=" & ChallanId)
        data = clsDataAccessFunctions.GetValue(lsSQL.ToString, "DataSource")
        ' CInt converts the single value GetValue returns; a challan with no receipts gives a
        ' COUNT(*) of 0.
        GetUnCutomLogicAppliedCount = CInt(data)
    End Function
    ''' <summary>
    ''' The parameters ReceiptStatus and IsCustomLogic hide the properties of the same name, so the
    ''' statement uses the passed values; ReceiptStatus is appended as a bare number here, while
    ''' Create and Update pass it through GetQuote. The instance fields are not updated.
    ''' </summary>
    Public Function UpdateReconcileStatus(ByVal piId As Integer, ByVal dReconcileDate As Date, ByVal ReceiptStatus As Integer, ByVal IsCustomLogic As Integer)
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append("UPDATE B_ProposalChallanReceipt SET  ").Append("ReconcileDate = ").Append(clsFunctions.GetQuote(dReconcileDate)).Append(",ReceiptStatus = ").Append(ReceiptStatus).Append(",IsCustomLogic = ").Append(IsCustomLogic)
            lsSQL.Append(" where ID = ").Append(piId)

            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")

        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalChallanReceipt", "UpdUpdateReconcileDateate", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Builds a query on ChallanId with up to two optional extra filters, copies the first matching
    ''' row into this instance and also returns the whole DataSet for callers that need every row.
    ''' </summary>
    Public Function getReconcilationChallanByID(ByVal pyChallanID As Long, Optional ByVal plID As Long = -1, Optional ByVal pySchId As Long = -1) As DataSet
        Try
            Dim lsSQLCommand As String = "SELECT  * "
            lsSQLCommand = lsSQLCommand & _
                            " FROM B_ProposalChallanReceipt WHERE ChallanId = " & pyChallanID
            ' -1 means the filter is left out; for example ChallanID 15, plID -1 and pySchId 4
            ' give WHERE ChallanId = 15 AND PayScheduleID = 4.
            If plID <> CDbl("-1") Then
                lsSQLCommand = lsSQLCommand & " AND ID = " & plID
            End If
            If pySchId <> -1 Then
                lsSQLCommand = lsSQLCommand & " AND PayScheduleID = " & pySchId

            End If
            Dim lds As DataSet = clsDataAccessFunctions.GetData(lsSQLCommand, "", Nothing, "TCDataSource")
            ' Only the first row is copied into the fields even when several match; with no rows
            ' ID becomes 0 and every other field keeps its earlier value.
            If lds.Tables(0).Rows.Count > 0 Then
                Call Ini_ReconcilChallan(lds.Tables(0).Rows(0))
            Else
                ID = 0
            End If
            Return lds
        Catch ex As Exception
            ' After logging, the function ends without a Return, so the caller gets Nothing
            ' instead of a DataSet, and the fields may be partly filled if Ini_ReconcilChallan
            ' failed midway.
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_ChallanReceipt", "getReconcilationChallanByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads one receipt by its ID into this instance through Ini_ReconcilChallan; the function
    ''' declares no return type and never returns a value, so callers read the properties afterwards
    ''' and check ID for 0 when the row was not found.
    ''' </summary>
    Public Function GetMyDetail(ByVal plID As Long)
        Try
            Dim lsSQLCommand As String = "SELECT  * "
            lsSQLCommand = lsSQLCommand & _
                            " FROM B_ProposalChallanReceipt WHERE  ID = " & plID
            Dim lds As DataSet = clsDataAccessFunctions.GetData(lsSQLCommand, "", Nothing, "TCDataSource")
            If lds.Tables(0).Rows.Count > 0 Then
                Call Ini_ReconcilChallan(lds.Tables(0).Rows(0))
            Else
                ID = 0
            End If
        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_ChallanReceipt", "GetMyDetail", ex.Message)
        End Try
    End Function

#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Copies each column into the matching property through implicit conversion; every column
    ''' except AccountsGRNDate must be non-null, since converting a DBNull to these types raises an
    ''' exception and leaves the fields assigned so far changed. PayScheduleID is not read here.
    ''' </summary>
    Friend Sub Ini_ReconcilChallan(ByVal pyDataRow As DataRow)
        ID = pyDataRow("ID")
        ChallanId = pyDataRow("ChallanId")
        ReceiptNo = pyDataRow("ReceiptNo")
        PaymentMode = pyDataRow("PaymentMode")
        PayOrderNo = pyDataRow("PayOrderNo")
        BankName = pyDataRow("BankName")
        BranchName = pyDataRow("BranchName")
        PaymentAmount = pyDataRow("PaymentAmount")
        PaymentDate = pyDataRow("PaymentDate")
        ReceiptStatus = pyDataRow("ReceiptStatus")
        ReconcileDate = pyDataRow("ReconcileDate")
        BankID = pyDataRow("BankID")
        InstrumentDate = pyDataRow("InstrumentDate")
        ReceivedById = pyDataRow("ReceivedById")
        RecvByName = pyDataRow("RecvByName")
        CounterNo = pyDataRow("CounterNo")
        IsReconcileReq = pyDataRow("IsReconcileReq")
        IsPostedtoERP = pyDataRow("IsPostedtoERP")
        IsCustomLogic = pyDataRow("IsCustomLogic")
        VerifiedBy = pyDataRow("VerifiedBy")
        IsPostedToAccounts = pyDataRow("IsPostedToAccounts")
        AccountsGRNNum = pyDataRow("AccountsGRNNum")
        AccountsScrollNum = pyDataRow("AccountsScrollNum")
        ' Only AccountsGRNDate is guarded; when it is NULL, the property keeps its previous value.
        If Not IsDBNull(pyDataRow("AccountsGRNDate")) Then
            AccountsGRNDate = pyDataRow("AccountsGRNDate")
        End If
        AccountsGRNType = pyDataRow("AccountsGRNType")
        ERPTrnsRefNum = pyDataRow("ERPTrnsRefNum")
        VerifiedByName = pyDataRow("VerifiedByName")
    End Sub

#End Region
    ''' <summary>
    ''' Returns receipts whose IsCustomLogic equals the parameter, restricted by the join to
    ''' challans whose own IsCustomLogic is 0, so receipts of any other challan never appear. CR.ID
    ''' is repeated as ReceiptID so the receipt key stays distinct next to the challan columns; the
    ''' parameter hides the property of the same name and this instance is not loaded.
    ''' </summary>
    Public Function GetReceiptByReconcileStatus(ByVal IsCustomLogic As Integer) As DataSet
        Dim lstrSQL As String
        lstrSQL = "SELECT CR.ID AS ReceiptID,PC.ProposalID,PC.FirmId,PC.ConsultantId,PC.ChallanType,PC.TotalAmountByAuthority,CR.* "
        lstrSQL = lstrSQL & " FROM B_ProposalChallanReceipt CR"
        lstrSQL = lstrSQL & "   INNER JOIN B_ProposalChallans PC ON CR.ChallanId=PC.ChallanId and PC.IsCustomLogic=0"
        lstrSQL = lstrSQL & " WHERE CR.IsCustomLogic = " & IsCustomLogic
        Dim lds As DataSet = clsDataAccessFunctions.GetData(lstrSQL, "", Nothing, "TCDataSource")
        Return lds
    End Function

    ''' <summary>
    ''' Returns every receipt of the challans that belong to one proposal, sorted as set below;
    ''' unlike the loaders it does not copy any row into this instance.
    ''' </summary>
    Public Function GetReconciliationChallan(ByVal mliProposalID As Long, Optional ByVal SortOrder As String = "", Optional ByVal Orderby As SortOrderEnum = SortOrderEnum.ASCENDING) As DataSet
        Dim lstrSQL As String
        lstrSQL = "SELECT BPCR.* from B_ProposalChallans BPC Inner Join B_ProposalChallanReceipt BPCR on BPCR.ChallanID=BPC.ChallanID "
        lstrSQL += " WHERE BPC.PRoposalId = " & mliProposalID

        ' With no SortOrder, rows are ordered by ChallanId. An Orderby value other than ASCENDING
        ' or DESCENDING adds no ORDER BY, unless SortOrder ends in its own ASC or DESC.
        If (Len(Trim(SortOrder)) <> 0) Then
            ' SortOrder must be one or more comma-separated names made of word characters, dots
            ' and square brackets, each optionally followed by ASC or DESC; "BPCR.PaymentDate
            ' DESC, [ReceiptNo]" passes, while anything with parentheses, quotes or semicolons
            ' raises ArgumentException before SQL is built.
            If Not Regex.IsMatch(SortOrder, "^\s*[\w\.\[\]]+(\s+(ASC|DESC))?(\s*,\s*[\w\.\[\]]+(\s+(ASC|DESC))?)*\s*$", RegexOptions.IgnoreCase) Then
                Throw New ArgumentException("Invalid sort column.", "SortOrder")
            End If

            ' The direction from Orderby is appended once after the whole SortOrder text, so in
            ' SQL it applies only to the last column listed. When that column carries its own ASC
            ' or DESC, nothing is appended and its own direction stands.
            If Regex.IsMatch(SortOrder, "\s(ASC|DESC)\s*$", RegexOptions.IgnoreCase) Then
                ' For "PaymentDate DESC" with Orderby ASCENDING, the text is used as given,
                ' producing " order by PaymentDate DESC".
                lstrSQL = lstrSQL + " order by " + SortOrder
            ElseIf (Orderby = SortOrderEnum.ASCENDING) Then
                ' For "ReceiptNo, PaymentDate" with ASCENDING, this produces " order by ReceiptNo,
                ' PaymentDate ASC", where ReceiptNo falls back to the database's default
                ' direction.
                lstrSQL = lstrSQL + " order by " + SortOrder + " ASC"
            ElseIf (Orderby = SortOrderEnum.DESCENDING) Then
                lstrSQL = lstrSQL + " order by " + SortOrder + " DESC"
            End If
        Else
            If (Orderby = SortOrderEnum.ASCENDING) Then
                lstrSQL = lstrSQL + " order by BPCR.ChallanId ASC"
            ElseIf (Orderby = SortOrderEnum.DESCENDING) Then
                lstrSQL = lstrSQL + " order by BPCR.ChallanId DESC"
            End If
        End If

        Dim lds As DataSet = clsDataAccessFunctions.GetData(lstrSQL, "", Nothing, "TCDataSource")
        Return lds

    End Function

    ''' <summary>
    ''' Returns True when a receipt with the same bank name, pay order number and payment mode
    ''' already exists, so True means the number is taken. Both sides are upper-cased, so "abc bank"
    ''' matches a stored "ABC BANK", and single quotes in the inputs are doubled before being placed
    ''' in the literals.
    ''' </summary>
    Public Function CheckUniqueDraftChkNo(ByVal psBankName As String, ByVal psPayOrderNo As String, ByVal piPaymentMode As Integer) As Boolean
        Dim lstrSQLCommand As String
        Dim ldt As DataTable
        lstrSQLCommand = _
            " Select * From B_ProposalChallanReceipt" & _
            " Where UPPER(BankName)=UPPER('" & Replace(psBankName, "'", "''") & "')" & _
                " And UPPER(PayOrderNo)=UPPER('" & Replace(psPayOrderNo, "'", "''") & "')" & _
                " And PaymentMode=" & piPaymentMode
        ldt = clsDataAccessFunctions.GetData(lstrSQLCommand.ToString, "", Nothing, "DataSource").Tables(0)
        lstrSQLCommand = Nothing
        If ldt.Rows.Count() > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns True when any receipt already has this receipt number, compared without regard to
    ''' case; the query filters on ReceiptNo alone.
    ''' </summary>
    Public Function CheckUniqueReceiptNo(ByVal psReceiptNo As String, Optional ByVal psULBCode As String = "") As Boolean
        Dim lstrSQLCommand As String
        Dim ldt As DataTable
        lstrSQLCommand = _
            " Select * From B_ProposalChallanReceipt" & _
            " Where UPPER(ReceiptNo)=UPPER('" & Replace(psReceiptNo, "'", "''") & "') "

        ldt = clsDataAccessFunctions.GetData(lstrSQLCommand.ToString, "", Nothing, "DataSource").Tables(0)
        lstrSQLCommand = Nothing
        If ldt.Rows.Count() > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' sId is a comma-separated list such as "4,9,12", which becomes IN (4,9,12) so every listed
    ''' receipt gets the same flag. Errors, including the ArgumentException from ToIdList for a bad
    ''' list, are logged and not rethrown, so the caller sees no failure and no row changes.
    ''' </summary>
    Public Function UpdateIsPostedtoERP(ByVal sId As String, ByVal piIsPostedtoERP As Int16)
        Dim lsSQLCommand As String
        Try
            lsSQLCommand = "Update B_ProposalChallanReceipt Set IsPostedtoERP=" & piIsPostedtoERP & " Where Id In (" & ToIdList(sId) & ")"
            clsDataAccessFunctions.UpdateData(lsSQLCommand, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallanReceipt", "UpdateIsPostedtoERP", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits on commas, trims each part and parses it as Long, so " 12, 007 ,3" becomes "12,7,3".
    ''' An empty string, a trailing comma or any non-numeric part fails to parse and raises
    ''' ArgumentException, so only digits and commas reach the SQL.
    ''' </summary>
    Private Shared Function ToIdList(ByVal psIds As String) As String
        Dim lsIds As New List(Of String)
        For Each lsPart As String In psIds.Split(","c)
            Dim llId As Long
            If Not Long.TryParse(lsPart.Trim(), llId) Then
                Throw New ArgumentException("Invalid ID list.", "sId")
            End If
            ' Each ID is written back with the invariant culture so the number text does not
            ' depend on the current culture settings.
            lsIds.Add(llId.ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", lsIds)
    End Function

End Class
