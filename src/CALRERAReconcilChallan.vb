Imports RALNETEC.DataAccess
Imports System.Text.RegularExpressions
''' <summary>
''' Holds one reconciled-challan record as properties and copies it to and from the
''' BPTMC_ReconcilChallan table. Create inserts a new row, Update rewrites the row whose SrNo
''' matches, and the two read methods return DataSets. getReconcilationChallanByID also loads the
''' first row it finds into this object, through Ini_ReconcilChallan.
''' </summary>
Public Class CALRERAReconcilChallan
    ''' <summary>
    ''' Row key. Update uses it in its WHERE clause, and Create never writes it. It is filled by
    ''' Ini_ReconcilChallan, or reset to 0 when getReconcilationChallanByID finds no row.
    ''' </summary>
    Private mlSrNo As Long = 0
    Private mlChallanId As Long = 0
    Private mlProposalID As Long = 0
    Private msChallanNo As String
    Private msReceiptNo As String
    Private msPaymentMode As String
    Private msPayOrderNo As String
    Private msBankName As String
    Private msBranchName As String
    Private mdChallanAmount As Double = 0.0
    ''' <summary>
    ''' Both dates start at 1 Jan 1900. If a caller never sets them, Create and Update write that
    ''' value rather than leaving the column empty.
    ''' </summary>
    Private mdtChallanDate As Date = #1/1/1900#
    Private mdtReconcileDate As Date = #1/1/1900#
    Private msDeptType As String

    ''' <summary>
    ''' Kept as Integer even though the ReceivedBy property is typed String. The setter converts on
    ''' the way in and the getter converts back on the way out.
    ''' </summary>
    Private miReceivedBy As Integer
    Private mdReconcilAmmount As Double
    Private miIsReconcil As Short

    Public Property SrNo() As Long
        Get
            Return mlSrNo
        End Get
        Set(ByVal Value As Long)
            mlSrNo = Value
        End Set
    End Property

    Public Property ChallanId() As Long
        Get
            Return mlChallanId
        End Get
        Set(ByVal Value As Long)
            mlChallanId = Value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property ChallanNo() As String
        Get
            Return msChallanNo
        End Get
        Set(ByVal Value As String)
            msChallanNo = Value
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

    Public Property PaymentMode() As String
        Get
            Return msPaymentMode
        End Get
        Set(ByVal Value As String)
            msPaymentMode = Value
        End Set
    End Property

    Public Property PayOrderNo() As String
        Get
            Return msPayOrderNo
        End Get
        Set(ByVal Value As String)
            msPayOrderNo = Value
        End Set
    End Property

    Public Property BankName() As String
        Get
            Return msBankName
        End Get
        Set(ByVal Value As String)
            msBankName = Value
        End Set
    End Property

    Public Property BranchName() As String
        Get
            Return msBranchName
        End Get
        Set(ByVal Value As String)
            msBranchName = Value
        End Set
    End Property

    Public Property ChallanAmount() As Double
        Get
            Return mdChallanAmount
        End Get
        Set(ByVal Value As Double)
            mdChallanAmount = Value
        End Set
    End Property

    Public Property ChallanDate() As Date
        Get
            Return mdtChallanDate
        End Get
        Set(ByVal Value As Date)
            mdtChallanDate = Value
        End Set
    End Property

    Public Property ReconcileDate() As Date
        Get
            Return mdtReconcileDate
        End Get
        Set(ByVal Value As Date)
            mdtReconcileDate = Value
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

    Public Property ReceivedBy() As String
        Get
            ReceivedBy = miReceivedBy
        End Get
        Set(ByVal Value As String)
            ' CInt throws InvalidCastException for text that is not a number, such as "abc". A
            ' value like "12" is stored as 12 and comes back from the getter as "12".
            miReceivedBy = CInt(Value)
        End Set
    End Property

    Public Property ReconcilAmmount() As Double
        Get
            Return mdReconcilAmmount
        End Get
        Set(ByVal Value As Double)
            mdReconcilAmmount = Value
        End Set
    End Property

    Public Property IsReconcil() As Short
        Get
            Return miIsReconcil
        End Get
        Set(ByVal Value As Short)
            miIsReconcil = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts every property except SrNo as one new row. The return value is whatever AddData
    ''' gives back. On any exception it rolls back the transaction, logs the error and rethrows, so
    ''' the caller still sees the exception.
    ''' </summary>
    Public Function Create()
        Dim lTransID As Boolean
        Dim Sql2Update As New System.Text.StringBuilder
        Try
            ' The transaction handle from BeginTrans is kept so that both the commit and the
            ' rollback in the Catch can refer to the same transaction.
            lTransID = clsDataAccessFunctions.BeginTrans("DataSource")
            ' String and date values go through GetQuote. Longs, doubles and the Short flag are
            ' appended as their plain text form. The column list and the value list must stay in
            ' the same order, because values are matched to columns by position.
            Sql2Update.Append(" Insert Into BPTMC_ReconcilChallan ").Append("(ChallanId,ProposalID,ChallanNo,ReceiptNo,PaymentMode,PayOrderNo,BankName,BranchName,ChallanAmount,ChallanDate,ReconcileDate,DeptType, ReceivedBy,ReconcilAmmount, IsReconcil  )").Append(" Values (").Append(Me.ChallanId).Append(",").Append(Me.ProposalID).Append(",").Append(clsFunctions.GetQuote(Me.ChallanNo, False)).Append(",").Append(clsFunctions.GetQuote(Me.ReceiptNo, False)).Append(",").Append(clsFunctions.GetQuote(Me.PaymentMode, False)).Append(",").Append(clsFunctions.GetQuote(Me.PayOrderNo, False)).Append(",").Append(clsFunctions.GetQuote(Me.BankName, False)).Append(",").Append(clsFunctions.GetQuote(Me.BranchName, False)).Append(",").Append(Me.ChallanAmount).Append(",").Append(clsFunctions.GetQuote(Me.ChallanDate, False)).Append(",").Append(clsFunctions.GetQuote(Me.ReconcileDate, False)).Append(",").Append(clsFunctions.GetQuote(Me.DeptType, False)).Append(",").Append(Me.ReceivedBy).Append(",").Append(Me.ReconcilAmmount).Append(",").Append(Me.IsReconcil).Append(")")
            Create = clsDataAccessFunctions.AddData(Sql2Update.ToString, "BPTMC_ReconcilChallan", "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lTransID, "DataSource")
        Catch ex As Exception
            Create = -1
            clsDataAccessFunctions.RollBackTrans(lTransID, "DataSource")
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERAReconcilChallan", "Create", ex.Message)
            Throw (ex)
        Finally
            Sql2Update = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the row identified by the current SrNo. SrNo must therefore be loaded first, for
    ''' example by getReconcilationChallanByID. Unlike Create, this runs without BeginTrans or
    ''' CommitTrans.
    ''' </summary>
    Public Function Update()
        Dim Sql2Update As New System.Text.StringBuilder
        Try
            Sql2Update.Append(" UPDate BPTMC_ReconcilChallan set  ").Append(" ChallanId = ").Append(Me.ChallanId)

            ' Every column except ChallanNo and ReceiptNo is rewritten, so changes to those two
            ' properties are not saved by Update.
            Sql2Update.Append(",").Append("ProposalID = ").Append(Me.ProposalID).Append(",").Append("PaymentMode = ").Append(clsFunctions.GetQuote(Me.PaymentMode, False)).Append(",").Append("PayOrderNo = ").Append(clsFunctions.GetQuote(Me.PayOrderNo, False)).Append(",").Append("BankName = ").Append(clsFunctions.GetQuote(Me.BankName, False)).Append(",").Append("BranchName = ").Append(clsFunctions.GetQuote(Me.BranchName, False)).Append(",").Append("ChallanAmount = ").Append(Me.ChallanAmount).Append(",").Append("ChallanDate = ").Append(clsFunctions.GetQuote(Me.ChallanDate, False)).Append(",").Append("ReconcileDate = ").Append(clsFunctions.GetQuote(Me.ReconcileDate, False)).Append(",").Append("ReceivedBy = ").Append(Me.ReceivedBy).Append(",").Append("ReconcilAmmount = ").Append(Me.ReconcilAmmount).Append(",").Append("IsReconcil = ").Append(Me.IsReconcil).Append(",").Append("DeptType = ").Append(clsFunctions.GetQuote(Me.DeptType, False))
            Sql2Update.Append(" where SrNo = ").Append(Me.SrNo)
            clsDataAccessFunctions.UpdateData(Sql2Update.ToString, "TCDataSource", Nothing)

        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84Head", "Update", ex.Message)
            Throw (ex)
        Finally
            Sql2Update = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up rows by ChallanId and narrows the result only by the optional filters the caller
    ''' supplies. For example, ChallanId 12 with plSNo 3 gives "WHERE ChallanId = 12 AND SrNo = 3".
    ''' If psIsReconcil is also non-blank, an IsReconcil In (...) condition built from the quoted
    ''' value is added.
    ''' </summary>
    Public Function getReconcilationChallanByID(ByVal pyChallanID As Long, Optional ByVal plSNo As Long = -1, Optional ByVal psIsReconcil As String = "") As DataSet
        Try

            Dim strSql As String
            strSql = "SELECT  * "
            strSql = strSql & " FROM BPTMC_ReconcilChallan WHERE ChallanId = " & pyChallanID

            ' The default of -1 means "no SrNo filter". Any other value adds an exact SrNo match.
            If plSNo <> "-1" Then
                strSql = strSql & " AND SrNo = " & plSNo
            End If

            If Trim(psIsReconcil) <> "" Then
                strSql = strSql & " And IsReconcil In (" & clsFunctions.GetQuote(psIsReconcil, False) & ")"
            End If

            Dim dsData As DataSet
            dsData = clsDataAccessFunctions.GetData(strSql, "", Nothing, "TCDataSource", Nothing)

            ' Only the first returned row is copied into this object's properties, but the whole
            ' DataSet is still returned to the caller.
            If (dsData.Tables(0).Rows.Count > 0) Then
                Ini_ReconcilChallan(dsData.Tables(0).Rows(0))
            Else
                ' When no row is found, only SrNo is reset to 0. The other properties keep
                ' whatever values they already held.
                SrNo = 0
            End If

            getReconcilationChallanByID = dsData

        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERAReconcilChallan", "getReconcilationChallanByID", ex.Message)
            Throw (ex)
        End Try

    End Function
    ''' <summary>
    ''' Copies one BPTMC_ReconcilChallan row into the properties. A DBNull in any of these columns
    ''' makes its conversion or assignment throw.
    ''' </summary>
    Friend Sub Ini_ReconcilChallan(ByVal pyDataRow As DataRow)
        SrNo = CLng(pyDataRow("SrNo"))
        ChallanId = CLng(pyDataRow("ChallanId"))
        ProposalID = CLng(pyDataRow("ProposalID"))
        ChallanNo = pyDataRow("ChallanNo")
        ReceiptNo = pyDataRow("ReceiptNo")
        PaymentMode = pyDataRow("PaymentMode")
        PayOrderNo = pyDataRow("PayOrderNo")
        BankName = pyDataRow("BankName")
        BranchName = pyDataRow("BranchName")
        ChallanAmount = CDbl(pyDataRow("ChallanAmount"))
        ChallanDate = CDate(pyDataRow("ChallanDate"))
        ReconcileDate = CDate(pyDataRow("ReconcileDate"))
        DeptType = pyDataRow("DeptType")
        ' This goes through the String-typed ReceivedBy property, so the column value is converted
        ' with CInt by the setter.
        ReceivedBy = pyDataRow("ReceivedBy")
        ReconcilAmmount = CDbl(pyDataRow("ReconcilAmmount"))
        IsReconcil = CShort(pyDataRow("IsReconcil"))

    End Sub

    ''' <summary>
    ''' Returns every row for one ProposalID. A caller-supplied SortOrder is used only if it trims
    ''' to a non-empty value that IsSortColumnName accepts; otherwise the rows are ordered by
    ''' ChallanId. For example, " ChallanDate " with DESCENDING gives "order by ChallanDate DESC",
    ''' while "Name desc" fails the check and gives "order by ChallanId DESC".
    ''' </summary>
    Public Function GetReconciliationChallan(ByVal mliProposalID As Long _
                            , Optional ByVal SortOrder As String = "" _
                            , Optional ByVal Orderby As SortOrderEnum = SortOrderEnum.ASCENDING) As DataSet

        Dim strSql As String
        strSql = "SELECT  * "


        strSql = strSql & " FROM BPTMC_ReconcilChallan WHERE ProposalID = " & mliProposalID

        If Len(Trim$(SortOrder)) > 0 AndAlso IsSortColumnName(Trim$(SortOrder)) Then
            ' If Orderby is neither ASCENDING nor DESCENDING, no ORDER BY clause is added on
            ' either branch.
            If Orderby = SortOrderEnum.ASCENDING Then
                strSql = strSql & " order by " & Trim$(SortOrder) & " ASC"
            ElseIf Orderby = SortOrderEnum.DESCENDING Then
                strSql = strSql & " order by " & Trim$(SortOrder) & " DESC"
            End If
        Else
            If Orderby = SortOrderEnum.ASCENDING Then
                strSql = strSql & " order by ChallanId ASC"
            ElseIf Orderby = SortOrderEnum.DESCENDING Then
                strSql = strSql & " order by ChallanId DESC"
            End If
        End If

        Dim dsChallan As DataSet
        Try
            ' Only the query call is inside the Try. The SQL text is built before it, so any
            ' failure there is not logged by this method.
            dsChallan = clsDataAccessFunctions.GetData(strSql, "", Nothing, "TCDataSource", Nothing)
            GetReconciliationChallan = dsChallan

        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERAReconcilChallan", "GetReconciliationChallan", ex.Message)
            Throw (ex)

        Finally
        End Try


    End Function

    ''' <summary>
    ''' Accepts one name, or two names joined by a single dot. Each name is either bare (a letter or
    ''' underscore, then letters, digits or underscores) or bracketed (letters, digits, underscores
    ''' or spaces inside the brackets). So "t.ChallanDate" and "[Bank Name]" pass, while "1Col",
    ''' "a.b.c" and "" are rejected.
    ''' </summary>
    Private Shared Function IsSortColumnName(ByVal psName As String) As Boolean
        Const lsPart As String = "(\[[A-Za-z0-9_ ]+\]|[A-Za-z_][A-Za-z0-9_]*)"
        ' The ^ and $ anchors make the pattern match the whole string, so any extra text before or
        ' after an accepted name causes it to be rejected.
        Return Regex.IsMatch(psName, "^" & lsPart & "(\." & lsPart & ")?$")
    End Function

End Class
