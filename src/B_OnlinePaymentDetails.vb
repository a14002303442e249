' Stores, loads and reports online payment records for challans. One instance carries one record.
' Add inserts the instance's property values and writes the generated key and a derived RefID back
' onto the instance. The lookup methods load the newest matching row into the same properties
' through Ini_BOnlinePayment, and Update writes them all back by ID. The report and list methods
' ignore instance state and return DataTables joined across challans, receipts, proposals and
' locations. Caller-supplied comma-separated lists pass through ToIdList before reaching an IN
' clause, and most methods log errors and return Nothing rather than throwing.
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.VerificationManagement
Imports CSMsgFLow
Imports RALNETEC.Security

Imports RALNETEC.UIProcessing
Imports System.Text
Imports System.Globalization

Imports RALNETEC.Engine
Imports RALNETEC.Utility
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Imports RALNETEC.Common

Public Class B_OnlinePaymentDetails

    ''' <summary>
    ''' Key of the row this instance was loaded from or inserted as. Add sets it from AddData's
    ''' result, and Update uses it as its only row selector, so calling Update on a fresh instance
    ''' targets Id 0.
    ''' </summary>
    Private mlID As Integer
    Private miChallanId As Integer
	Private msFirstName As String
	Private msLastName As String
	Private msEmailId As String
	Private msAddress1 As String
	Private msCity As String
    Private msmobileNo As String
    ''' <summary>
    ''' Together with TxGateway, this is the pair that GetDetailsByTxnID searches on.
    ''' </summary>
    Private msTransactionID As String
    Private mspgRespCode As String
    Private msauthIdCode As String
    Private mspaymentMode As String
    Private msTxGateway As String
    Private mscardType As String 'CardType
    Private msCardNumber As String
	Private mdOriginalAmount As Double
	Private mdtTransactionDate As DateTime
	Private msTxMsg As String
    Private msPinCode As String
    ''' <summary>
    ''' Held as the enum. UpdateSttaus concatenates it into SQL, which writes its numeric value, and
    ''' the reports filter the stored column numerically.
    ''' </summary>
    Private miStatus As enOnlineTransactionStatus
    ''' <summary>
    ''' Links this payment to a receipt. Every report and list query below joins on
    ''' O.ReceiptId=R.Id, so a row without a matching receipt never appears in them.
    ''' </summary>
    Private miReceiptId As Integer
    ''' <summary>
    ''' RefID is not part of the insert column list. Add derives it from the new ID and writes it in
    ''' a second statement, and Update never changes it.
    ''' </summary>
    Private msRefID As String
    Private msPGIToken As String

    ''' <summary>
    ''' The numbers are what the Status column holds. The receipt view and the daily and income
    ''' reports filter O.Status IN (1,2), so only Successful and Approved rows reach them; a new
    ''' value meant to count as paid would have to be added to those filters as well.
    ''' </summary>
    Public Enum enOnlineTransactionStatus
        Successful = 1
        Approved = 2
        Failed = 3
        Cancel = 4
        PaymentInitiate = 5
    End Enum

    ''' <summary>
    ''' Clears the token on this instance only. The stored row keeps its old PGIToken until Update
    ''' or Add writes the instance back.
    ''' </summary>
    Public Sub ResetPGIToken()
        PGIToken = ""
    End Sub

    Public Property ID() As Integer
        Get
            Return (mlID)
        End Get
        Set(ByVal Value As Integer)
            mlID = Value
        End Set
    End Property

    Public Property ChallanId() As Integer
        Get
            Return (miChallanId)
        End Get
        Set(ByVal Value As Integer)
            miChallanId = Value
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return (msFirstName)
        End Get
        Set(ByVal Value As String)
            msFirstName = Value
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return (msLastName)
        End Get
        Set(ByVal Value As String)
            msLastName = Value
        End Set
    End Property

    Public Property EmailId() As String
        Get
            Return (msEmailId)
        End Get
        Set(ByVal Value As String)
            msEmailId = Value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Return (msAddress1)
        End Get
        Set(ByVal Value As String)
            msAddress1 = Value
        End Set
    End Property

    Public Property City() As String
        Get
            Return (msCity)
        End Get
        Set(ByVal Value As String)
            msCity = Value
        End Set
    End Property

    Public Property mobileNo() As String
        Get
            Return (msmobileNo)
        End Get
        Set(ByVal Value As String)
            msmobileNo = Value
        End Set
    End Property

    Public Property TransactionID() As String
        Get
            Return (msTransactionID)
        End Get
        Set(ByVal Value As String)
            msTransactionID = Value
        End Set
    End Property

    Public Property pgRespCode() As String
        Get
            Return (mspgRespCode)
        End Get
        Set(ByVal Value As String)
            mspgRespCode = Value
        End Set
    End Property

    Public Property authIdCode() As String
        Get
            Return (msauthIdCode)
        End Get
        Set(ByVal Value As String)
            msauthIdCode = Value
        End Set
    End Property

    Public Property paymentMode() As String
        Get
            Return (mspaymentMode)
        End Get
        Set(ByVal Value As String)
            mspaymentMode = Value
        End Set
    End Property

    Public Property TxGateway() As String
        Get
            Return (msTxGateway)
        End Get
        Set(ByVal Value As String)
            msTxGateway = Value
        End Set
    End Property

    Public Property CardType() As String
        Get
            Return (mscardType)
        End Get
        Set(ByVal Value As String)
            mscardType = Value
        End Set
    End Property

    Public Property CardNumber() As String
        Get
            Return (msCardNumber)
        End Get
        Set(ByVal Value As String)
            msCardNumber = Value
        End Set
    End Property

    Public Property OriginalAmount() As Double
        Get
            Return (mdOriginalAmount)
        End Get
        Set(ByVal Value As Double)
            mdOriginalAmount = Value
        End Set
    End Property

    Public Property TransactionDate() As DateTime
        Get
            Return (mdtTransactionDate)
        End Get
        Set(ByVal Value As DateTime)
            mdtTransactionDate = Value
        End Set
    End Property

    Public Property TxMsg() As String
        Get
            Return (msTxMsg)
        End Get
        Set(ByVal Value As String)
            msTxMsg = Value
        End Set
    End Property

    Public Property PinCode() As String
        Get
            Return (msPinCode)
        End Get
        Set(ByVal Value As String)
            msPinCode = Value
        End Set
    End Property

	''' <summary>
	''' The getter assigns through the property name instead of using Return; both forms return
	''' miStatus.
	''' </summary>
	Public Property Status() As enOnlineTransactionStatus
		Get
			Status = miStatus
		End Get
		Set(ByVal Value As enOnlineTransactionStatus)
			miStatus = Value
		End Set
    End Property

    ''' <summary>
    ''' Typed String over an Integer field. Each set converts the text to a number, and non-numeric
    ''' text raises an exception. Each get turns the number back into text, which is why Update can
    ''' pass it through GetQuote while Add appends it bare.
    ''' </summary>
    Public Property ReceiptId() As String
        Get
            Return miReceiptId
        End Get
        Set(ByVal Value As String)
            miReceiptId = Value
        End Set
    End Property
    Public Property RefID() As String
        Get
            Return msRefID
        End Get
        Set(ByVal Value As String)
            msRefID = Value
        End Set
    End Property

    ''' <summary>
    ''' Persisted by both Add and Update and reloaded by every lookup that calls Ini_BOnlinePayment,
    ''' so it survives a load, change and save round trip.
    ''' </summary>
    Public Property PGIToken() As String
        Get
            Return msPGIToken
        End Get
        Set(ByVal Value As String)
            msPGIToken = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts the instance as a new row. It then computes RefID from the generated key and stores
    ''' it with a second statement, because the key exists only once AddData returns. Errors go to
    ''' RollBackTrans and ErrorLog and are not rethrown, and the function returns no value either
    ''' way. A caller therefore has no direct signal of failure beyond the instance's ID and RefID.
    ''' </summary>
    Public Function Add(Optional ByVal psRefIDPattern As String = "")
        Dim blnIsSuccessful As Boolean
        Dim sb As New StringBuilder
        Dim sbSQL As New StringBuilder
        Try
            Dim blnTransStarted As Boolean
            blnTransStarted = BeginTrans("DataSource")
            ' The column list and the appended values are matched by position, so adding or moving
            ' a column means changing both in the same order. ChallanId, OriginalAmount, Status
            ' and ReceiptId are appended without quotes; the text fields and TransactionDate go
            ' through GetQuote.
            sb.Append(" Insert Into B_OnlinePaymentDetails ") _
            .Append(" ( ChallanId, FirstName, LastName, EmailId, Address1, City, mobileNo, TransactionID,  ") _
            .Append("  pgRespCode, authIdCode, paymentMode, TxGateway, cardType, CardNumber, OriginalAmount, TransactionDate, TxMsg, PinCode, Status, ReceiptId,PGIToken") _
            .Append(" ) ") _
            .Append(" Values (") _
            .Append(ChallanId).Append(",") _
            .Append(GetQuote(FirstName, False)).Append(",") _
            .Append(GetQuote(LastName, False)).Append(",") _
            .Append(GetQuote(EmailId, False)).Append(",") _
            .Append(GetQuote(Address1, False)).Append(",") _
            .Append(GetQuote(City, False)).Append(",") _
            .Append(GetQuote(mobileNo, False)).Append(",") _
            .Append(GetQuote(TransactionID, False)).Append(",") _
            .Append(GetQuote(pgRespCode, False)).Append(",") _
            .Append(GetQuote(authIdCode, False)).Append(", ") _
            .Append(GetQuote(paymentMode, False)).Append(", ") _
            .Append(GetQuote(TxGateway, False)).Append(", ") _
            .Append(GetQuote(CardType, False)).Append(", ") _
            .Append(GetQuote(CardNumber, False)).Append(", ") _
            .Append(OriginalAmount).Append(", ") _
            .Append(GetQuote(TransactionDate, False)).Append(", ") _
            .Append(GetQuote(TxMsg, False)).Append(", ") _
            .Append(GetQuote(PinCode, False)).Append(", ") _
            .Append(Status).Append(", ") _
            .Append(ReceiptId).Append(",") _
            .Append(GetQuote(PGIToken, False)).Append(")")
            ' AddData returns the new row's key, which is written straight into mlID. The ID
            ' property, and therefore Update's WHERE clause, now points at this row.
            mlID = AddData(sb.ToString, "B_OnlinePaymentDetails", "TCDataSource", Nothing)
            ' Every "@ID" in the pattern is replaced with the new key. With pattern "ONL-@ID" and
            ' key 57, RefID becomes "ONL-57". An empty pattern makes RefID the bare key, "57".
            If psRefIDPattern <> "" Then
                RefID = psRefIDPattern.Replace("@ID", mlID)
            Else
                RefID = mlID
            End If
            ' Writes the derived RefID onto the row just inserted, selected by its new key. After
            ' this, GetPaymentDetailbyRefID can find the record by the value Add produced.
            sbSQL.Append("UPDATE B_OnlinePaymentDetails SET RefID=" & GetQuote(RefID, False) & " WHERE ID=" & mlID)
            UpdateData(sbSQL.ToString, "DataSource", Nothing)
            blnIsSuccessful = True
            CommitTrans(blnIsSuccessful, "DataSource")
        Catch ex As Exception
            blnIsSuccessful = True
            RollBackTrans(blnIsSuccessful, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "B_OnlinePaymentDetails", "save", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads one row for the challan into this instance. Ordering by Id descending puts the highest
    ''' Id, the latest insert, in row 0, and an iId above zero narrows the match to that single row.
    ''' With no match, every property keeps its previous value. Errors are only logged, so callers
    ''' read the outcome from the properties.
    ''' </summary>
    Public Function GePaymentDetailbyID(ByVal iChallanID As Integer, Optional ByVal iId As Integer = 0)
        Dim sSQL As String
        Dim ds As New DataSet
        Try
            sSQL = " SELECT Id, ChallanId, FirstName, LastName, EmailId, Address1, City, mobileNo, TransactionID,  
 pgRespCode, authIdCode, paymentMode, TxGateway, cardType, CardNumber, OriginalAmount, TransactionDate,TxMsg, PinCode, Status, ReceiptId,RefID,PGIToken 
 From B_OnlinePaymentDetails Where ChallanId=" & iChallanID
            If iId > 0 Then
                sSQL = sSQL & " And Id=" & iId
            End If
            sSQL = sSQL & " Order By Id DESC "
            ds = GetData(sSQL, "", Nothing, "TCDataSource", Nothing)
            If ds.Tables(0).Rows.Count > 0 Then
                Ini_BOnlinePayment(ds.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "GePaymentDetailbyID", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same loading pattern as GePaymentDetailbyID but keyed on ReceiptId. When several online rows
    ''' point at one receipt, the highest Id wins because of the descending order.
    ''' </summary>
    Public Function GetPaymentDetailbyReceiptID(ByVal iReceiptId As Integer)
        Dim sSQL As String
        Dim ds As New DataSet
        Try
            sSQL = " SELECT Id, ChallanId, FirstName, LastName, EmailId, Address1, City, mobileNo, TransactionID,  
 pgRespCode, authIdCode, paymentMode, TxGateway, cardType, CardNumber, OriginalAmount, TransactionDate,TxMsg, PinCode, Status, ReceiptId,RefID,PGIToken 
 From B_OnlinePaymentDetails Where ReceiptId=" & iReceiptId
            sSQL = sSQL & " Order By Id DESC "
            ds = GetData(sSQL, "", Nothing, "TCDataSource", Nothing)
            If ds.Tables(0).Rows.Count > 0 Then
                Ini_BOnlinePayment(ds.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "GePaymentDetailbyReceiptID", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every row for the challan, oldest Id first, without touching this instance. On error
    ''' it logs and returns Nothing, so callers must check for Nothing before reading Tables.
    ''' </summary>
    Public Function GePaymentDetailByChallanId(ByVal iChallanID As Integer) As DataSet
        Dim sSQL As String
        Dim ds As New DataSet
        Try
            sSQL = " SELECT Id, ChallanId, FirstName, LastName, EmailId, Address1, City, mobileNo, TransactionID,  
 pgRespCode, authIdCode, paymentMode, TxGateway, cardType, CardNumber, OriginalAmount, TransactionDate,TxMsg, PinCode, Status, ReceiptId,RefID,PGIToken 
 From B_OnlinePaymentDetails Where ChallanId=" & iChallanID & " Order By Id ASC"
            ds = GetData(sSQL, "", Nothing, "TCDataSource", Nothing)
            Return ds
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "GePaymentDetailByChallanId", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies a row's columns into the properties in a fixed order. Each value is read as Object
    ''' and converted implicitly. A DBNull in a text or date column raises a conversion error at
    ''' that column, after the properties before it have already been overwritten; the calling
    ''' lookups catch and log it. The row must contain every named column, including RefID and
    ''' PGIToken, which is why each SELECT feeding this method lists them.
    ''' </summary>
    Friend Sub Ini_BOnlinePayment(ByVal pyDataRow As DataRow)

        ID = pyDataRow("ID")
        ChallanId = pyDataRow("ChallanId")
        FirstName = pyDataRow("FirstName")
		LastName = pyDataRow("LastName")
		EmailId = pyDataRow("EmailId")
		Address1 = pyDataRow("Address1")
		City = pyDataRow("City")
		mobileNo = pyDataRow("mobileNo")
		TransactionID = pyDataRow("TransactionID")
		pgRespCode = pyDataRow("pgRespCode")
		authIdCode = pyDataRow("authIdCode")
		paymentMode = pyDataRow("paymentMode")
		TxGateway = pyDataRow("TxGateway")
		CardType = pyDataRow("cardType")
		CardNumber = pyDataRow("CardNumber")
		OriginalAmount = pyDataRow("OriginalAmount")
		TransactionDate = pyDataRow("TransactionDate")
		TxMsg = pyDataRow("TxMsg")
		PinCode = pyDataRow("PinCode")
		' The stored number is converted to the enum without a range check, so a value outside 1
		' to 5 becomes an unnamed enum value rather than an error.
		Status = pyDataRow("Status")
        ReceiptId = pyDataRow("ReceiptId")
        RefID = pyDataRow("RefID")
        PGIToken = pyDataRow("PGIToken")

    End Sub

    ''' <summary>
    ''' Rewrites every persisted column except RefID on the row whose Id equals ID. Every property
    ''' must therefore hold its intended final value, not only the changed ones; a property never
    ''' loaded would overwrite the stored column. Unlike most methods here, it rethrows after
    ''' logging, so failures reach the caller.
    ''' </summary>
    Public Function Update()
        Dim sb As New StringBuilder
        Dim blnIsSuccessful As Boolean
        Try
            sb.Append(" Update B_OnlinePaymentDetails set  ") _
            .Append(" ChallanId = ").Append(ChallanId).Append(",") _
            .Append(" FirstName =").Append(GetQuote(FirstName, False)).Append(",") _
            .Append(" LastName = ").Append(GetQuote(LastName, False)).Append(",") _
            .Append(" EmailId = ").Append(GetQuote(EmailId, False)).Append(",") _
            .Append(" Address1 = ").Append(GetQuote(Address1, False)).Append(",") _
            .Append(" City = ").Append(GetQuote(City, False)).Append(",") _
            .Append(" mobileNo = ").Append(GetQuote(mobileNo, False)).Append(",") _
            .Append(" TransactionID = ").Append(GetQuote(TransactionID, False)).Append(",") _
            .Append(" pgRespCode = ").Append(GetQuote(pgRespCode, False)).Append(",") _
            .Append(" authIdCode = ").Append(GetQuote(authIdCode, False)).Append(",") _
            .Append(" paymentMode = ").Append(GetQuote(paymentMode, False)).Append(",") _
            .Append(" TxGateway = ").Append(GetQuote(TxGateway, False)).Append(",") _
            .Append(" CardType = ").Append(GetQuote(CardType, False)).Append(",") _
            .Append(" CardNumber = ").Append(GetQuote(CardNumber, False)).Append(",") _
            .Append(" OriginalAmount = ").Append(OriginalAmount).Append(",") _
            .Append(" TransactionDate = ").Append(GetQuote(TransactionDate, False)).Append(",") _
            .Append(" TxMsg = ").Append(GetQuote(TxMsg, False)).Append(",") _
            .Append(" PinCode = ").Append(GetQuote(PinCode, False)).Append(",") _
            .Append(" Status = ").Append(Status).Append(",") _
            .Append(" PGIToken = ").Append(GetQuote(PGIToken, False)).Append(",") _
            .Append(" ReceiptId =	 ").Append(GetQuote(ReceiptId, False))
            sb.Append(" where Id= ").Append(ID)
            ' The result of BeginTrans is what both CommitTrans and RollBackTrans receive. An
            ' exception raised while building the statement, for example a non-numeric ReceiptId,
            ' reaches RollBackTrans with the default False.
            blnIsSuccessful = BeginTrans("DataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(sb.ToString, "TCDataSource", Nothing)

            CommitTrans(blnIsSuccessful, "DataSource")
        Catch ex As Exception
            RollBackTrans(blnIsSuccessful, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_OnlinePaymentDetails", "Update", ex.Message)
            Throw ex

        Finally
            sb = Nothing
        End Try
    End Function
     
    ''' <summary>
    ''' Builds export lines for receipts matching the posted and status flags as a UNION of three
    ''' queries. The first gives one posting-key 40 line per receipt carrying the full
    ''' PaymentAmount. The second gives one line per budget head with H.PaidAmount above zero,
    ''' taking its key, accounts and fund from the head tables. The third gives a posting-key 50
    ''' remainder line. Rownum is numbered separately inside each block, so SERIAL N.O. restarts in
    ''' every part. A receipt that is first in all three blocks gets serial 1 three times, and
    ''' POSTING KEY then decides their order.
    ''' </summary>
    Public Function GePaymentDetails(ByVal iIsPostedtoERP As Integer, ByVal iReceiptStatus As Integer) As DataTable
        Dim sSQL As String
        Dim dt As New DataTable
        Try
            ' Difference is PaymentAmount minus GetTotalReceiptBudgetAmt for this receipt and is
            ' filled only on the 40 line. The other two blocks put 0 in the same position so the
            ' UNION columns line up.
            sSQL = "Select Rownum as ""SERIAL N.O."",C.ChallanId as ChallanId, to_char(R.PaymentDate , 'dd.mm.yyyy') as ""POSTING DATE"", to_char(R.PaymentDate, 'dd.mm.yyyy') as ""DOCUMENT DATE"" ,  " _
                & "(R.PaymentAmount - GetTotalReceiptBudgetAmt(C.ChallanId, R.ID)) as Difference, ' ' as A," _
                & "CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END as ""DP File No"" , " _
                & "' ' as B,'40' as ""POSTING KEY"", ' ' as C, '450210030' as ""G/L Account"" ,'' as ""Vendor Account"", R.PaymentAmount as ""Amount"", '11' as ""Fund"", " _
                & " '1000130000' as ""Fund Center"", '00301000000' as ""Functional Area"", '1000' as ""Business Area"", '' as ""Cost Center"", R.ReceiptNo as ""Assignment"", " _
                & "BP.ArchitectTypeName as ""Text"", BP.ArchitectTypeName as ""Vendor Name 1"", BP.ArchitectTypeName as ""Vendor Name 3"",'' as Address, " _
                & "'accounts@example.com' as City, '400001' as ""Pin Code"", '' as ""Bank Details"", " _
                & "'' as ""Bank Account"", '' as ""MICR Number"", '' ""Nature of Account"", '' as ""Bank Key"" " _
                & "From B_ProposalChallans C " _
                & "Inner Join B_ProposalChallanReceipt R On R.ChallanId=C.ChallanId " _
                & "Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=C.ProposalId " _
                & "Inner Join Record$Location RL On RL.LocationId=BP.AreaCode " _
                & "Where R.IsPostedtoERP=" & iIsPostedtoERP & " And R.ReceiptStatus=" & iReceiptStatus

            ' UNION matches columns by position, and the output names come from the first block.
            ' This block must keep the same count and order of columns, even where its aliases
            ' differ, such as "fund". Heads are joined on both ReceiptId and ChallanId, so each
            ' head line belongs to its own receipt, and a receipt with no positive head adds no
            ' lines here.
            sSQL = sSQL & " UNION " _
            & "Select Rownum as ""SERIAL N.O."", C.ChallanId as ChallanId," _
            & "to_char(R.PaymentDate, 'dd.mm.yyyy') as ""POSTING DATE"", to_char(R.PaymentDate, 'dd.mm.yyyy') as ""DOCUMENT DATE"" , 0 as Difference, ' ' as A," _
            & "CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END as ""DP File No"" ," _
            & " ' ' as B,B.PostingKey as ""POSTING KEY"", ' ' as C, CH.GLCode as ""G/L Account"" ,B.VendorCode as ""Vendor Account"", H.PaidAmount as ""Amount"", B.FundKey as ""fund"", " _
            & " CH.FundCode as ""Fund Center"", B.ALTTEXT as ""Functional Area"", RL.LOCNUMBER as ""Business Area"", '' as ""Cost Center"", R.ReceiptNo as ""Assignment"", " _
            & "B.Description as ""Text"", BP.ArchitectTypeName as ""Vendor Name 1"", BP.ArchitectTypeName as ""Vendor Name 3"",'' as Address, " _
            & "'accounts@example.com' as City, '400001' as ""Pin Code"", '' as ""Bank Details"", " _
            & "'' as ""Bank Account"", '' as ""MICR Number"", '' ""Nature of Account"", '' as ""Bank Key"" " _
            & "From B_ProposalChallans C " _
            & "Inner Join B_ProposalChallanReceipt R On R.ChallanId=C.ChallanId  " _
            & "Inner Join B_ChallanReceiptHeads H On H.ReceiptId=R.ID And H.ChallanId=R.ChallanId Inner Join B_MstBudgetHeads B On B.Id=H.BDHEADID " _
            & "Inner Join B_ProposalChallanHeads CH On CH.ChallanId=C.ChallanId And CH.BudgetId=H.BDHEADID " _
            & "Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=C.ProposalId  " _
            & "Inner Join Record$Location RL On RL.LocationId=BP.AreaCode  " _
            & "Where R.IsPostedtoERP=" & iIsPostedtoERP & " And R.ReceiptStatus=" & iReceiptStatus & " And H.PaidAmount >0 "

            ' Remainder line with posting key 50. Its Amount is PaymentAmount minus
            ' GetTotalReceiptBudgetAmt for that receipt. For example, a 1000 payment where
            ' GetTotalReceiptBudgetAmt returns 900 gives a line of 100.
            sSQL = sSQL & " UNION " _
            & "Select Rownum as ""SERIAL N.O."", C.ChallanId as ChallanId," _
            & "to_char(R.PaymentDate , 'dd.mm.yyyy') as ""POSTING DATE"", to_char(R.PaymentDate, 'dd.mm.yyyy') as ""DOCUMENT DATE"" , 0 as Difference, ' ' as A," _
            & "CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END as ""DP File No"" ," _
            & " ' ' as B,'50' as ""POSTING KEY"", ' ' as C, '350119997' as ""G/L Account"" ,'' as ""Vendor Account"", " _
            & "(R.PaymentAmount - GetTotalReceiptBudgetAmt(C.ChallanId, R.ID)) as ""Amount"", '11' as ""Fund"", " _
            & " '1000370000' as ""Fund Center"", '11106000000' as ""Functional Area"", '1000' as ""Business Area"", '' as ""Cost Center"", R.ReceiptNo as ""Assignment"", " _
            & "BP.ArchitectTypeName as ""Text"", BP.ArchitectTypeName as ""Vendor Name 1"", BP.ArchitectTypeName as ""Vendor Name 3"",'' as Address, " _
            & "'accounts@example.com' as City, '400001' as ""Pin Code"", '' as ""Bank Details"", " _
            & "'' as ""Bank Account"", '' as ""MICR Number"", '' ""Nature of Account"", '' as ""Bank Key"" " _
            & "From B_ProposalChallans C " _
            & "Inner Join B_ProposalChallanReceipt R On R.ChallanId=C.ChallanId " _
            & "Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=C.ProposalId " _
            & "Inner Join Record$Location RL On RL.LocationId=BP.AreaCode Where R.IsPostedtoERP=" & iIsPostedtoERP & " And R.ReceiptStatus=" & iReceiptStatus
            ' The positive-remainder condition restricts only the third block, while the ORDER BY
            ' after the last member sorts the combined result. Plain UNION also removes rows that
            ' are identical in every column across blocks. Amount DESC, the last key, breaks
            ' remaining ties with the larger line first.
            sSQL = sSQL & " And (R.PaymentAmount - GetTotalReceiptBudgetAmt(C.ChallanId, R.ID)) >0 Order By ChallanId,""SERIAL N.O."",""POSTING KEY"", ""DP File No"", ""Amount"" DESC "

            dt = GetData(sSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return dt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "GePaymentDetails", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the matching receipt Ids as one comma-separated string; rows 4, 9 and 12 give
    ''' "4,9,12". With no rows it returns "-1", so the result can still go inside an IN list. On
    ''' error it logs and returns Nothing.
    ''' </summary>
    Public Function GetIds(ByVal piIsPostedtoERP As Integer, ByVal iReceiptStatus As Integer) As String
        Dim sSQL As String
        Dim dt As New DataTable
        Try
            sSQL = "Select R.Id From B_ProposalChallans C " _
                & "Inner Join B_ProposalChallanReceipt R On R.ChallanId=C.ChallanId " _
                & "Where R.IsPostedtoERP=" & piIsPostedtoERP & " And R.ReceiptStatus=" & iReceiptStatus
            dt = GetData(sSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Dim sId As String
            If dt.Rows.Count > 0 Then
                Dim i As Integer = 0
                For i = 0 To dt.Rows.Count - 1
                    If i = 0 Then
                        sId = dt.Rows(i)("Id")
                    Else
                        sId = sId & "," & dt.Rows(i)("Id")
                    End If
                Next
            Else
                sId = "-1"
            End If

            Return sId
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "GePaymentDetails", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function
     
    ''' <summary>
    ''' Lists receipts whose online payment Status is in iStatus, a comma-separated list such as
    ''' "1,2" checked by ToIdList, and whose receipt status equals iReceiptStatus, oldest payment
    ''' first. Because of the inner join, a receipt with several matching online rows appears once
    ''' per row. A malformed iStatus makes ToIdList throw, which is logged, and Nothing is returned.
    ''' </summary>
    Public Function GePaidChallanList(ByVal iStatus As String, ByVal iReceiptStatus As clsEnums.enReceiptStatus) As DataTable
        Dim sSQL As String
        Dim dt As New DataTable
        Try
            sSQL = "Select " _
                    & "CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END as FileNO, ChallanNo, Challandate, R.ReceiptNo,R.PaymentDate, R.ReconcileDate , " _
                    & "R.PaymentAmount, R.Id, C.ChallanId, BP.ProposalId " _
                    & "From B_ProposalChallans C " _
                    & "Inner Join B_ProposalChallanReceipt R On C.ChallanId=R.ChallanId " _
                    & "Inner Join B_OnlinePaymentDetails O On O.ReceiptId=R.Id " _
                    & "Inner Join ELLANO_TemplateProposals BP On BP.ProposalID=C.ProposalID Where Status IN (" & ToIdList(iStatus) & ") " _
                    & "And R.ReceiptStatus=" & iReceiptStatus
            sSQL = sSQL & " Order By R.PaymentDate ASC "
            dt = GetData(sSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return dt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "GePaidChallanList", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fetches the view for one receipt, limited to online rows with Status 1 or 2, Successful or
    ''' Approved in enOnlineTransactionStatus. A receipt whose online rows are all failed, cancelled
    ''' or only initiated yields an empty table, not Nothing.
    ''' </summary>
    Public Function GeReceiptVew(ByVal iReceiptId As Integer) As DataTable
        Dim sSQL As String
        Dim dt As New DataTable
        Try
            sSQL = "Select " _
                    & "CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END as FileNO, ChallanNo, Challandate, R.ReceiptNo,R.PaymentDate, R.ReconcileDate , " _
                    & "R.PaymentAmount, R.Id, C.ChallanId, BP.ProposalId, R.PaymentMode, BP.ApplicantName " _
                    & "From B_ProposalChallans C " _
                    & "Inner Join B_ProposalChallanReceipt R On C.ChallanId=R.ChallanId " _
                    & "Inner Join B_OnlinePaymentDetails O On O.ReceiptId=R.Id " _
                    & "Inner Join ELLANO_TemplateProposals BP On BP.ProposalID=C.ProposalID Where O.Status IN (1,2) " _
                    & "And ReceiptId=" & iReceiptId
            dt = GetData(sSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return dt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "GeReceiptVew", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets one status on every online payment row whose Id is listed in sId; "5, 7" becomes Id In
    ''' (5,7). piStatus is concatenated as its numeric value. A bad list makes ToIdList throw before
    ''' any SQL runs, so the error is logged and no row changes.
    ''' </summary>
    Public Function UpdateSttaus(ByVal sId As String, ByVal piStatus As enOnlineTransactionStatus)
        Dim sSQL As String
        Try
            sSQL = "Update B_OnlinePaymentDetails Set Status=" & piStatus & " Where Id In (" & ToIdList(sId) & ")"
            UpdateData(sSQL, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "UpdateSttaus", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated list so every element is a plain integer. Each part is trimmed,
    ''' parsed as a Long allowing only a leading sign, and reformatted with the invariant culture,
    ''' so " 12, -3,07" becomes "12,-3,7". An empty string, an empty element as in "1,,2", an inner
    ''' space, a non-digit or a value beyond Long range throws. The exception goes to the caller's
    ''' Catch.
    ''' </summary>
    Private Shared Function ToIdList(ByVal psIds As String) As String
        Dim parts As String() = psIds.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Long.Parse(parts(i).Trim(), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Sums AmountByAuthority from VW_HeadWiseCollection per department, location and budget head.
    ''' The base WHERE 1=1 lets each optional filter start with And. A blank sLocation skips the
    ''' area filter. The date filter applies only when pdtFromDate's year is after 1900, so the
    ''' default #1/1/1900# means no date limit, and pdtToDate is passed on unchecked.
    ''' </summary>
    Public Function GetHeadCollection(Optional ByVal sLocation As String = "", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#) As DataTable
        Dim sql As String
        Dim dt As New DataTable
        Try
            sql = "Select DeptId, LocationName, BudgetHead, Sum(AmountByAuthority) as AmountByAuthority From VW_HeadWiseCollection Where 1=1 "
            If Trim(sLocation) <> "" Then
                sql = sql & " And AreaCode IN (" & ToIdList(sLocation) & ") "
            End If
            If pdtFromDate.Year > 1900 Then
                sql = sql & GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
            End If
            sql = sql & " Group By DeptId, LocationName, BudgetHead  Order By LocationName "

            dt = GetData(sql, "", Nothing, "TCDataSource", Nothing).Tables(0)

            Return dt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "GetHeadCollection", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists each receipt paid online with Status 1 or 2, with its location, applicant and gateway
    ''' transaction data, oldest payment first. The location and date filters behave as in
    ''' GetHeadCollection. A receipt with several qualifying online rows appears once per row.
    ''' </summary>
    Public Function PRIRIVIADailyReport(Optional ByVal sLocation As String = "", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#) As DataTable
        Dim sql As String
        Dim dt As New DataTable
        Try
            sql = "SELECT R.ReceiptNo,RL.LocationName, BP.ApplicantName, R.PaymentDate, BP.AreaCode," _
                & " R.PaymentAmount, O.TransactionId, O.TransactionDate " _
                & " From ELLANO_TemplateProposals BP Inner Join B_ProposalChallans C On BP.ProposalId=C.ProposalId " _
                & "Inner Join B_ProposalChallanReceipt R On R.ChallanId=C.ChallanId Inner Join B_OnlinePaymentDetails O On O.ReceiptId=R.Id " _
                & "Inner Join Record$Location RL On RL.LocationId=BP.AreaCode Where O.Status IN (1,2) "
            If Trim(sLocation) <> "" Then
                sql = sql & " And BP.AreaCode IN (" & ToIdList(sLocation) & ") "
            End If
            If pdtFromDate.Year > 1900 Then
                sql = sql & GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
            End If
            sql = sql & " Order By R.PaymentDate ASC "

            dt = GetData(sql, "", Nothing, "TCDataSource", Nothing).Tables(0)

            Return dt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "PRIRIVIADailyReport", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Covers the same receipts as PRIRIVIADailyReport but joins the challan's budget heads, so
    ''' each receipt yields one row per head. Amount comes from H.AmountBySystem rather than the
    ''' receipt total. FundCenter joins the location number and budget code as text, so "12" and
    ''' "345" give "12345". Department is an outer join, so heads without a department still appear,
    ''' with DeptCode null.
    ''' </summary>
    Public Function PRIRIVIAIncomeWiseReport(Optional ByVal sLocation As String = "", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#) As DataTable
        Dim sql As String
        Dim dt As New DataTable
        Try
            sql = "SELECT R.ReceiptNo,RL.LocationName, BP.ApplicantName, R.PaymentDate, BP.AreaCode," _
                & " R.PaymentAmount," _
                & "  CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo, RL.LOCNUMBER || B.BudgetCode as FundCenter," _
                & "B.ALTTEXT as FunctionalArea, RL.LOCNUMBER as BusinessArea, D.DeptCode, BP.ArchitectTypeName, " _
                & "  B.BUDGETHEAD as GLCode ,B.VendorCode as VendorCode, H.AmountBySystem as  Amount, B.FundKey as fund, " _
                & "O.TransactionId, O.TransactionDate " _
                & "From ELLANO_TemplateProposals BP Inner Join B_ProposalChallans C On BP.ProposalId=C.ProposalId " _
                & "Inner Join B_ProposalChallanHeads H On H.ChallanId=C.ChallanId Inner Join B_MstBudgetHeads B On B.Id=H.BudgetId " _
                & "Inner Join B_ProposalChallanReceipt R On R.ChallanId=C.ChallanId Inner Join B_OnlinePaymentDetails O On O.ReceiptId=R.Id " _
                & "Left Outer Join Department D On D.DeptId=B.DeptId " _
                & "Inner Join Record$Location RL On RL.LocationId=BP.AreaCode Where O.Status IN (1,2) "
            If Trim(sLocation) <> "" Then
                sql = sql & " And BP.AreaCode IN (" & ToIdList(sLocation) & ") "
            End If
            If pdtFromDate.Year > 1900 Then
                sql = sql & GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
            End If
            sql = sql & " Order By R.PaymentDate ASC "

            dt = GetData(sql, "", Nothing, "TCDataSource", Nothing).Tables(0)

            Return dt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "PRIRIVIAIncomeWiseReport", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns online payment rows with one status and one gateway, newest Id first, each carrying
    ''' its challan's ULBCode. GetHashCode on an Integer-based enum yields its underlying value, so
    ''' Failed gives 3. psDataSource lets a caller read through a connection other than the default
    ''' TCDataSource.
    ''' </summary>
    Public Function GetOnlinePaymentDetails(ByVal enStatus As enOnlineTransactionStatus, ByVal sTxGateway As String, Optional psDataSource As String = "TCDataSource") As DataTable
        Dim strQuery As String
        Dim dtTable As New DataTable

        Try
            strQuery = "SELECT OD.*,PC.ULBCode FROM B_OnlinePaymentDetails OD  " &
                       " INNER JOIN B_ProposalChallans PC ON PC.ChallanId=OD.ChallanId   " &
                       " WHERE OD.Status=" & enStatus.GetHashCode() & " AND OD.TxGateway= " & GetQuote(sTxGateway, False) & " ORDER BY OD.ID DESC "
            dtTable = GetData(strQuery, "", Nothing, psDataSource, Nothing).Tables(0)
            Return dtTable
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_OnlinePaymentDetails", "GetOnlinePaymentDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns every row matching both the gateway transaction ID and the gateway. The query
    ''' neither limits nor orders the rows, so a caller expecting one record must check Rows.Count
    ''' and pick a row itself.
    ''' </summary>
    Public Function GetDetailsByTxnID(ByVal sTransactionID As String, ByVal sTxGateway As String) As DataTable
        Dim strQuery As String
        Dim dtTable As New DataTable

        Try
            strQuery = "SELECT * FROM B_OnlinePaymentDetails" &
                       " WHERE TransactionID=" & GetQuote(sTransactionID, False) & " AND TxGateway= " & GetQuote(sTxGateway, False) & " "
            dtTable = GetData(strQuery, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return dtTable
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "GetDetailsByTxnID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads the row whose RefID matches, in the form Add writes it, into this instance. The query
    ''' has no ORDER BY, so if several rows share a RefID, the one loaded is whichever the database
    ''' returns first.
    ''' </summary>
    Public Function GetPaymentDetailbyRefID(ByVal psRefId As String)
        Dim sSQL As String
        Dim ds As New DataSet
        Try
            sSQL = " SELECT Id, ChallanId, FirstName, LastName, EmailId, Address1, City, mobileNo, TransactionID,  
 pgRespCode, authIdCode, paymentMode, TxGateway, cardType, CardNumber, OriginalAmount, TransactionDate,TxMsg, PinCode, Status, ReceiptId,RefID,PGIToken 
 From B_OnlinePaymentDetails Where RefID=" & GetQuote(psRefId, False)
            ds = GetData(sSQL, "", Nothing, "TCDataSource", Nothing)
            If ds.Tables(0).Rows.Count > 0 Then
                Ini_BOnlinePayment(ds.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "GetPaymentDetailbyRefID", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Produces the same three-part 40, head and 50 layout as GePaymentDetails, with these
    ''' differences. The remainder uses GetTotalBudgetAmt per challan rather than per receipt. Head
    ''' lines come from B_ProposalChallanHeads with AmountBySystem above zero, with a Fund Center
    ''' built from the location number and budget code. An optional PaymentDate range can be
    ''' applied. Its ORDER BY leaves out SERIAL N.O.
    ''' </summary>
    Public Function GeGenerateCSVReport(ByVal iIsPostedtoERP As Integer, ByVal iReceiptStatus As Integer, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#) As DataTable
        Dim sSQL As String
        Dim dt As New DataTable
        Try
            sSQL = "Select Rownum as ""SERIAL N.O."",C.ChallanId as ChallanId, to_char(R.PaymentDate , 'dd.mm.yyyy') as ""POSTING DATE"", " _
                & "to_char(R.PaymentDate, 'dd.mm.yyyy') as ""DOCUMENT DATE"" , " _
                & "(R.PaymentAmount - GetTotalBudgetAmt(C.ChallanId)) as Difference, ' ' as A," _
                & "CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END as ""DP File No"" , " _
                & "' ' as B,'40' as ""POSTING KEY"", ' ' as C, '450210030' as ""G/L Account"" ,'' as ""Vendor Account"", " _
                & "R.PaymentAmount as ""Amount"", '11' as ""Fund"", " _
                & " '1000130000' as ""Fund Center"", '00301000000' as ""Functional Area"", '1000' as ""Business Area"", '' as ""Cost Center"", R.ReceiptNo as ""Assignment"", " _
                & "BP.ArchitectTypeName as ""Text"", BP.ArchitectTypeName as ""Vendor Name 1"", BP.ArchitectTypeName as ""Vendor Name 3"",'' as Address, " _
                & "'accounts@example.com' as City, '400001' as ""Pin Code"", '' as ""Bank Details"", " _
                & "'' as ""Bank Account"", '' as ""MICR Number"", '' ""Nature of Account"", '' as ""Bank Key"" " _
                & "From B_ProposalChallans C " _
                & "Inner Join B_ProposalChallanReceipt R On R.ChallanId=C.ChallanId " _
                & "Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=C.ProposalId " _
                & "Inner Join Record$Location RL On RL.LocationId=BP.AreaCode " _
                & "Where R.IsPostedtoERP=" & iIsPostedtoERP & " And R.ReceiptStatus=" & iReceiptStatus
            ' Each UNION member has its own WHERE, so the same date filter is appended to all
            ' three blocks. Adding it to only some blocks would mix dated and undated lines in one
            ' export.
            If pdtFromDate.Year > 1900 Then
                sSQL = sSQL & GetDateRangeFilteration(pdtFromDate, pdtToDate, "R.PaymentDate", " AND ", " BETWEEN ")
            End If
            sSQL = sSQL & " UNION " _
            & "Select Rownum as ""SERIAL N.O."", C.ChallanId as ChallanId," _
            & "to_char(R.PaymentDate, 'dd.mm.yyyy') as ""POSTING DATE"", to_char(R.PaymentDate, 'dd.mm.yyyy') as ""DOCUMENT DATE"" , 0 as Difference, ' ' as A," _
            & "CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END as ""DP File No"" ," _
            & " ' ' as B,B.PostingKey as ""POSTING KEY"", ' ' as C, B.BUDGETHEAD as ""G/L Account"" ,B.VendorCode as ""Vendor Account"", H.AmountBySystem as ""Amount"", " _
            & "B.FundKey as ""fund"", " _
            & " RL.LOCNUMBER || B.BudgetCode as ""Fund Center"", B.ALTTEXT as ""Functional Area"", RL.LOCNUMBER as ""Business Area"", '' as ""Cost Center"", R.ReceiptNo as ""Assignment"", " _
            & "B.Description as ""Text"", BP.ArchitectTypeName as ""Vendor Name 1"", BP.ArchitectTypeName as ""Vendor Name 3"",'' as Address, " _
            & "'accounts@example.com' as City, '400001' as ""Pin Code"", '' as ""Bank Details"", " _
            & "'' as ""Bank Account"", '' as ""MICR Number"", '' ""Nature of Account"", '' as ""Bank Key"" " _
            & "From B_ProposalChallans C " _
            & "Inner Join B_ProposalChallanHeads H On H.ChallanId=C.ChallanId  " _
            & "Inner Join B_MstBudgetHeads B On B.Id=H.BudgetId " _
            & "Inner Join B_ProposalChallanReceipt R On R.ChallanId=C.ChallanId " _
            & "Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=C.ProposalId " _
            & "Inner Join Record$Location RL On RL.LocationId=BP.AreaCode Where R.IsPostedtoERP=" & iIsPostedtoERP & " And R.ReceiptStatus=" & iReceiptStatus _
            & " And H.AmountBySystem >0 "
            If pdtFromDate.Year > 1900 Then
                sSQL = sSQL & GetDateRangeFilteration(pdtFromDate, pdtToDate, "R.PaymentDate", " AND ", " BETWEEN ")
            End If
            ' The remainder compares each receipt against a challan-wide total. For a 1000 payment
            ' where GetTotalBudgetAmt returns 1000, the difference is 0 and no 50 line is added.
            ' If it returns 800, a 50 line of 200 is added, and the 40 line's Difference column
            ' also shows 200.
            sSQL = sSQL & " UNION " _
            & "Select Rownum as ""SERIAL N.O."", C.ChallanId as ChallanId," _
            & "to_char(R.PaymentDate , 'dd.mm.yyyy') as ""POSTING DATE"", to_char(R.PaymentDate, 'dd.mm.yyyy') as ""DOCUMENT DATE"" , 0 as Difference, ' ' as A," _
            & "CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END as ""DP File No"" ," _
            & " ' ' as B,'50' as ""POSTING KEY"", ' ' as C, '350119997' as ""G/L Account"" ,'' as ""Vendor Account"", " _
            & "(R.PaymentAmount - GetTotalBudgetAmt(C.ChallanId)) as ""Amount"", '11' as ""Fund"", " _
            & " '1000370000' as ""Fund Center"", '11106000000' as ""Functional Area"", '1000' as ""Business Area"", '' as ""Cost Center"", R.ReceiptNo as ""Assignment"", " _
            & "BP.ArchitectTypeName as ""Text"", BP.ArchitectTypeName as ""Vendor Name 1"", BP.ArchitectTypeName as ""Vendor Name 3"",'' as Address, " _
            & "'accounts@example.com' as City, '400001' as ""Pin Code"", '' as ""Bank Details"", " _
            & "'' as ""Bank Account"", '' as ""MICR Number"", '' ""Nature of Account"", '' as ""Bank Key"" " _
            & "From B_ProposalChallans C " _
            & "Inner Join B_ProposalChallanReceipt R On R.ChallanId=C.ChallanId " _
            & "Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=C.ProposalId " _
            & "Inner Join Record$Location RL On RL.LocationId=BP.AreaCode Where R.IsPostedtoERP=" & iIsPostedtoERP & " And R.ReceiptStatus=" & iReceiptStatus _
            & " And (R.PaymentAmount - GetTotalBudgetAmt(C.ChallanId)) >0 "
            If pdtFromDate.Year > 1900 Then
                sSQL = sSQL & GetDateRangeFilteration(pdtFromDate, pdtToDate, "R.PaymentDate", " AND ", " BETWEEN ")
            End If
            sSQL = sSQL & "Order By ChallanId,""POSTING KEY"", ""DP File No"", ""Amount"" DESC "

            dt = GetData(sSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return dt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_OnlinePaymentDetails", "GeGenerateCSVReport", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads rows from the FN_GetTxnDetails table function for a date range. Both dates are
    ''' embedded as quoted text using VB's default Date-to-String conversion, which follows the
    ''' current culture, so the text the function receives depends on that culture. There is no Try
    ''' block, so any database or conversion error reaches the caller.
    ''' </summary>
    Public Function GetTxDetails(ByVal FromDate As Date, ByVal ToDate As Date) As DataTable
        Dim sSQL As String
        Dim dt As New DataTable

        sSQL = "SELECT * FROM FN_GetTxnDetails('" & FromDate & "','" & ToDate & "')"
        dt = GetData(sSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
        Return dt

    End Function

End Class
