Imports RALNETEC.DataAccess
Imports System.Text
Imports System.Text.RegularExpressions

Public Class B_ProposalChPaySch

    ''' <summary>
    ''' Primary key of the row. Save fills it from AddData's result, the loaders fill it from the ID
    ''' column, and Update uses it in its WHERE clause, so it must be set before Update is called.
    ''' </summary>
    Private miID As Integer
    Private miProposalID As Integer
    Private miReceiptID As Integer
    Private miChallanId As Integer
    Private miInstrumentType As Integer
    Private miInstrumentNo As String
    Private miInstrumentDate As Date
    Private miAmount As Double
    Private miIssuingBank As String
    Private miIssueBranch As String
    Private miInstallmentNo As Integer
    Private miDescription As String
    Private miDueDate As Date
    Private miBudgetID As String
    ''' <summary>
    ''' Save writes this enum's numeric code unquoted, while Update passes the same code through
    ''' GetQuote.
    ''' </summary>
    Private miSchType As clsEnums.enSchType
    ''' <summary>
    ''' Stored in the Level1 column, not in a column named SDStatus. miSDAcceptedBy goes with it in
    ''' AcceptedByLevel1, and miLevel2 with miAcceptedByLevel2 form the matching second-level pair.
    ''' </summary>
    Private miSDStatus As clsEnums.enSDStatus
    Private miPayStatus As clsEnums.enPayStatus
    Private miCreatedBy As Integer
    Private miCreatedOn As Date
    Private miSDAcceptedBy As Integer
    ''' <summary>
    ''' Holds an enInstallmentStatus value and is stored in the IsLocked column. The list queries
    ''' filter it with numeric codes through an IN clause.
    ''' </summary>
    Private miIsLocked As clsEnums.enInstallmentStatus
    ''' <summary>
    ''' Plain Integer rather than an enum, so it is written to IsAdvance exactly as set and filtered
    ''' by the same numeric codes.
    ''' </summary>
    Private miIsAdvance As Integer
    Private miInstallmentType As clsEnums.enInstallmentType
    ''' <summary>
    ''' Free text saved and loaded as is. Nothing in this class evaluates it.
    ''' </summary>
    Private miCalculationFormula As String
    Private miPaidAmount As Double
    Private miLevel2 As clsEnums.enSDStatus
    Private miAcceptedByLevel2 As Integer


    ''' <summary>
    ''' The block of fields from mdPrinciple to mdPenaltyAmt maps one to one onto the Principle,
    ''' InterestRate, InterestAmt, TotalSDRRRate and PenaltyAmt columns. These columns sit at the
    ''' end of every INSERT, UPDATE and SELECT list here.
    ''' </summary>
    Private mdPrinciple As Double
    Private mdinterestRate As Double
    Private mdinterestAmt As Double
    Private mdTotalSDRRRate As Double
    Private mdPenaltyAmt As Double

   
#Region "Properties"
    ''' <summary>
    ''' Assigned by Save after the insert and by every loader, so reading it after a failed load
    ''' returns whatever the instance held before.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal Value As Integer)
            miID = Value
        End Set
    End Property

    Public Property ProposalID() As Integer
        Get
            Return miProposalID
        End Get
        Set(ByVal Value As Integer)
            miProposalID = Value
        End Set
    End Property

    Public Property ReceiptID() As Integer
        Get
            Return miReceiptID
        End Get
        Set(ByVal Value As Integer)
            miReceiptID = Value
        End Set
    End Property

    Public Property ChallanId() As Integer
        Get
            Return miChallanId
        End Get
        Set(ByVal Value As Integer)
            miChallanId = Value
        End Set
    End Property

    Public Property InstrumentType() As Integer
        Get
            Return miInstrumentType
        End Get
        Set(ByVal Value As Integer)
            miInstrumentType = Value
        End Set
    End Property

    Public Property InstrumentNo() As String
        Get
            Return miInstrumentNo
        End Get
        Set(ByVal Value As String)
            miInstrumentNo = Value
        End Set
    End Property

    Public Property InstrumentDate() As Date
        Get
            Return miInstrumentDate
        End Get
        Set(ByVal Value As Date)
            miInstrumentDate = Value
        End Set
    End Property

    Public Property Amount() As Double
        Get
            Return miAmount
        End Get
        Set(ByVal Value As Double)
            miAmount = Value
        End Set
    End Property

    Public Property IssuingBank() As String
        Get
            Return miIssuingBank
        End Get
        Set(ByVal Value As String)
            miIssuingBank = Value
        End Set
    End Property

    Public Property IssueBranch() As String
        Get
            Return miIssueBranch
        End Get
        Set(ByVal Value As String)
            miIssueBranch = Value
        End Set
    End Property

    Public Property InstallmentNo() As Integer
        Get
            Return miInstallmentNo
        End Get
        Set(ByVal Value As Integer)
            miInstallmentNo = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return miDescription
        End Get
        Set(ByVal Value As String)
            miDescription = Value
        End Set
    End Property

    Public Property DueDate() As Date
        Get
            Return miDueDate
        End Get
        Set(ByVal Value As Date)
            miDueDate = Value
        End Set
    End Property

    Public Property BudgetID() As String
        Get
            Return miBudgetID
        End Get
        Set(ByVal Value As String)
            miBudgetID = Value
        End Set
    End Property

    Public Property SchType() As clsEnums.enSchType
        Get
            Return miSchType
        End Get
        Set(ByVal Value As clsEnums.enSchType)
            miSchType = Value
        End Set
    End Property

    ''' <summary>
    ''' Round-trips through the Level1 column: Ini_B_ProposalChPaySch reads Level1 into this
    ''' property, and Save and Update write it back there.
    ''' </summary>
    Public Property SDStatus() As clsEnums.enSDStatus
        Get
            Return miSDStatus
        End Get
        Set(ByVal Value As clsEnums.enSDStatus)
            miSDStatus = Value
        End Set
    End Property

    Public Property PayStatus() As clsEnums.enPayStatus
        Get
            Return miPayStatus
        End Get
        Set(ByVal Value As clsEnums.enPayStatus)
            miPayStatus = Value
        End Set
    End Property

    Public Property CreatedBy() As Integer
        Get
            Return miCreatedBy
        End Get
        Set(ByVal Value As Integer)
            miCreatedBy = Value
        End Set
    End Property

    Public Property CreatedOn() As Date
        Get
            Return miCreatedOn
        End Get
        Set(ByVal Value As Date)
            miCreatedOn = Value
        End Set
    End Property

    ''' <summary>
    ''' Round-trips through the AcceptedByLevel1 column in the same way SDStatus uses Level1.
    ''' </summary>
    Public Property SDAcceptedBy() As Integer
        Get
            Return miSDAcceptedBy
        End Get
        Set(ByVal Value As Integer)
            miSDAcceptedBy = Value
        End Set
    End Property

    Public Property IsAdvance() As Integer
        Get
            Return miIsAdvance
        End Get
        Set(ByVal Value As Integer)
            miIsAdvance = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed as enInstallmentStatus; Ini_B_ProposalChPaySch assigns the raw IsLocked column value
    ''' to it.
    ''' </summary>
    Public Property IsLocked() As clsEnums.enInstallmentStatus
        Get
            Return miIsLocked
        End Get
        Set(ByVal Value As clsEnums.enInstallmentStatus)
            miIsLocked = Value
        End Set
    End Property
    Public Property InstallmentType() As clsEnums.enInstallmentType
        Get
            Return miInstallmentType
        End Get
        Set(ByVal Value As clsEnums.enInstallmentType)
            miInstallmentType = Value
        End Set
    End Property

    Public Property CalculationFormula() As String
        Get
            Return miCalculationFormula
        End Get
        Set(ByVal Value As String)
            miCalculationFormula = Value
        End Set
    End Property

    Public Property PaidAmount() As Double
        Get
            Return miPaidAmount
        End Get
        Set(ByVal Value As Double)
            miPaidAmount = Value
        End Set
    End Property
    ''' <summary>
    ''' Second-level counterpart of SDStatus, stored in the Level2 column.
    ''' </summary>
    Public Property Level2() As clsEnums.enSDStatus
        Get
            Return miLevel2
        End Get
        Set(ByVal Value As clsEnums.enSDStatus)
            miLevel2 = Value
        End Set
    End Property

    Public Property AcceptedByLevel2() As Integer
        Get
            Return miAcceptedByLevel2
        End Get
        Set(ByVal Value As Integer)
            miAcceptedByLevel2 = Value
        End Set
    End Property

    ''' <summary>
    ''' The column is also spelled Principle in the SQL, so a rename must change the property, every
    ''' column list and the row mapping together.
    ''' </summary>
    Public Property Principle() As Double
        Get
            Return mdPrinciple
        End Get
        Set(ByVal Value As Double)
            mdPrinciple = Value
        End Set
    End Property

    Public Property InterestRate() As Double
        Get
            Return mdinterestRate
        End Get
        Set(ByVal Value As Double)
            mdinterestRate = Value
        End Set
    End Property
    Public Property InterestAmt() As Double
        Get
            Return mdinterestAmt
        End Get
        Set(ByVal Value As Double)
            mdinterestAmt = Value
        End Set
    End Property
   

    Public Property TotalSDRRRate() As Double
        Get
            Return mdTotalSDRRRate
        End Get
        Set(ByVal Value As Double)
            mdTotalSDRRRate = Value
        End Set
    End Property

    Public Property PenaltyAmt() As Double
        Get
            Return mdPenaltyAmt
        End Get
        Set(ByVal Value As Double)
            mdPenaltyAmt = Value
        End Set
    End Property

#End Region

#Region "Save/Update/Delete"
    ''' <summary>
    ''' Inserts a new row from the current fields and stores the key that AddData returns in miID,
    ''' so Update or Delete can target the row afterwards.
    ''' </summary>
    Public Function Save()
        Dim lsSQL As New System.Text.StringBuilder
        Try
            ' The column list and the VALUES list are built in separate chunks and must stay in
            ' the same order. For example, the fifteenth value (miSDStatus) lands in Level1 only
            ' because Level1 is fifteenth in the column list.
            lsSQL.Append(" INSERT INTO B_ProposalChPaySch(ReceiptID,ProposalId,ChallanId,InstrumentType,InstrumentNo,InstrumentDate,Amount,")
            lsSQL.Append(" IssuingBank,IssueBranch,InstallmentNo,Description,DueDate,BudgetID,SchType,Level1,PayStatus,CreatedBy,")
            lsSQL.Append(" CreatedOn, AcceptedByLevel1,IsLocked,IsAdvance,InstallmentType,CalculationFormula,PaidAmount,Level2,AcceptedByLevel2, Principle, InterestRate, InterestAmt, TotalSDRRRate, PenaltyAmt) VALUES (")
            lsSQL.Append("" & miReceiptID & "," & miProposalID & "," & miChallanId & ",")
            ' Text and date fields go through clsFunctions.GetQuote, while Integer and Double
            ' fields are concatenated directly as numbers.
            lsSQL.Append("" & miInstrumentType & "," & clsFunctions.GetQuote(miInstrumentNo, False) & "," & clsFunctions.GetQuote(miInstrumentDate, False) & ",")
            lsSQL.Append("" & miAmount & "," & clsFunctions.GetQuote(miIssuingBank, False) & "," & clsFunctions.GetQuote(miIssueBranch, False) & ",")
            lsSQL.Append("" & miInstallmentNo & "," & clsFunctions.GetQuote(miDescription, False) & "," & clsFunctions.GetQuote(miDueDate, False) & "," & clsFunctions.GetQuote(miBudgetID, False) & ",")
            ' GetHashCode supplies the enum's code; for an Integer-based enum this equals the
            ' member's numeric value. CreatedBy is converted to a string and passed through
            ' GetQuote like a text value.
            lsSQL.Append("" & miSchType.GetHashCode & "," & clsFunctions.GetQuote(CStr(miSDStatus.GetHashCode), False) & "," & clsFunctions.GetQuote(CStr(miPayStatus.GetHashCode), False) & "," & clsFunctions.GetQuote(CStr(miCreatedBy), False) & ",")
            lsSQL.Append("" & clsFunctions.GetQuote(miCreatedOn, False) & "," & clsFunctions.GetQuote(CStr(miSDAcceptedBy), False) & "," & miIsLocked.GetHashCode & ",")
            lsSQL.Append("" & miIsAdvance & "," & miInstallmentType.GetHashCode & "," & clsFunctions.GetQuote(miCalculationFormula, False) & ",")
            lsSQL.Append("" & miPaidAmount & "," & miLevel2.GetHashCode & "," & miAcceptedByLevel2 & ",")
            ' The last two values read the TotalSDRRRate and PenaltyAmt properties rather than the
            ' fields, which return the same values.
            lsSQL.Append("" & mdPrinciple & "," & mdinterestRate & "," & mdinterestAmt & "," & TotalSDRRRate & "," & PenaltyAmt & "")
            lsSQL.Append(" )")
            ' The insert is sent as one statement. Only this call's return value updates miID; all
            ' other fields stay as they were set.
            miID = clsDataAccessFunctions.AddData(lsSQL.ToString, "B_ProposalChPaySch", "DataSource", Nothing)
        Catch ex As Exception
            ' Err.Raise raises a new error carrying the original number, source and description,
            ' so the caller still sees the failure.
            Err.Raise(Err.Number, Err.Source, Err.Description)
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_ProposalChPaySch", "Save", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every persisted column except CreatedBy and CreatedOn for the row whose ID equals
    ''' miID. Those two keep the values written by Save.
    ''' </summary>
    Public Function Update()
        Dim lsSQL As String
        Try
            lsSQL = " Update B_ProposalChPaySch Set  ReceiptID=" & miReceiptID & ", ProposalId=" & miProposalID
            lsSQL = lsSQL & ", ChallanId=" & miChallanId
            lsSQL = lsSQL & ", InstrumentType= " & miInstrumentType
            lsSQL = lsSQL & ", InstrumentNo=" & clsFunctions.GetQuote(miInstrumentNo, False)
            lsSQL = lsSQL & ", InstrumentDate=" & clsFunctions.GetQuote(miInstrumentDate, False)
            lsSQL = lsSQL & ", Amount=" & miAmount
            lsSQL = lsSQL & ", IssuingBank=" & clsFunctions.GetQuote(miIssuingBank, False)
            lsSQL = lsSQL & ", IssueBranch=" & clsFunctions.GetQuote(miIssueBranch, False)
            ' Unlike Save, InstallmentNo, SchType and the Level and PayStatus codes are converted
            ' to strings and passed through GetQuote here.
            lsSQL = lsSQL & ", InstallmentNo=" & clsFunctions.GetQuote(CStr(miInstallmentNo), False)
            lsSQL = lsSQL & ", Description=" & clsFunctions.GetQuote(miDescription, False)
            lsSQL = lsSQL & ", DueDate=" & clsFunctions.GetQuote(miDueDate, False)
            lsSQL = lsSQL & ", BudgetID=" & clsFunctions.GetQuote(miBudgetID, False)
            lsSQL = lsSQL & ", SchType=" & clsFunctions.GetQuote(CStr(miSchType.GetHashCode), False)
            lsSQL = lsSQL & ", PayStatus=" & clsFunctions.GetQuote(CStr(miPayStatus.GetHashCode), False)
            lsSQL = lsSQL & ", Level1=" & clsFunctions.GetQuote(CStr(miSDStatus.GetHashCode), False)
            lsSQL = lsSQL & ", AcceptedByLevel1=" & clsFunctions.GetQuote(CStr(miSDAcceptedBy), False)
            lsSQL = lsSQL & ", Level2=" & clsFunctions.GetQuote(CStr(miLevel2.GetHashCode), False)
            lsSQL = lsSQL & ", AcceptedByLevel2=" & clsFunctions.GetQuote(CStr(miAcceptedByLevel2), False)

            lsSQL = lsSQL & ", IsAdvance=" & miIsAdvance
            lsSQL = lsSQL & ", InstallmentType=" & miInstallmentType.GetHashCode
            lsSQL = lsSQL & ", CalculationFormula=" & clsFunctions.GetQuote(miCalculationFormula, False)
            lsSQL = lsSQL & ", PaidAmount=" & miPaidAmount
            lsSQL = lsSQL & ", Principle=" & mdPrinciple
            lsSQL = lsSQL & ", InterestRate=" & mdinterestRate
            lsSQL = lsSQL & ", InterestAmt=" & mdinterestAmt

            lsSQL = lsSQL & ", TotalSDRRRate=" & TotalSDRRRate
            lsSQL = lsSQL & ", PenaltyAmt=" & PenaltyAmt
            lsSQL = lsSQL & ", IsLocked=" & miIsLocked & " "
            ' The WHERE clause uses only miID. If ID was never set by Save or a loader, its
            ' default value is used.
            lsSQL = lsSQL & " Where ID=" & miID
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "DataSource", Nothing)
        Catch ex As Exception
            ' The failure is logged first and then rethrown, so callers still see it.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_ProposalChPaySch", "Update", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes the single row whose ID equals piId. A failure is logged and not rethrown, so the
    ''' caller gets no error.
    ''' </summary>
    Public Function Delete(ByVal piId As Integer)
        Dim lsSQL As String
        Try
            lsSQL = "Delete FROM B_ProposalChPaySch Where ID = " & piId
            clsDataAccessFunctions.DeleteData(lsSQL, "DataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.B_ProposalChPaySch ", "Delete", "Delete", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Removes every schedule row that carries the given challan ID, whatever its proposal or
    ''' payment status. Errors are only logged, as in Delete.
    ''' </summary>
    Public Function DeleteByChallanID(ByVal piChallanId As Integer)
        Dim lsSQL As String
        Try
            lsSQL = "Delete FROM B_ProposalChPaySch Where ChallanId = " & piChallanId
            clsDataAccessFunctions.DeleteData(lsSQL, "DataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.B_ProposalChPaySch ", "Delete", "DeleteByChallanID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies one result row into this instance by column name. Every column listed here must be
    ''' present in the row, and each value must convert to the property's type. Level1 maps to
    ''' SDStatus and AcceptedByLevel1 maps to SDAcceptedBy.
    ''' </summary>
    Friend Sub Ini_B_ProposalChPaySch(ByVal pyDataRow As DataRow)
        Me.ID = pyDataRow("ID")
        Me.ReceiptID = pyDataRow("ReceiptID")
        Me.ProposalID = pyDataRow("ProposalId")
        Me.ChallanId = pyDataRow("ChallanId")
        Me.InstrumentType = pyDataRow("InstrumentType")
        Me.InstrumentNo = pyDataRow("InstrumentNo")
        Me.InstrumentDate = pyDataRow("InstrumentDate")
        Me.Amount = pyDataRow("Amount")
        Me.IssuingBank = pyDataRow("IssuingBank")
        Me.IssueBranch = pyDataRow("IssueBranch")
        Me.InstallmentNo = pyDataRow("InstallmentNo")
        Me.Description = pyDataRow("Description")
        Me.DueDate = pyDataRow("DueDate")
        Me.BudgetID = pyDataRow("BudgetID")
        Me.SchType = pyDataRow("SchType")
        Me.SDStatus = pyDataRow("Level1")
        Me.PayStatus = pyDataRow("PayStatus")
        Me.CreatedBy = pyDataRow("CreatedBy")
        Me.CreatedOn = pyDataRow("CreatedOn")
        Me.SDAcceptedBy = pyDataRow("AcceptedByLevel1")
        Me.IsLocked = pyDataRow("IsLocked")
        Me.IsAdvance = pyDataRow("IsAdvance")
        Me.InstallmentType = pyDataRow("InstallmentType")
        Me.CalculationFormula = pyDataRow("CalculationFormula")
        Me.PaidAmount = pyDataRow("PaidAmount")
        Me.Principle = pyDataRow("Principle")
        Me.InterestRate = pyDataRow("InterestRate")
        Me.InterestAmt = pyDataRow("InterestAmt")
        Me.Level2 = pyDataRow("Level2")
        Me.AcceptedByLevel2 = pyDataRow("AcceptedByLevel2")

        Me.TotalSDRRRate = pyDataRow("TotalSDRRRate")
        Me.PenaltyAmt = pyDataRow("PenaltyAmt")

    End Sub

    ''' <summary>
    ''' Accepts a comma-separated list of whole numbers, each optionally negative and optionally in
    ''' single quotes, with spaces around items allowed. For example, "0, 1" and "'2','-3'" pass,
    ''' but "A" or "1 OR 2" throw ArgumentException, which stops the query from being built.
    ''' </summary>
    Private Function CheckInList(ByVal psValue As String) As String
        If Not Regex.IsMatch(psValue, "^\s*'?-?\d+'?\s*(,\s*'?-?\d+'?\s*)*$") Then
            Throw New ArgumentException("Invalid list value.")
        End If
        Return psValue
    End Function

    ''' <summary>
    ''' Allows only word characters, dots, spaces and commas. For example, "DueDate desc" and
    ''' "InstallmentNo, ID" pass, while text with quotes, parentheses or semicolons throws
    ''' ArgumentException.
    ''' </summary>
    Private Function CheckSortColumn(ByVal psValue As String) As String
        If Not Regex.IsMatch(psValue, "^[\w\.\s,]+$") Then
            Throw New ArgumentException("Invalid sort column.")
        End If
        Return psValue
    End Function

    ''' <summary>
    ''' The ProposalID parameter is always applied. Each optional filter is added only when it is
    ''' non-empty, or above zero for the integer ones, so the defaults return every row of the
    ''' proposal.
    ''' </summary>
    Public Function GetDetailsByProposalId(ByVal miProposalID As Integer, Optional ByVal miChallanId As Integer = 0, Optional ByVal InstallmentType As String = "", Optional ByVal InstallmentNo As Integer = 0, Optional ByVal PayStatus As String = "", Optional ByVal IsLocked As String = "", Optional ByVal Level1 As String = "", Optional ByVal Level2 As String = "", Optional ByVal IsAdvance As String = "", Optional ByVal SortOrder As String = "ID", Optional ByVal Orderby As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending) As DataSet
        Dim lsSQL As String
        Dim lds As DataSet
        Try
            ' The selected columns are exactly those Ini_B_ProposalChPaySch reads. Removing one
            ' here makes the mapping of the first row fail.
            lsSQL = "SELECT ID, ReceiptID, ProposalID, ChallanId, InstrumentType, InstrumentNo, InstrumentDate, Amount, IssuingBank,IssueBranch, InstallmentNo, Description, DueDate, BudgetID, SchType, Level1, PayStatus, CreatedBy, CreatedOn,AcceptedByLevel1, IsLocked, IsAdvance,InstallmentType,CalculationFormula,PaidAmount,Level2,AcceptedByLevel2,  Principle, InterestRate, InterestAmt, TotalSDRRRate, PenaltyAmt From B_ProposalChPaySch Where ProposalID=" & miProposalID
            If miChallanId > 0 Then
                lsSQL = lsSQL & " AND ChallanId=" & miChallanId
            End If
            If InstallmentNo > 0 Then
                lsSQL = lsSQL & " AND InstallmentNo=" & InstallmentNo
            End If
            ' String filters become IN lists, so a caller can pass several codes at once, such as
            ' PayStatus "0,1". CheckInList throws on any other text, and the catch block then logs
            ' the error.
            If InstallmentType <> "" Then
                lsSQL = lsSQL & " AND InstallmentType IN (" & CheckInList(InstallmentType) & ")"
            End If
            If PayStatus <> "" Then
                lsSQL = lsSQL & " AND PayStatus IN (" & CheckInList(PayStatus) & ")"
            End If
            If IsLocked <> "" Then
                lsSQL = lsSQL & " AND IsLocked IN (" & CheckInList(IsLocked) & ")"
            End If
            If Level1 <> "" Then
                lsSQL = lsSQL & " AND Level1 IN (" & CheckInList(Level1) & ")"
            End If
            If Level2 <> "" Then
                lsSQL = lsSQL & " AND Level2 IN (" & CheckInList(Level2) & ")"
            End If
            If IsAdvance <> "" Then
                lsSQL = lsSQL & " AND IsAdvance IN (" & CheckInList(IsAdvance) & ")"
            End If
            ' When SortOrder already ends with a space and ASC or DESC, it is used as is.
            ' Otherwise Orderby supplies the direction, and any value other than Ascending,
            ' including None, gives DESC. For example, "DueDate desc" gives "order by DueDate desc
            ' , Description ASC", and "InstallmentNo" with Descending gives "order by
            ' InstallmentNo DESC , Description ASC".
            If SortOrder <> "Description" Then
                If Regex.IsMatch(SortOrder, "\s(ASC|DESC)\s*$", RegexOptions.IgnoreCase) Then
                    lsSQL = lsSQL & " order by " & CheckSortColumn(SortOrder) & " , Description ASC"
                ElseIf Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSQL = lsSQL & " order by " & CheckSortColumn(SortOrder) & " ASC , Description ASC"
                Else
                    lsSQL = lsSQL & " order by " & CheckSortColumn(SortOrder) & " DESC , Description ASC"
                End If
            Else
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSQL = lsSQL & " order by " & SortOrder & " ASC"
                Else
                    lsSQL = lsSQL & " order by " & SortOrder & " DESC"
                End If
            End If
            ' Only the first row of the result is copied into this instance. The caller gets all
            ' rows through the returned DataSet.
            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lds.Tables(0).Rows.Count > 0 Then
                Call Ini_B_ProposalChPaySch(lds.Tables(0).Rows(0))
            End If
            ' The DataSet reference is taken before the Finally block clears lds, so the caller
            ' still receives it.
            Return lds
        Catch ex As Exception
            ' An exception is logged and not rethrown, and the function then ends without a
            ' Return, so the caller receives Nothing and must check for it.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.B_ProposalChPaySch", "B_ProposalChPaySch", "GetDetailsByProposalId", ex.Message)
        Finally
            lsSQL = Nothing
            lds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same query shape as GetDetailsByProposalId, with the challan as the required filter and the
    ''' proposal optional, so the defaults return every row of the challan.
    ''' </summary>
    Public Function GetDetailsByChallanId(ByVal miChallanId As Integer, Optional ByVal miProposalID As Integer = 0, Optional ByVal InstallmentType As String = "", Optional ByVal InstallmentNo As Integer = 0, Optional ByVal PayStatus As String = "", Optional ByVal IsLocked As String = "", Optional ByVal Level1 As String = "", Optional ByVal Level2 As String = "", Optional ByVal IsAdvance As String = "", Optional ByVal SortOrder As String = "ID", Optional ByVal Orderby As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending) As DataSet
        Dim lsSQL As String
        Dim lds As DataSet
        Try
            lsSQL = "SELECT ID, ReceiptID, ProposalID, ChallanId, InstrumentType, InstrumentNo, InstrumentDate, Amount, IssuingBank,IssueBranch, InstallmentNo, Description, DueDate, BudgetID, SchType, Level1, PayStatus, CreatedBy, CreatedOn,AcceptedByLevel1, IsLocked, IsAdvance,InstallmentType,CalculationFormula,PaidAmount,Level2,AcceptedByLevel2, Principle, InterestRate, InterestAmt, TotalSDRRRate, PenaltyAmt From B_ProposalChPaySch Where ChallanId=" & miChallanId
            If miProposalID > 0 Then
                lsSQL = lsSQL & " AND ProposalID=" & miProposalID
            End If
            If InstallmentType <> "" Then
                lsSQL = lsSQL & " AND InstallmentType IN (" & CheckInList(InstallmentType) & ")"
            End If
            If InstallmentNo > 0 Then
                lsSQL = lsSQL & " AND InstallmentNo=" & InstallmentNo
            End If
            If PayStatus <> "" Then
                lsSQL = lsSQL & " AND PayStatus IN (" & CheckInList(PayStatus) & ")"
            End If
            If IsLocked <> "" Then
                lsSQL = lsSQL & " AND IsLocked IN (" & CheckInList(IsLocked) & ")"
            End If
            If Level1 <> "" Then
                lsSQL = lsSQL & " AND Level1 IN (" & CheckInList(Level1) & ")"
            End If
            If Level2 <> "" Then
                lsSQL = lsSQL & " AND Level2 IN (" & CheckInList(Level2) & ")"
            End If
            If IsAdvance <> "" Then
                lsSQL = lsSQL & " AND IsAdvance IN (" & CheckInList(IsAdvance) & ")"
            End If
            ' Applies the same sort rules as GetDetailsByProposalId, with Description as the
            ' tiebreaker unless it is the sort key itself.
            If SortOrder <> "Description" Then
                If Regex.IsMatch(SortOrder, "\s(ASC|DESC)\s*$", RegexOptions.IgnoreCase) Then
                    lsSQL = lsSQL & " order by " & CheckSortColumn(SortOrder) & " , Description ASC"
                ElseIf Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSQL = lsSQL & " order by " & CheckSortColumn(SortOrder) & " ASC , Description ASC"
                Else
                    lsSQL = lsSQL & " order by " & CheckSortColumn(SortOrder) & " DESC , Description ASC"
                End If
            Else
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSQL = lsSQL & " order by " & SortOrder & " ASC"
                Else
                    lsSQL = lsSQL & " order by " & SortOrder & " DESC"
                End If
            End If
            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lds.Tables(0).Rows.Count > 0 Then
                Call Ini_B_ProposalChPaySch(lds.Tables(0).Rows(0))
            End If
            Return lds
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.B_ProposalChPaySch", "B_ProposalChPaySch", "GetDetailsByChallanId", ex.Message)
        Finally
            lsSQL = Nothing
            lds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the row with the given ID into this instance's properties. Nothing is returned, and if
    ''' no row matches, the properties keep their previous values.
    ''' </summary>
    Public Function GetDetailsById(ByVal miId As Integer)
        Dim lsSQL As String
        Dim lds As DataSet
        Try
            lsSQL = "SELECT ID, ReceiptID, ProposalID, ChallanId, InstrumentType, InstrumentNo, InstrumentDate, Amount, IssuingBank,IssueBranch, InstallmentNo, Description, DueDate, BudgetID, SchType, Level1, PayStatus, CreatedBy, CreatedOn,AcceptedByLevel1, IsLocked, IsAdvance, InstallmentType,CalculationFormula,PaidAmount,Level2,AcceptedByLevel2, Principle, InterestRate, InterestAmt, TotalSDRRRate, PenaltyAmt From B_ProposalChPaySch Where  ID=" & miId
            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lds.Tables(0).Rows.Count > 0 Then
                Call Ini_B_ProposalChPaySch(lds.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Ini_B_ProposalChPaySch", "GetDetailsByProposalId", ex.Message)
        Finally
            lsSQL = Nothing
            lds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the lowest-numbered installment of the challan whose PayStatus is 0. The ascending
    ''' InstallmentNo order makes the first row that installment; if several rows share that number,
    ''' the database decides which one comes first.
    ''' </summary>
    Public Function GetCurrentUnpaidInstallment(ByVal miChallanID As Integer)
        Dim lsSQL As String
        Dim lds As DataSet
        Try
            lsSQL = "SELECT ID, ReceiptID, ProposalID, ChallanId, InstrumentType, InstrumentNo, InstrumentDate, Amount, IssuingBank,TOTALSDRRRATE,IssueBranch, InstallmentNo, Description, DueDate, BudgetID, SchType, Level1, PayStatus, CreatedBy, CreatedOn,AcceptedByLevel1, IsLocked, IsAdvance, InstallmentType,CalculationFormula,PaidAmount,Level2,AcceptedByLevel2, Principle, InterestRate, InterestAmt, PenaltyAmt From B_ProposalChPaySch Where PayStatus=0 And ChallanId=" & miChallanID
            lsSQL = lsSQL & " Order By InstallmentNo ASC "
            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lds.Tables(0).Rows.Count > 0 Then
                Call Ini_B_ProposalChPaySch(lds.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Ini_B_ProposalChPaySch", "GetDetailsByProposalId", ex.Message)
        Finally
            lsSQL = Nothing
            lds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The inner join with B_ProposalChallans keeps only schedule rows whose ChallanId appears in
    ''' that table, and it would repeat a row once for each matching challan row. The filters and
    ''' sort work as in GetDetailsByChallanId.
    ''' </summary>
    Public Function GetInstallmentList(ByVal miChallanId As Integer, Optional ByVal miProposalID As Integer = 0, Optional ByVal InstallmentType As String = "", Optional ByVal PayStatus As String = "", Optional ByVal IsLocked As String = "", Optional ByVal Level1 As String = "", Optional ByVal Level2 As String = "", Optional ByVal IsAdvance As String = "", Optional ByVal SortOrder As String = "ID", Optional ByVal Orderby As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending) As DataSet
        Dim lsSQL As New System.Text.StringBuilder
        Dim lds As DataSet
        Try
            lsSQL.Append("  SELECT PS.ID,PS.ReceiptID,PS.ProposalId,PS.ChallanId,PS.InstrumentType,PS.InstrumentNo,PS.InstrumentDate,PS.Amount,PS.IssuingBank,")
            lsSQL.Append("  PS.IssueBranch, PS.InstallmentNo, PS.Description, PS.DueDate, PS.BudgetID, PS.SchType, PS.Level1, PS.PayStatus, PS.CreatedBy, PS.CreatedOn,")
            lsSQL.Append("  PS.AcceptedByLevel1, PS.IsLocked, PS.IsAdvance, PS.InstallmentType,PS.CalculationFormula,PS.PaidAmount,PS.Level2,PS.AcceptedByLevel2, Principle, InterestRate, InterestAmt, TotalSDRRRate, PenaltyAmt")
            lsSQL.Append("  FROM B_ProposalChPaySch PS ")
            lsSQL.Append("  INNER JOIN B_ProposalChallans PC ON PC.ChallanId=PS.ChallanId")
            ' The filters use the PS alias because both joined tables have a ChallanId column.
            lsSQL.Append("  WHERE PS.ChallanId =" & miChallanId)
            If miProposalID > 0 Then
                lsSQL.Append("  AND PS.ProposalID=" & miProposalID)
            End If
            If InstallmentType <> "" Then
                lsSQL.Append("   AND PS.InstallmentType IN (" & CheckInList(InstallmentType) & ")")
            End If

            If PayStatus <> "" Then
                lsSQL.Append("   AND PS.PayStatus IN (" & CheckInList(PayStatus) & ")")
            End If
            If IsLocked <> "" Then
                lsSQL.Append("   AND PS.IsLocked IN (" & CheckInList(IsLocked) & ")")
            End If
            If Level1 <> "" Then
                lsSQL.Append("   AND PS.Level1 IN (" & CheckInList(Level1) & ")")
            End If
            If Level2 <> "" Then
                lsSQL.Append("   AND PS.Level2 IN (" & CheckInList(Level2) & ")")
            End If
            If IsAdvance <> "" Then
                lsSQL.Append("   AND PS.IsAdvance IN (" & CheckInList(IsAdvance) & ")")
            End If
            If SortOrder <> "Description" Then
                If Regex.IsMatch(SortOrder, "\s(ASC|DESC)\s*$", RegexOptions.IgnoreCase) Then
                    lsSQL.Append(" order by " & CheckSortColumn(SortOrder) & " , Description ASC")
                ElseIf Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSQL.Append(" order by " & CheckSortColumn(SortOrder) & " ASC , Description ASC")
                Else
                    lsSQL.Append(" order by " & CheckSortColumn(SortOrder) & " DESC , Description ASC")
                End If
            Else
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSQL.Append(" order by " & SortOrder & " ASC")
                Else
                    lsSQL.Append(" order by " & SortOrder & " DESC")
                End If
            End If
            lds = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            If lds.Tables(0).Rows.Count > 0 Then
                Call Ini_B_ProposalChPaySch(lds.Tables(0).Rows(0))
            End If
            Return lds
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.B_ProposalChPaySch", "B_ProposalChPaySch", "GetInstallmentList", ex.Message)
        Finally
            lsSQL = Nothing
            lds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pivots the schedule items of a challan into one row per budget-head item, with installments
    ''' 1 to 4 spread across numbered columns. For a given n, DECODE yields the value only when
    ''' InstallmentNo is 'n' and NULL otherwise, and MAX picks that single non-null value within the
    ''' group. An item with installments 1 and 2 therefore has Principal in PrincipleAmt1 and
    ''' PrincipleAmt2 and NULL in PrincipleAmt3 and PrincipleAmt4. Installment numbers above 4 do
    ''' not appear.
    ''' </summary>
    Public Function GetAllInstallmentList(ByVal miChallanId As Integer) As DataSet
        Dim lsSQL As String
        Dim lds As DataSet
        Try
            lsSQL = "Select PH.Description,PH.BudgetId,B.TYpe, CH.AMOUNTBYSYSTEM,CH.AMOUNTBYAUTHORITY,B.InstPercentage,"
            lsSQL = lsSQL & "MAX(DECODE(PH.InstallmentNo, '1', PH.Principal)) AS PrincipleAmt1,"
            lsSQL = lsSQL & "MAX(DECODE(PH.InstallmentNo, '2', PH.Principal)) AS PrincipleAmt2,"
            lsSQL = lsSQL & "MAX(DECODE(PH.InstallmentNo, '3', PH.Principal)) AS PrincipleAmt3, "
            lsSQL = lsSQL & "MAX(DECODE(PH.InstallmentNo, '4', PH.Principal)) AS PrincipleAmt4, "
            lsSQL = lsSQL & "MAX(DECODE(PH.InstallmentNo, '1', PH.InterestRate)) AS InsRate1, "
            lsSQL = lsSQL & "MAX(DECODE(PH.InstallmentNo, '2', PH.InterestRate)) AS InsRate2, "
            lsSQL = lsSQL & "MAX(DECODE(PH.InstallmentNo, '3', PH.InterestRate)) AS InsRate3, "
            lsSQL = lsSQL & "MAX(DECODE(PH.InstallmentNo, '4', PH.InterestRate)) AS InsRate4 , "
            lsSQL = lsSQL & " MAX(DECODE(PH.InstallmentNo, '1', PH.Penalty)) AS Penalty1, "
            lsSQL = lsSQL & "MAX(DECODE(PH.InstallmentNo, '2', PH.Penalty)) AS Penalty2, "
            lsSQL = lsSQL & "MAX(DECODE(PH.InstallmentNo, '3', PH.Penalty)) AS Penalty3, "
            lsSQL = lsSQL & "MAX(DECODE(PH.InstallmentNo, '4', PH.Penalty)) AS Penalty4 , "
            ' The ID and SchID columns give the item and schedule keys for each installment slot.
            ' The due date and pay status come from the schedule row P, so all items of one
            ' installment share them.
            lsSQL = lsSQL & " MAX(DECODE(PH.InstallmentNo,'1',PH.ItemID)) AS Id1, MAX(DECODE(PH.InstallmentNo, '2', PH.ItemID)) AS Id2, " & _
                                            "MAX(DECODE(PH.InstallmentNo, '3', PH.ItemID)) AS Id3," & _
                                            "MAX(DECODE(PH.InstallmentNo, '4', PH.ItemID)) AS Id4 , MAX(DECODE(PH.InstallmentNo,'1',PH.SchID)) AS SchID1, MAX(DECODE(PH.InstallmentNo, '2', PH.SchID)) AS SchID2, " & _
                                            "MAX(DECODE(PH.InstallmentNo, '3', PH.SchID)) AS SchID3,MAX(DECODE(PH.InstallmentNo, '4', PH.SchID)) AS SchID4, " & _
                                            " MAX(DECODE(PH.InstallmentNo, '1', P.DUEDATE)) AS DUEDATE1, MAX(DECODE(PH.InstallmentNo, '2', P.DUEDATE)) AS DUEDATE2, " & _
                                            "MAX(DECODE(PH.InstallmentNo, '3', P.DUEDATE)) AS DUEDATE3,MAX(DECODE(PH.InstallmentNo, '4', P.DUEDATE)) AS DUEDATE4, " & _
                                            " MAX(DECODE(PH.InstallmentNo,'1',P.PAYSTATUS)) AS PAYSTATUS1, MAX(DECODE(PH.InstallmentNo, '2', P.PAYSTATUS)) AS PAYSTATUS2, " & _
                                            "MAX(DECODE(PH.InstallmentNo, '3', P.PAYSTATUS)) AS PAYSTATUS3,MAX(DECODE(PH.InstallmentNo, '4', P.PAYSTATUS)) AS PAYSTATUS4 " & _
                                            " From B_ProposalChPaySch P Inner Join B_ProposalChPaySchItems PH On P.ID=PH.SchID Inner Join B_ProposalChallanHeads CH On PH.BudgetId=CH.BudgetId " & _
                                            " And CH.ChallanID=P.ChallanID " & _
                                            " Inner Join B_MstBudgetHeads B On B.Id=PH.BudgetId Where "
            ' The join path is schedule row, its items by SchID, the challan head with the same
            ' budget and challan, and then the budget-head master. An item without a matching
            ' challan head or master row is left out.
            lsSQL = lsSQL & " P.ChallanId=" & miChallanId
            ' Every non-aggregated column in the select list must also appear in this GROUP BY.
            ' Results are ordered by budget-head type, then by item description. Nothing is copied
            ' into this instance.
            lsSQL = lsSQL & " GROUP BY PH.Description,PH.BudgetId,B.TYpe, CH.AMOUNTBYSYSTEM,CH.AMOUNTBYAUTHORITY, B.InstPercentage ORDER BY B.TYpe, PH.Description "
            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lds
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChPaySch", "GetAllInstallmentList", ex.Message)
        Finally
            lsSQL = Nothing
            lds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one row for each distinct (ProposalID, ChallanId, InstallmentNo) whose PayStatus is
    ''' 0, in ascending installment order. With two proposals on one challan, the same installment
    ''' number can appear twice.
    ''' </summary>
    Public Function GetNoOfInstallment(ByVal miChallanId As Integer) As DataSet
        Dim lsSQL As String
        Dim lds As DataSet
        Try
            lsSQL = "SELECT Distinct ProposalID, ChallanId, InstallmentNo From B_ProposalChPaySch Where  ChallanId=" & miChallanId
            lsSQL = lsSQL & " And PayStatus=0 Order By InstallmentNo ASC "
            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lds
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Ini_B_ProposalChPaySch", "GetNoOfInstallment", ex.Message)
        Finally
            lsSQL = Nothing
            lds = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Totals Principle, InterestAmt and Amount across all rows of one installment of a challan.
    ''' Being an aggregate without GROUP BY, it returns a single row even when nothing matches, and
    ''' the sums are then NULL.
    ''' </summary>
    Public Function GetTotalInstallmentAmount(ByVal piChallanId As Integer, ByVal piInstallmentNo As Integer) As DataSet
        Dim lsSQL As String
        Dim lds As DataSet
        Try
            lsSQL = "SELECT Sum(Principle) as Principle, Sum(InterestAmt) as InterestAmt, Sum(Amount) as Amount " & _
                    " FROM B_ProposalChPaySch WHERE ChallanId=" & piChallanId & " And InstallmentNo=" & piInstallmentNo
            lds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lds
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Ini_B_ProposalChPaySch", "GetTotalInstallmentAmount", ex.Message)
        Finally
            lsSQL = Nothing
            lds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Marks one schedule row with a receipt and a new pay status. Only ReceiptID and PayStatus
    ''' change, and any error is logged and then rethrown.
    ''' </summary>
    Public Function UpdateReceiptId(ByVal piId As Integer, ByVal piReceiptID As Integer, ByVal piPayStatus As clsEnums.enPayStatus)
        Dim lsSQL As String
        Dim lds As DataSet
        Try
            ' The enum's numeric code is written unquoted, as in the Save INSERT.
            lsSQL = " Update B_ProposalChPaySch Set  ReceiptID=" & piReceiptID & ", PayStatus=" & piPayStatus.GetHashCode
            lsSQL = lsSQL & " Where Id=" & piId
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "DataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChPaySch", "UpdateReceiptId", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
            lds = Nothing
        End Try
    End Function

#End Region
End Class
