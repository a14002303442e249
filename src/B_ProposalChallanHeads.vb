Imports RALNETEC.DataAccess
Imports System.Text
Public Class B_ProposalChallanHeads
    Private mlID As Integer
    Private mlChallanID As Integer
    ''' <summary>
    ''' Held as Long but read and written through the Integer BudgetID property, so every value
    ''' passes through an Integer conversion on the way in and out.
    ''' </summary>
    Private mlBudgetID As Long
    Private mdPreviousAmount As Double
    Private msRemarks As String
    Private mdAmountBySystem As Double
    Private mdAmountByAuthority As Double
    Private mdGrossAmount As Double
    Private mdAvblForAdjustment As Double
    Private mdAdjustedAmt As Double
    Private msChallanFormula As String
    Private msChallanFormulaValues As String
    Private mdArea As Double
    Private mdPaidAmount As Double
    Private mdBaseRate As Double
    ''' <summary>
    ''' Kept as a Short and written into SQL as a bare number by both the INSERT and the UPDATE
    ''' below.
    ''' </summary>
    Private miIsModify As Short
    Private msGLCode As String
    Private msFundCode As String
    Private miIsFinal As Integer
    Private mdExemptedAmt As Double


    ''' <summary>
    ''' Chooses how many rows RemoveBudgetHeadsFromChallan deletes: All removes every head row of
    ''' the challan, EqualToZero removes only rows whose AmountByAuthority is 0.
    ''' </summary>
    Public Enum enHeadValue
        All
        EqualToZero
    End Enum

    Public Property ID() As Integer
        Get
            Return mlID
        End Get
        Set(ByVal Value As Integer)
            mlID = Value
        End Set
    End Property
    Public Property ChallanID() As Integer
        Get
            Return mlChallanID
        End Get
        Set(ByVal Value As Integer)
            mlChallanID = Value
        End Set
    End Property
    ''' <summary>
    ''' Get converts the Long field to Integer, so a stored value outside the Integer range raises
    ''' an OverflowException here rather than returning a truncated id.
    ''' </summary>
    Public Property BudgetID() As Integer
        Get
            Return mlBudgetID
        End Get
        Set(ByVal Value As Integer)
            mlBudgetID = Value
        End Set
    End Property

    Public Property AmountByAuthority() As Double
        Get
            Return mdAmountByAuthority
        End Get
        Set(ByVal Value As Double)
            mdAmountByAuthority = Value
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
    Public Property PreviousAmount() As Double
        Get
            Return mdPreviousAmount
        End Get
        Set(ByVal Value As Double)
            mdPreviousAmount = Value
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
    Public Property AmountBySystem() As Double
        Get
            Return mdAmountBySystem
        End Get
        Set(ByVal Value As Double)
            mdAmountBySystem = Value
        End Set
    End Property
    Public Property ChallanFormula() As String
        Get
            Return msChallanFormula
        End Get
        Set(ByVal Value As String)
            msChallanFormula = Value
        End Set
    End Property
    Public Property ChallanFormulaValues() As String
        Get
            Return msChallanFormulaValues
        End Get
        Set(ByVal Value As String)
            msChallanFormulaValues = Value
        End Set
    End Property
    Public Property Area() As Double
        Get
            Return mdArea
        End Get
        Set(ByVal Value As Double)
            mdArea = Value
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

    Public Property BaseRate() As Double
        Get
            Return mdBaseRate
        End Get
        Set(ByVal Value As Double)
            mdBaseRate = Value
        End Set
    End Property

    Public Property IsModify() As Short
        Get
            Return miIsModify
        End Get
        Set(ByVal Value As Short)
            miIsModify = Value
        End Set
    End Property

    Public Property GLCode() As String
        Get
            Return msGLCode
        End Get
        Set(ByVal Value As String)
            msGLCode = Value
        End Set
    End Property

    Public Property FundCode() As String
        Get
            Return msFundCode
        End Get
        Set(ByVal Value As String)
            msFundCode = Value
        End Set
    End Property

    Public Property IsFinal() As Integer
        Get
            Return miIsFinal
        End Get
        Set(ByVal Value As Integer)
            miIsFinal = Value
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


    ''' <summary>
    ''' Inserts the current field values as a new head row. The function has no declared type, so it
    ''' returns Object, holding the challan id that was set before the call.
    ''' </summary>
    Public Function CreateChallanBudgetHeads()
        Dim lsSQL As String
        Try
            ' The column list and the VALUES list built below must stay in the same order. Adding
            ' a column means adding it at the matching position in both, or values land in the
            ' wrong columns.
            lsSQL = " Insert Into B_ProposalChallanHeads (ChallanID ,BudgetID,AmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, PreviousAmount, Remarks,AmountBySystem, ChallanFormula, ChallanFormulaValues, Area, PaidAmount, BaseRate, IsModify, "
            lsSQL = lsSQL & " GLCode, FundCode,ExemptedAmt)" & vbCrLf & "VALUES("
            ' Numeric fields are concatenated in their VB string form. Every text field passes
            ' through clsFunctions.GetQuote. Only Remarks gets the N prefix, which makes SQL
            ' Server read it as a Unicode literal.
            lsSQL = lsSQL & mlChallanID & "," & mlBudgetID & "," & mdAmountByAuthority & "," & mdGrossAmount & "," & mdAvblForAdjustment & "," & mdAdjustedAmt & "," & mdPreviousAmount & ", N" & clsFunctions.GetQuote(msRemarks, False) & "," & mdAmountBySystem
            lsSQL = lsSQL & " ," & clsFunctions.GetQuote(msChallanFormula, False) & "," & clsFunctions.GetQuote(msChallanFormulaValues, False) & "," & mdArea & "," & mdPaidAmount & "," & mdBaseRate & "," & miIsModify & "," & clsFunctions.GetQuote(msGLCode, False) & "," & clsFunctions.GetQuote(msFundCode, False) & "," & ExemptedAmt & ")" & vbCrLf
            ' Whatever AddData returns for the insert is stored in ID. After a successful call, ID
            ' is the value to use with the row, while the return value is still the challan id.
            ID = clsDataAccessFunctions.AddData(lsSQL, "B_ProposalChallanHeads", "TCDataSource", Nothing)
            CreateChallanBudgetHeads = mlChallanID
        Catch exp As Exception
            ' The error is logged and then thrown again, so the caller sees the failure and no row
            ' id is set.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallanHeads", "CreateBudgetDetails", exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Returns the head rows of one challan, joined to their master heads. Each optional argument
    ''' adds one more AND filter, and the sort is built from SortOrder and Orderby. On any error it
    ''' logs and returns Nothing.
    ''' </summary>
    Public Function GetAllChallanBudgetHeads(ByVal plChallanid As Long, Optional ByVal SortOrder As String = "Description", Optional ByVal Orderby As SortOrder = SortOrder.Ascending, Optional ByVal psType As String = "ALL", Optional ByVal msBudgetHeadId As String = "All", Optional ByVal bAmountByAuthority_Is_Greter_Zero As Boolean = False, Optional ByVal psDeptId As String = "", Optional ByVal psProcessId As String = "", Optional ByVal piOrgID As Int32 = -1) As DataSet
        Dim lobjDataSet As DataSet
        Dim llstParams As New ArrayList
        Dim lsSql As String
        Try
            lsSql = " Select BPC.ID as ID, ChallanID ,BudgetID, BPM.Description as Description, BPM.Iscalculated , BPM.Rate, BPM.InstPercentage, BPM.budgethead as BudgetHead, BPM.BudgetCode as BudgetCode , AmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, PreviousAmount, AmountBySystem, Remarks,"
            lsSql = lsSql & " BPM.DeptId, BPM.ProcessId, BPM.IsDeposit, "
            ' ChildCount counts the master heads whose ParentID points at this head. A value of 0
            ' marks a head with no sub-heads.
            lsSQL = lsSQL & " BPM.BudgetHeadFormula, BPM.Type as TYPE, ChallanFormula, ChallanFormulaValues, BPC.Area, BPC.PaidAmount, BPC.BaseRate, BPC.IsModify,BPC.ExemptedAmt, BPM.PostingKey, BPM.FundKey as FundKey, VendorCode ,  (SELECT COUNT(ID) FROM B_MstBudgetHeads WHERE ParentID = BPM.ID ) AS ChildCount From B_ProposalChallanHeads BPC "
            lsSql = lsSql & " INNER JOIN B_MstBudgetHeads BPM On BPM.ID = BPC.BudgetID"
            ' Starting with 1 = 1 lets every later filter begin with AND, whichever of them are
            ' actually added.
            lsSql = lsSql & " Where 1 = 1 "
            lsSql = lsSql & " AND Challanid = " & plChallanid
            ' An organisation id of 0 or below, the default being -1, means the query applies no
            ' organisation filter.
            If piOrgID > 0 Then
                lsSql = lsSql & " AND BPM.OrgID =" & piOrgID
            End If
            ' psType is wrapped in single quotes inside IN, so one type name works as given. A
            ' list only works if the caller has already put the quote-comma-quote separators
            ' between names.
            If UCase(psType) <> "ALL" Then
                lsSql = lsSql & " AND BPM.Type In ( '" & psType & "' )"
            End If
            ' msBudgetHeadId goes into IN unquoted, so it is expected to be a comma-separated list
            ' of numeric ids, for example "3,7,12". The literal "All" is compared case-sensitively
            ' here.
            If msBudgetHeadId <> "All" Then
                lsSql = lsSql & " AND BPM.ID In ( " & msBudgetHeadId & " )"
            End If

            ' When set, only heads with a positive authority amount are returned. Zero and
            ' negative amounts are both dropped.
            If bAmountByAuthority_Is_Greter_Zero Then
                lsSql = lsSql & " AND BPC.AmountByAuthority > 0 "
            End If

            ' DeptId and ProcessId take raw comma-separated lists. A blank or whitespace-only
            ' string adds no filter.
            If Trim(psDeptId) <> "" Then
                lsSql = lsSql & " AND BPM.DeptId IN (" & psDeptId & ")"
            End If
            If Trim(psProcessId) <> "" Then
                lsSql = lsSql & " AND BPM.ProcessId IN (" & psProcessId & ")"
            End If
            ' Any sort column other than Description gets Description ASC as a tie-breaker. For
            ' example, SortOrder "SortID" with Descending produces "order by SortID DESC ,
            ' Description ASC", while the default produces "order by Description ASC".
            If SortOrder <> "Description" Then
                ' The enum is written out in full because inside this method the name SortOrder
                ' refers to the String parameter, not to the Windows Forms enum type.
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSql = lsSql & " order by " & SortOrder & " ASC" & " , " & "Description ASC"
                Else
                    lsSql = lsSql & " order by " & SortOrder & " DESC" & " , " & "Description ASC"
                End If
            Else
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSql = lsSql & " order by " & SortOrder & " ASC"
                Else
                    lsSql = lsSql & " order by " & SortOrder & " DESC"
                End If

            End If
            lobjDataSet = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource", Nothing)
            GetAllChallanBudgetHeads = lobjDataSet
        Catch exp As Exception
            ' The exception is logged and swallowed, so the function's return value stays Nothing
            ' on failure.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.BP_ChallanBudgetHeads", "B_ProposalChallanHeads", "GetAllChallanBudgetHeads", exp.Message)
        Finally
            If lobjDataSet IsNot Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the head row for one budget head and challan into this object's fields. Callers read
    ''' the result from the properties after the call.
    ''' </summary>
    Public Function GetChallanBudgetHead(ByVal plBudgetID As Long, ByVal plChallanid As Long) As DataSet
        Dim lobjDataSet As DataSet
        Dim lsSql As New StringBuilder
        Dim llstParams As New ArrayList
        Try
            lsSql.Append(" Select ID, ChallanID ,BudgetID,AmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, PreviousAmount, AmountBySystem, Remarks, ChallanFormula, ChallanFormulaValues, Area, PaidAmount, BaseRate, IsModify, GLCode, FundCode,ExemptedAmt ")
            lsSql.Append(" From B_ProposalChallanHeads where 1 = 1 ")
            lsSql.Append(" AND BudgetID = ").Append(plBudgetID)
            lsSql.Append(" AND ChallanId = ").Append(plChallanid)
            lobjDataSet = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource", Nothing)
            ' When no row matches, Ini_BudgetDetails is skipped and every property keeps its
            ' earlier value. When more than one row matches, only the first is loaded.
            If lobjDataSet.Tables(0).Rows.Count > 0 Then
                Ini_BudgetDetails(lobjDataSet.Tables(0).Rows(0))
            End If
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallanHeads", "GetChallanBudgetHead", exp.Message)
        Finally
            If lobjDataSet IsNot Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as GetChallanBudgetHead, with an optional IsFinal filter. The function has no
    ''' declared type, and the result is again read from this object's properties.
    ''' </summary>
    Public Function GetBudgetHeadByChallanId(ByVal plBudgetID As Long, ByVal plChallanid As Long, Optional ByVal IsFinal As Integer = -1)
        Dim lobjDataSet As DataSet
        Dim lsSql As New StringBuilder
        Dim llstParams As New ArrayList
        Try
            lsSql.Append(" Select ID, ChallanID ,BudgetID,AmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, PreviousAmount, AmountBySystem, Remarks, ChallanFormula, ChallanFormulaValues, Area, PaidAmount, BaseRate, IsModify, GLCode, FundCode,ExemptedAmt ")
            lsSql.Append(" From B_ProposalChallanHeads where 1 = 1 ")
            lsSql.Append(" AND BudgetID = ").Append(plBudgetID)
            lsSql.Append(" AND ChallanId = ").Append(plChallanid)
            ' -1 is the sentinel for no IsFinal filter. Any other value, including 0, is matched
            ' exactly.
            If IsFinal <> -1 Then
                lsSql.Append(" AND IsFinal = ").Append(IsFinal)
            End If

            lobjDataSet = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource", Nothing)
            If lobjDataSet.Tables(0).Rows.Count > 0 Then
                Ini_BudgetDetails(lobjDataSet.Tables(0).Rows(0))
            End If
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallanHeads", "GetChallanBudgetHead", exp.Message)
        Finally
            If lobjDataSet IsNot Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes head rows of a challan and recomputes the challan's totals in one transaction. By
    ''' default only rows with a zero authority amount are removed, and any failure is rolled back
    ''' and thrown again.
    ''' </summary>
    Public Function RemoveBudgetHeadsFromChallan(ByVal plChallanid As Long, Optional ByVal peBudgetHeadValue As enHeadValue = enHeadValue.EqualToZero)
        Dim lsSql As String
        Dim lblnTrans As Boolean
        Try
            ' The flag returned by BeginTrans is passed back to CommitTrans or RollBackTrans, and
            ' their results are stored in the same variable.
            lblnTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            lsSql = " Delete from B_ProposalChallanHeads where ChallanID = " & plChallanid
            ' With enHeadValue.All no extra condition is added, so every head row of the challan
            ' is deleted.
            If peBudgetHeadValue = enHeadValue.EqualToZero Then
                lsSql = lsSql & " AND AmountByAuthority = 0"
            End If

            clsDataAccessFunctions.DeleteData(lsSql, "TCDataSource", Nothing)

            ' Both totals are summed from the head rows that remain after the delete, and ISNULL
            ' turns an empty sum into 0. For example, authority amounts 100, 0 and 50 under
            ' EqualToZero lose the 0 row, giving TotalAmountByAuthority = 150. Deleting all rows
            ' gives 0, not NULL.
            lsSql = " Update B_ProposalChallans " _
                      & " SET TotalAmountBySystem  = (Select Isnull(Sum(AmountBySystem),0) as AmountBySystem From B_ProposalChallanHeads where ChallanID=" & plChallanid & "), " _
                      & " TotalAmountByAuthority =(Select Isnull(Sum(AmountByAuthority),0) as AmountByAuthority From B_ProposalChallanHeads where ChallanID=" & plChallanid & ") " _
                      & " Where ChallanID=" & plChallanid
            clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)
            lblnTrans = clsDataAccessFunctions.CommitTrans(lblnTrans)
        Catch exp As Exception
            lblnTrans = clsDataAccessFunctions.RollBackTrans(lblnTrans)
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.BP_ChallanBudgetHeads", "BP_ChallanBudgetHeads", "RemoveBudgetHeadsFromChallan", exp.Message)
            ' A bare Throw rethrows the caught exception after the rollback and logging, keeping
            ' its original stack trace.
            Throw
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Overload that deletes the row of one budget head from the challan and then recomputes the
    ''' challan totals, in the same transaction pattern as the overload above.
    ''' </summary>
    Public Function RemoveBudgetHeadsFromChallan(ByVal plChallanid As Long, ByVal plBudgetHeadId As Long)
        Dim lsSql As String
        Dim lblnTrans As Boolean
        Try
            lblnTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            lsSql = " Delete from B_ProposalChallanHeads where ChallanID = " & plChallanid
            lsSql = lsSql & " AND BudgetId = " & plBudgetHeadId
            clsDataAccessFunctions.DeleteData(lsSql, "TCDataSource", Nothing)

            lsSql = " Update B_ProposalChallans " _
                      & " SET TotalAmountBySystem  = (Select Isnull(Sum(AmountBySystem),0) as AmountBySystem From B_ProposalChallanHeads where ChallanID=" & plChallanid & "), " _
                      & " TotalAmountByAuthority =(Select Isnull(Sum(AmountByAuthority),0) as AmountByAuthority From B_ProposalChallanHeads where ChallanID=" & plChallanid & ") " _
                      & " Where ChallanID=" & plChallanid
            clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)
            lblnTrans = clsDataAccessFunctions.CommitTrans(lblnTrans)
        Catch exp As Exception
            lblnTrans = clsDataAccessFunctions.RollBackTrans(lblnTrans)
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.BP_ChallanBudgetHeads", "BP_ChallanBudgetHeads", "RemoveBudgetHeadsFromChallan", exp.Message)
            Throw
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes one budget head's row from a challan. Unlike RemoveBudgetHeadsFromChallan, it leaves
    ''' the totals on B_ProposalChallans unchanged. A failure is rolled back and logged, but not
    ''' thrown to the caller.
    ''' </summary>
    Public Function DeleteBudgetHeads(ByVal plChallanid As Long, ByVal plBudgetHeadId As Long)
        Dim lsSql As String
        Dim lblnTrans As Boolean
        Try
            lblnTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            lsSql = " Delete from B_ProposalChallanHeads where ChallanID = " & plChallanid
            lsSql = lsSql & " AND BudgetId = " & plBudgetHeadId
            clsDataAccessFunctions.DeleteData(lsSql, "TCDataSource", Nothing)
            lblnTrans = clsDataAccessFunctions.CommitTrans(lblnTrans)
        Catch exp As Exception
            lblnTrans = clsDataAccessFunctions.RollBackTrans(lblnTrans)
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.BP_ChallanBudgetHeads", "B_ProposalChallanHeads", "deleteBudgetHeads", exp.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies one query row into the properties. The row must contain every column named here,
    ''' since a missing column raises an error. A DBNull in a numeric or text column fails the
    ''' implicit conversion to the property's type.
    ''' </summary>
    Friend Sub Ini_BudgetDetails(ByVal pyDataRow As DataRow)
        ID = pyDataRow("Id")
        ChallanID = pyDataRow("ChallanId")
        BudgetID = pyDataRow("BudgetID")
        AmountByAuthority = pyDataRow("AmountByAuthority")
        GrossAmount = pyDataRow("GrossAmount")
        AvblForAdjustment = pyDataRow("AvblForAdjustment")
        AdjustedAmt = pyDataRow("AdjustedAmt")
        PreviousAmount = pyDataRow("PreviousAmount")
        Remarks = pyDataRow("Remarks")
        AmountBySystem = pyDataRow("AmountBySystem")
        ChallanFormulaValues = pyDataRow("ChallanFormulaValues")
        ChallanFormula = pyDataRow("ChallanFormula")
        Area = pyDataRow("Area")
        PaidAmount = pyDataRow("PaidAmount")
        BaseRate = pyDataRow("BaseRate")
        IsModify = pyDataRow("IsModify")
        GLCode = pyDataRow("GLCode")
        FundCode = pyDataRow("FundCode")
        ExemptedAmt = pyDataRow("ExemptedAmt")
    End Sub

    ''' <summary>
    ''' Writes every editable field back to the existing row. ChallanID and BudgetID are not changed
    ''' because they are the key of the UPDATE. Errors are logged and thrown again.
    ''' </summary>
    Public Function updateChallanBudgetHeads()
        Dim lsSQL As String
        Try
            lsSQL = "UPDATE B_ProposalChallanHeads SET "
            lsSQL = lsSQL & " AmountByAuthority =  " & mdAmountByAuthority & "," & vbCrLf & " GrossAmount =  " & mdGrossAmount & "," & vbCrLf & " AvblForAdjustment =  " & mdAvblForAdjustment & "," & vbCrLf & " AdjustedAmt =  " & mdAdjustedAmt & "," & vbCrLf & " PreviousAmount =  " & mdPreviousAmount & "," & vbCrLf & " Remarks = " & clsFunctions.GetQuote(msRemarks, False) & "," & vbCrLf & " AmountBySystem = " & mdAmountBySystem & "," & vbCrLf & " ChallanFormula = " & clsFunctions.GetQuote(msChallanFormula, False) & "," & vbCrLf & " Area = " & mdArea & "," & vbCrLf & " PaidAmount = " & mdPaidAmount & "," & vbCrLf & " BaseRate = " & mdBaseRate & "," & vbCrLf & " GLCode = " & clsFunctions.GetQuote(msGLCode, False) & "," & vbCrLf & " FundCode = " & clsFunctions.GetQuote(msFundCode, False) & "," & vbCrLf & " IsModify = " & miIsModify & "," & vbCrLf & " ExemptedAmt= " & ExemptedAmt & "," & vbCrLf & " ChallanFormulaValues = " & clsFunctions.GetQuote(msChallanFormulaValues, False)
            ' Rows are found by the ChallanID and BudgetID pair rather than by ID, so these two
            ' properties must be set before the call. If no row has that pair, the statement
            ' changes nothing.
            lsSQL = lsSQL & " WHERE BudgetID = " & BudgetID & " AND ChallanID = " & ChallanID
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.BP_ChallanBudgetHeads", "B_ProposalChallanHeads", "updateChallanBudgetHeads", exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Returns a DataTable listing the master heads with this challan's amounts, reduced to
    ''' top-level heads that have a sub-head directly after them, top-level heads with an amount,
    ''' and sub-heads with an amount. On error it logs and returns Nothing.
    ''' </summary>
    Public Function GetBudgetAmountWithParent(ByVal plChallanID As Long) As DataTable
        Dim lsSQL As String
        Dim lobjDataTable As New DataTable
        Dim lobjResDataTable As New DataTable
        Dim lobjIDColumn, lobjBudgetHeadColumn, lobjBudgetCodeColumn, lobjBudgetTypeColumn, lobjDescriptionColumn, _
                lobjParentIDColumn, lobjIsCalculatedColumn, lobjSortIDColumn, lobjChildCountColumn, lobjAmountBySystemColumn, _
                lobjAmountByAuthorityColumn, lobjPreviousAmountColumn, lobjPaidAmountColumn, lobjExemptedAmtColumn As DataColumn
        Dim lobjDataRow, lobjParentDataRow, lobjChildDataRow As DataRow
        Dim liCount As Integer
        ' The result table is built by hand with fixed column types, so it keeps this shape even
        ' when the query returns no rows.
        lobjIDColumn = New DataColumn("ID", GetType(System.Int32))
        lobjBudgetHeadColumn = New DataColumn("BudgetHead", GetType(System.String))
        lobjBudgetCodeColumn = New DataColumn("BudgetCode", GetType(System.Int32))
        lobjBudgetTypeColumn = New DataColumn("Type", GetType(System.String))
        lobjDescriptionColumn = New DataColumn("Description", GetType(System.String))
        lobjParentIDColumn = New DataColumn("ParentID", GetType(System.Int32))
        lobjIsCalculatedColumn = New DataColumn("IsCalculated", GetType(System.Int16))
        lobjSortIDColumn = New DataColumn("SortID", GetType(System.Int16))
        lobjChildCountColumn = New DataColumn("ChildCount", GetType(System.Int16))
        lobjAmountBySystemColumn = New DataColumn("AmountBySystem", GetType(System.Double))
        lobjAmountByAuthorityColumn = New DataColumn("AmountByAuthority", GetType(System.Double))
        lobjPreviousAmountColumn = New DataColumn("PreviousAmount", GetType(System.Double))
        lobjPaidAmountColumn = New DataColumn("PaidAmount", GetType(System.Double))
        lobjExemptedAmtColumn = New DataColumn("ExemptedAmt", GetType(System.Double))

        lobjResDataTable.Columns.Add(lobjIDColumn)
        lobjResDataTable.Columns.Add(lobjBudgetHeadColumn)
        lobjResDataTable.Columns.Add(lobjBudgetCodeColumn)
        lobjResDataTable.Columns.Add(lobjBudgetTypeColumn)
        lobjResDataTable.Columns.Add(lobjDescriptionColumn)
        lobjResDataTable.Columns.Add(lobjParentIDColumn)
        lobjResDataTable.Columns.Add(lobjIsCalculatedColumn)
        lobjResDataTable.Columns.Add(lobjSortIDColumn)
        lobjResDataTable.Columns.Add(lobjChildCountColumn)
        lobjResDataTable.Columns.Add(lobjAmountBySystemColumn)
        lobjResDataTable.Columns.Add(lobjAmountByAuthorityColumn)
        lobjResDataTable.Columns.Add(lobjPreviousAmountColumn)
        lobjResDataTable.Columns.Add(lobjPaidAmountColumn)
        lobjResDataTable.Columns.Add(lobjExemptedAmtColumn)

        Try
            ' Each correlated subquery reads one amount of this challan's row for the head. ISNULL
            ' gives 0 when the challan has no row for that head. The subqueries assume at most one
            ' row per challan and head.
            lsSQL = "  SELECT   ID, BudgetHead, BudgetCode, Type, Description, ParentID, IsCalculated, SortID , " & _
                    " (SELECT COUNT(ID) FROM B_MstBudgetHeads WHERE ParentID = A.ID ) AS ChildCount ," & _
                    " isnull((Select AmountBySystem from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0) as AmountBySystem, " & _
                    "   isnull((Select AmountByAuthority from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0) as AmountByAuthority, " & _
                    " isnull((Select PaidAmount from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0) as PaidAmount, " & _
                    " isnull((Select PreviousAmount from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0) as PreviousAmount, " & _
                    "isnull((Select ExemptedAmt from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0) as ExemptedAmt"

            ' Every master head is read with no organisation filter. Ordering by SortID matters,
            ' because the loop below decides about a parent by looking only at the row right after
            ' it.
            lsSQL = lsSQL & " FROM B_MstBudgetHeads A WHERE  1=1"
            lsSQL = lsSQL & " order by  SortID  ASC "

            lobjDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If lobjDataTable.Rows.Count <> 0 Then
                For liCount = 0 To lobjDataTable.Rows.Count - 1
                    ' A row is considered if it is top-level (ParentID 0) with sub-heads or a
                    ' positive AmountBySystem + AmountByAuthority, or if it is a sub-head with a
                    ' positive sum. All other rows are skipped.
                    If (lobjDataTable.Rows(liCount)("ParentID") = 0 And (lobjDataTable.Rows(liCount)("ChildCount") > 0 Or (lobjDataTable.Rows(liCount)("AmountBySystem") + lobjDataTable.Rows(liCount)("AmountByAuthority")) > 0)) Or (((lobjDataTable.Rows(liCount)("AmountBySystem") + lobjDataTable.Rows(liCount)("AmountByAuthority")) > 0) And (lobjDataTable.Rows(liCount)("ParentID") <> 0)) Then
                        ' Top-level heads that have sub-heads are not judged by their own amount
                        ' but by their position in the sorted list.
                        If (lobjDataTable.Rows(liCount)("ParentID") = 0 And lobjDataTable.Rows(liCount)("ChildCount") > 0) Then
                            ' The parent is kept only if the next row in SortID order is one of
                            ' its sub-heads, whatever that sub-head's amount. For example, rows
                            ' A(ID 1, parent 0), B(ID 5, parent 1, sum 100), C(ID 6, parent 1, sum
                            ' 0) keep A and B and drop C. A is kept even if B's sum is 0.
                            If liCount + 1 < lobjDataTable.Rows.Count AndAlso (lobjDataTable.Rows(liCount + 1)("ParentID") = lobjDataTable.Rows(liCount)("ID")) Then
                                lobjDataRow = lobjResDataTable.NewRow()
                                lobjDataRow("ID") = lobjDataTable.Rows(liCount)("ID")
                                lobjDataRow("BudgetHead") = lobjDataTable.Rows(liCount)("BudgetHead")
                                lobjDataRow("BudgetCode") = lobjDataTable.Rows(liCount)("BudgetCode")
                                lobjDataRow("Type") = lobjDataTable.Rows(liCount)("Type")
                                lobjDataRow("Description") = lobjDataTable.Rows(liCount)("Description")
                                lobjDataRow("ParentID") = lobjDataTable.Rows(liCount)("ParentID")
                                lobjDataRow("IsCalculated") = lobjDataTable.Rows(liCount)("IsCalculated")
                                lobjDataRow("SortID") = lobjDataTable.Rows(liCount)("SortID")
                                lobjDataRow("ChildCount") = lobjDataTable.Rows(liCount)("ChildCount")
                                lobjDataRow("AmountBySystem") = lobjDataTable.Rows(liCount)("AmountBySystem")
                                lobjDataRow("AmountByAuthority") = lobjDataTable.Rows(liCount)("AmountByAuthority")
                                lobjDataRow("PreviousAmount") = lobjDataTable.Rows(liCount)("PreviousAmount")
                                lobjDataRow("PaidAmount") = lobjDataTable.Rows(liCount)("PaidAmount")
                                lobjDataRow("ExemptedAmt") = lobjDataTable.Rows(liCount)("ExemptedAmt")
                                lobjResDataTable.Rows.Add(lobjDataRow)
                            End If
                        Else
                            ' A top-level head without sub-heads is added when its system plus
                            ' authority amount is above 0. The outer condition already requires
                            ' that for this case.
                            If (lobjDataTable.Rows(liCount)("ParentID") = 0 And lobjDataTable.Rows(liCount)("ChildCount") = 0) Then
                                If (lobjDataTable.Rows(liCount)("AmountBySystem") + lobjDataTable.Rows(liCount)("AmountByAuthority")) > 0 Then
                                    lobjChildDataRow = lobjResDataTable.NewRow()
                                    lobjChildDataRow("ID") = lobjDataTable.Rows(liCount)("ID")
                                    lobjChildDataRow("BudgetHead") = lobjDataTable.Rows(liCount)("BudgetHead")
                                    lobjChildDataRow("BudgetCode") = lobjDataTable.Rows(liCount)("BudgetCode")
                                    lobjChildDataRow("Type") = lobjDataTable.Rows(liCount)("Type")
                                    lobjChildDataRow("Description") = lobjDataTable.Rows(liCount)("Description")
                                    lobjChildDataRow("ParentID") = lobjDataTable.Rows(liCount)("ParentID")
                                    lobjChildDataRow("IsCalculated") = lobjDataTable.Rows(liCount)("IsCalculated")
                                    lobjChildDataRow("SortID") = lobjDataTable.Rows(liCount)("SortID")
                                    lobjChildDataRow("ChildCount") = lobjDataTable.Rows(liCount)("ChildCount")
                                    lobjChildDataRow("AmountBySystem") = lobjDataTable.Rows(liCount)("AmountBySystem")
                                    lobjChildDataRow("AmountByAuthority") = lobjDataTable.Rows(liCount)("AmountByAuthority")
                                    lobjChildDataRow("PreviousAmount") = lobjDataTable.Rows(liCount)("PreviousAmount")
                                    lobjChildDataRow("PaidAmount") = lobjDataTable.Rows(liCount)("PaidAmount")
                                    lobjChildDataRow("ExemptedAmt") = lobjDataTable.Rows(liCount)("ExemptedAmt")
                                    lobjResDataTable.Rows.Add(lobjChildDataRow)
                                End If
                            Else
                                ' This branch receives sub-heads (ParentID not 0) whose amounts
                                ' passed the outer test, and copies them unchanged.
                                lobjParentDataRow = lobjResDataTable.NewRow()
                                lobjParentDataRow("ID") = lobjDataTable.Rows(liCount)("ID")
                                lobjParentDataRow("BudgetHead") = lobjDataTable.Rows(liCount)("BudgetHead")
                                lobjParentDataRow("BudgetCode") = lobjDataTable.Rows(liCount)("BudgetCode")
                                lobjParentDataRow("Type") = lobjDataTable.Rows(liCount)("Type")
                                lobjParentDataRow("Description") = lobjDataTable.Rows(liCount)("Description")
                                lobjParentDataRow("ParentID") = lobjDataTable.Rows(liCount)("ParentID")
                                lobjParentDataRow("IsCalculated") = lobjDataTable.Rows(liCount)("IsCalculated")
                                lobjParentDataRow("SortID") = lobjDataTable.Rows(liCount)("SortID")
                                lobjParentDataRow("ChildCount") = lobjDataTable.Rows(liCount)("ChildCount")
                                lobjParentDataRow("AmountBySystem") = lobjDataTable.Rows(liCount)("AmountBySystem")
                                lobjParentDataRow("AmountByAuthority") = lobjDataTable.Rows(liCount)("AmountByAuthority")
                                lobjParentDataRow("PreviousAmount") = lobjDataTable.Rows(liCount)("PreviousAmount")
                                lobjParentDataRow("PaidAmount") = lobjDataTable.Rows(liCount)("PaidAmount")
                                lobjParentDataRow("ExemptedAmt") = lobjDataTable.Rows(liCount)("ExemptedAmt")
                                lobjResDataTable.Rows.Add(lobjParentDataRow)
                            End If
                        End If
                    End If
                Next
            End If
            ' Only the intermediate query table is disposed in Finally. The result table built
            ' above is the one handed to the caller.
            GetBudgetAmountWithParent = lobjResDataTable
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallanHeads", "GetBudgetAmountWithParent", exp.Message)
        Finally
            If lobjDataTable IsNot Nothing Then lobjDataTable.Dispose()
            lobjDataTable = Nothing
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists master heads, optionally filtered, with this challan's amounts, remarks, area and
    ''' codes attached per head. With the default plChallanID of -1 no challan row matches, so
    ''' numbers come back as 0 and text as a single space. On error it logs and returns Nothing.
    ''' </summary>
    Public Function GetChallanByBudgetId(Optional ByVal plID As String = "ALL", Optional ByVal psBudgetHead As String = "ALL", Optional ByVal plBudgetCode As Long = -1, Optional ByVal psType As String = "ALL", Optional ByVal psDescription As String = "ALL", Optional ByVal plParentID As Long = -1, Optional ByVal SortOrder As String = " SortID ", Optional ByVal plChallanID As Long = -1, Optional ByVal Orderby As SortOrder = SortOrder.Ascending, Optional ByVal BlnAmtOrPrevAmt As Boolean = False, Optional ByVal BlnAmtOrPrevAmtOrAmtBySys As Boolean = False, Optional ByVal BlnChallanAmoutWithzero As Boolean = False, Optional ByVal psDeptId As String = "", Optional ByVal psProcessId As String = "", Optional ByVal piOrgID As Int32 = -1) As DataSet
        Dim lobjDataSet As DataSet
        Dim lsSql As String
        Try
            ' ChallanHeadsID returns the head row's own ID, so callers can tell which master heads
            ' already have a row on the challan.
            lsSql = "  SELECT   ID, BudgetHead, BudgetCode, Type, Description, ParentID, IsCalculated, SortID ,Rate , BudgetHeadFormula, DeptId, ProcessId, " & _
                " (SELECT COUNT(ID) FROM B_MstBudgetHeads WHERE ParentID = A.ID ) AS ChildCount ," & _
                " isnull((Select AmountBySystem from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0) as AmountBySystem, " & _
                " isnull((Select AmountByAuthority from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0) as AmountByAuthority, " & _
                " isnull((Select PreviousAmount from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0) as PreviousAmount, " & _
                " isnull((Select PaidAmount from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0) as PaidAmount, " & _
                " isnull((Select ExemptedAmt from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0) as ExemptedAmt, " & _
                " isnull((Select Remarks from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),' ') as Remarks , " & _
                " isnull((Select BD.Area from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID  AND BD.ChallanId = " & plChallanID & "),' ') as Area , " & _
                " isnull((Select BD.GLCode from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID  AND BD.ChallanId = " & plChallanID & "),' ') as GLCOde , " & _
                " isnull((Select BD.FundCode from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID  AND BD.ChallanId = " & plChallanID & "),' ') as FundCode , " & _
                " isnull((Select BD.ID from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID  AND BD.ChallanId = " & plChallanID & "),' ') as ChallanHeadsID "
            lsSql = lsSql & " FROM B_MstBudgetHeads A WHERE  1=1 "
            If piOrgID > 0 Then
                lsSql = lsSql & " AND A.OrgID = " & piOrgID
            End If
            ' plID is placed into IN unquoted and must be a comma-separated list of numeric ids.
            ' Its "ALL" check is case-sensitive, unlike the checks that use UCase.
            If plID <> "ALL" Then
                lsSQL = lsSQL & " AND A.ID in (" & plID & ")"
            End If
            If UCase(psBudgetHead) <> "ALL" Then
                ' Single quotes in the value are doubled before it is quoted, so a name such as
                ' O'Neil compares correctly as a literal.
                lsSql = lsSql & " AND A.BudgetHead = '" & Replace(psBudgetHead, "'", "''") & "' "
            End If
            If plBudgetCode <> -1 Then
                lsSql = lsSql & " AND A.BudgetCode = " & plBudgetCode
            End If
            If Trim(psDeptId) <> "" Then
                lsSql = lsSql & " AND A.DeptId IN (" & psDeptId & ")"
            End If
            If Trim(psProcessId) <> "" Then
                lsSql = lsSql & " AND A.ProcessId IN (" & psProcessId & ")"
            End If
            If UCase(psType) <> "ALL" Then
                ' A psType containing a comma is rewritten by GetComma before it goes into IN. A
                ' single type is compared with = after doubling its quotes.
                If InStr(1, psType, ",") > 0 Then
                    psType = GetComma(psType)
                    lsSql = lsSql & " AND A.Type in(" & psType & ")"
                Else
                    lsSql = lsSql & " AND A.Type =  '" & Replace(psType, "'", "''") & "'"
                End If
            End If
            If UCase(psDescription) <> "ALL" Then
                lsSql = lsSql & " AND A.Description = '" & Replace(psDescription, "'", "''") & "' "
            End If
            If plParentID <> -1 Then
                lsSql = lsSql & " AND A.ParentID = " & plParentID
            End If
            ' The default " SortID " trims to a non-empty string and is used as given. Only a
            ' blank SortOrder falls back to ordering by ID.
            If Len(Trim(SortOrder)) > 0 Then
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSql = lsSql & " order by " & SortOrder & " ASC "
                Else
                    lsSql = lsSql & " order by " & SortOrder & " DESC "
                End If
            Else
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSql = lsSql & " order by ID ASC"
                Else
                    lsSql = lsSql & " order by ID DESC"
                End If
            End If

            lobjDataSet = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)

            GetChallanByBudgetId = lobjDataSet
        Catch exp As Exception
            ' The exception is logged and not rethrown, so callers receive Nothing on failure.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABudgetChallanDetails", "GetBudgetMaster", exp.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sums the authority amounts of one budget head over all challans of a proposal whose
    ''' PaymentStatus is in psPaymentStatus. That argument is a raw comma-separated list, for
    ''' example "1,2". Errors are logged and thrown again.
    ''' </summary>
    Public Function GetTotalBudgetHeadAmt(ByVal piProposalId As Integer, ByVal piBudgetHeadId As Integer, ByVal psPaymentStatus As String) As Double
        Dim lsSQL As String
        Dim lobjDataSet As DataSet
        Dim ldbTotalAmount As Double
        Try
            ldbTotalAmount = 0
            ' An aggregate with no GROUP BY returns exactly one row even when nothing matches.
            ' ISNULL then makes that row 0, so the Else branch below is not reached for an empty
            ' match.
            lsSQL = "Select  Isnull(SUM(AmountByAuthority),0) as TotalAmount From B_ProposalChallanHeads " & _
                     "Where BudgetID=" & piBudgetHeadId & _
                     "  And ChallanId IN (Select ChallanID From B_ProposalChallans Where ProposalID=" & piProposalId & " And PaymentStatus IN (" & psPaymentStatus & "))"
            lobjDataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lobjDataSet.Tables(0).Rows.Count > 0 Then
                ldbTotalAmount = lobjDataSet.Tables(0).Rows(0)("TotalAmount")
            Else
                ldbTotalAmount = 0
            End If
            GetTotalBudgetHeadAmt = ldbTotalAmount
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_ProposalChallanHeads", "GetTotalBudgetHeadAmt", exp.Message)
            Throw
        Finally
            lsSQL = Nothing
            lobjDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same selection as GetTotalBudgetHeadAmt, but sums PaidAmount instead of the authority
    ''' amount.
    ''' </summary>
    Public Function GetTotalBudgetHeadPaidAmt(ByVal piProposalId As Integer, ByVal piBudgetHeadId As Integer, ByVal psPaymentStatus As String) As Double
        Dim lsSQL As String
        Dim lobjDataSet As DataSet
        Dim ldbTotalAmount As Double
        Try
            ldbTotalAmount = 0
            lsSQL = "Select  Isnull(SUM(PaidAmount),0) as PaidAmount From B_ProposalChallanHeads " & _
                     "Where BudgetID=" & piBudgetHeadId & _
                     "  And ChallanId IN (Select ChallanID From B_ProposalChallans Where ProposalID=" & piProposalId & " And PaymentStatus IN (" & psPaymentStatus & "))"
            lobjDataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lobjDataSet.Tables(0).Rows.Count > 0 Then
                ldbTotalAmount = lobjDataSet.Tables(0).Rows(0)("PaidAmount")
            Else
                ldbTotalAmount = 0
            End If
            GetTotalBudgetHeadPaidAmt = ldbTotalAmount
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_ProposalChallanHeads", "GetTotalBudgetHeadPaidAmt", exp.Message)
            Throw
        Finally
            lsSQL = Nothing
            lobjDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the challan's head rows together with the master rows of their parents, the parents
    ''' carrying zero amounts, ordered by SortId so each parent can be placed among its sub-heads.
    ''' On error it logs and returns Nothing.
    ''' </summary>
    Public Function GetHeadsWithParent(ByVal plChallanid As Long) As DataSet
        Dim lobjDataSet As DataSet
        Dim lsSql As New StringBuilder
        Try
            lsSql.Append(" Select B.Id, B.ParentId, B.Description, B.BudgetHead, B.DeptId,B.Rate,")
            lsSql.Append(" CH.AmountByAuthority,CH.GrossAmount,CH.AvblForAdjustment,CH.AdjustedAmt, CH.AmountBySystem, CH.Area , B.SortId,CH.ExemptedAmt ")

            lsSql.Append(" From B_MstBudgetHeads B ")
            lsSql.Append(" Inner Join B_ProposalChallanHeads CH On CH.BUDGETID=B.ID ")

            lsSql.Append(" Where CH.ChallanId=").Append(plChallanid)
            ' UNION drops only fully identical rows. A parent that also has its own row on the
            ' challan appears twice, once with its amounts and once with zeros.
            lsSql.Append(" UNION ")

            lsSql.Append(" Select B1.Id, B1.ParentId, B1.Description, B1.BudgetHead, B1.DeptId,B1.Rate,")
            lsSql.Append(" 0 as AmountByAuthority,0 as GrossAmount,0 as AvblForAdjustment,0 as AdjustedAmt,")
            lsSql.Append(" 0 as AmountBySystem, 0 as Area , B1.SortId,0 as ExemptedAmt ")

            ' Parents are found through the ParentId of each head on the challan. A ParentId that
            ' matches no master Id contributes no row.
            lsSql.Append(" From B_MstBudgetHeads B1 Where Id IN (Select  ParentId From B_MstBudgetHeads ")
            lsSql.Append(" Where Id IN ( Select BudgetId From B_ProposalChallanHeads Where ChallanId=").Append(plChallanid).Append(" )) Order BY SortId ASC ")

            lobjDataSet = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource", Nothing)
            GetHeadsWithParent = lobjDataSet
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallanHeads", "GetHeadsWithParent", exp.Message)
        Finally
            If lobjDataSet IsNot Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the challan's head rows with posting and fund details, the proposal's location
    ''' number and the department name, ordered by SortId.
    ''' </summary>
    Public Function GetHeadsAllDetails(ByVal plChallanid As Long) As DataSet
        Dim lobjDataSet As DataSet
        Dim lsSql As New StringBuilder
        Try
            lsSql.Append(" Select B.Id, B.ParentId, B.Description, B.BudgetHead, B.DeptId,B.Rate,")
            lsSql.Append(" CH.AmountByAuthority,CH.GrossAmount,CH.AvblForAdjustment,CH.ExemptedAmt,CH.AdjustedAmt, CH.AmountBySystem, CH.Area , B.SortId, ")
            ' FundCenter is the location's LOCNUMBER followed by the head's BudgetCode, joined
            ' with the || operator.
            lsSql.Append(" B.PostingKey, RL.LOCNUMBER || B.BudgetCode as FundCenter, B.ALTTEXT as FunctionalArea, B.BudgetCode, B.FundKey, D.DeptName, ")
            lsSql.Append(" CH.GLCode, CH.FundCode From B_MstBudgetHeads B ")
            lsSql.Append(" Inner Join B_ProposalChallanHeads CH On CH.BUDGETID=B.ID ")
            ' The joins to challan, proposal and location are inner joins, so a challan lacking
            ' any of those rows returns no heads at all. Department is an outer join, so a head
            ' without a department still appears with a null DeptName.
            lsSql.Append(" Inner Join B_ProposalChallans C On C.ChallanId=CH.ChallanId ")
            lsSql.Append(" Inner Join ELLANO_TemplateProposals BP On BP.ProposalId=C.ProposalId  ")
            lsSql.Append(" Inner Join Record$Location RL On RL.LocationId=BP.AreaCode ")
            lsSql.Append(" Left Outer Join Department D On D.DeptId=B.DeptId ")
            lsSql.Append(" Where CH.ChallanId=").Append(plChallanid).Append(" Order BY SortId ASC ")

            lobjDataSet = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource", Nothing)
            GetHeadsAllDetails = lobjDataSet
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallanHeads", "GetHeadsWithParent", exp.Message)
        Finally
            If lobjDataSet IsNot Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct budget head ids that appear on a proposal's challans whose
    ''' PaymentStatus is not 1, optionally limited to a raw comma-separated list of challan ids.
    ''' </summary>
    Public Function GetUnpaidChallanBudgetHead(ByVal pProposalID As Long, Optional ByVal plChallanid As String = "") As DataSet
        Dim lobjDataSet As DataSet
        Dim lsSql As String
        Try


            ' DISTINCT collapses a head that occurs on several qualifying challans into one row
            ' per proposal and head.
            lsSql = "Select Distinct PC.ProposalID, PCH.BudgetID from	B_ProposalChallans  PC Inner Join B_ProposalChallanHeads PCH on PCH.ChallanID = PC.ChallanID Where PaymentStatus<>1"
            lsSql = lsSql & " AND PC.ProposalID  = " & pProposalID
            If Trim(plChallanid) <> "" Then
                lsSql = lsSql & " AND PC.ChallanID IN (" & plChallanid & ")"
            End If
            lsSql = lsSql & " order by PCH.BudgetID ASC"
            lobjDataSet = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource", Nothing)
            GetUnpaidChallanBudgetHead = lobjDataSet
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.BP_ChallanBudgetHeads", "B_ProposalChallanHeads", "GetUnpaidChallanBudgetHead", exp.Message)
        Finally
            If lobjDataSet IsNot Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns each budget head of a proposal with its authority amounts summed over the selected
    ''' challans, optionally filtered by payment status list and DeptType. On error it logs and
    ''' returns Nothing.
    ''' </summary>
    Public Function GetPaidHeadsWithAmount(ByVal pProposalID As Long, Optional ByVal psPaymentStatus As String = "", Optional ByVal SortOrder As String = " SortID ", Optional ByVal Orderby As SortOrder = SortOrder.Ascending, Optional ByVal psDeptType As String = "") As DataSet
        Dim lobjDataSet As DataSet
        Dim lsSql As String
        Try
            ' Rows with an authority amount of exactly 0 are excluded before grouping, and
            ' negative amounts are still counted.
            lsSql = "Select B.Id, B.Description,B.SortId, Sum(H.AmountByAuthority) as Amount " & _
                    " From B_ProposalChallans C " & _
                    " Inner Join B_ProposalChallanHeads H On C.ChallanId=H.ChallanID " & _
                    " Inner Join B_MstBudgetHeads B On B.ID=H.BudgetID" & _
                    " Where 1=1 And H.AmountByAuthority <> 0 "
            lsSql = lsSql & " AND C.ProposalID  = " & pProposalID
            If Trim(psPaymentStatus) <> "" Then
                lsSql = lsSql & " AND C.PaymentStatus IN (" & psPaymentStatus & ")"
            End If
            If Trim(psDeptType) <> "" Then
                If InStr(1, psDeptType, ",") > 0 Then
                    ' A DeptType containing a comma is rewritten by GetComma for IN. A single
                    ' value is quote-escaped and compared with =.
                    psDeptType = GetComma(psDeptType)
                    lsSql = lsSql & " AND C.DeptType IN (" & psDeptType & ")"
                Else
                    lsSql = lsSql & " AND C.DeptType ='" & Replace(psDeptType, "'", "''") & "'"
                End If
            End If
            lsSql = lsSql & " Group By B.ID, B.Description, B.SortId "
            ' HAVING keeps only heads whose summed amount is positive. For example, entries of
            ' +100 and -100 on the same head sum to 0, and the head is left out.
            lsSql = lsSql + " HAVING(SUM(H.AmountByAuthority) > 0)"
            If Len(Trim(SortOrder)) > 0 Then
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSql = lsSql & " order by " & SortOrder & " ASC "
                Else
                    lsSql = lsSql & " order by " & SortOrder & " DESC "
                End If
            Else
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSql = lsSql & " order by ID ASC"
                Else
                    lsSql = lsSql & " order by ID DESC"
                End If
            End If
            lobjDataSet = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource", Nothing)
            GetPaidHeadsWithAmount = lobjDataSet
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.BP_ChallanBudgetHeads", "B_ProposalChallanHeads", "GetPaidHeadsWithAmount", exp.Message)
        Finally
            If lobjDataSet IsNot Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every master head of an organisation, each with this challan's row values where the
    ''' row exists and defaults otherwise.
    ''' </summary>
    Public Function GetAllBudgetHeadByChallanId(ByVal piChallanId As Long, ByVal piOrgId As Integer) As DataSet
        Dim lsSQL As StringBuilder
        Try
            lsSQL = New StringBuilder

            lsSQL.Append("SELECT	ISNULL(PCH.ID, 0) AS 'ID', BH.ID AS 'BudgetID', BH.Description AS 'Description', ")
            ' An ID of 0 marks a head with no row on the challan yet. ChallanID is filled with the
            ' requested id even then, so every row is ready to be saved against this challan.
            lsSQL.Append("		ISNULL(PCH.ChallanID, " & piChallanId & ") AS 'ChallanID', ISNULL(PCH.Remarks, '') AS 'Remarks', ")
            lsSQL.Append("		ISNULL(PCH.AmountBySystem, 0) AS 'AmountBySystem', ")
            lsSQL.Append("		ISNULL(PCH.AmountByAuthority, 0) AS 'AmountByAuthority', ")
            lsSQL.Append("		ISNULL(PCH.GrossAmount, 0) AS 'GrossAmount', ")
            lsSQL.Append("		ISNULL(PCH.AvblForAdjustment, 0) AS 'AvblForAdjustment', ")
            lsSQL.Append("		ISNULL(PCH.AdjustedAmt, 0) AS 'AdjustedAmt', ")
            lsSQL.Append("		ISNULL(PCH.PreviousAmount, 0) AS 'PreviousAmount', ")
            lsSQL.Append("		ISNULL(PCH.ChallanFormula, '') AS 'ChallanFormula', ")
            lsSQL.Append("		ISNULL(PCH.ChallanFormulaValues, '') AS 'ChallanFormulaValues', ")
            lsSQL.Append("		ISNULL(PCH.Area, 0) AS 'Area', ISNULL(PCH.PaidAmount, 0) AS 'PaidAmount', ")
            lsSQL.Append("		ISNULL(PCH.BaseRate, 0) AS 'BaseRate', ")
            lsSQL.Append("		ISNULL(PCH.IsModify, 0) AS 'IsModify', ")
            lsSQL.Append("		ISNULL(BH.VendorCode, 0) AS 'VendorCode', ")
            lsSQL.Append("		ISNULL(BH.BudgetCode, 0) AS 'BudgetCode', ")
            lsSQL.Append("		BH.ProcessId ")
            lsSQL.Append("FROM B_MstBudgetHeads AS BH ")
            ' The challan filter sits in the ON clause, not in WHERE, so heads without a row on
            ' this challan are kept with NULLs instead of being removed.
            lsSQL.Append("LEFT OUTER JOIN B_ProposalChallanHeads PCH ON PCH.ChallanID = " & piChallanId & " AND BH.ID = PCH.BudgetID ")
            lsSQL.Append("WHERE BH.OrgID = " & piOrgId & " ")

            ' There is no Catch block, so query errors propagate to the caller unlogged.
            GetAllBudgetHeadByChallanId = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every master head of an organisation with this challan's row values plus a
    ''' PreviousAmount drawn from the proposal's other challans.
    ''' </summary>
    Public Function GetChallanWithPrevPaidAmount(ByVal piProposalId As Long, ByVal piChallanId As Long, ByVal piOrgId As Integer) As DataSet
        Dim lsSQL As StringBuilder
        Try
            lsSQL = New StringBuilder

            lsSQL.Append("SELECT	ISNULL(CH.BudgetID, ISNULL(BH.ID, 0)) AS 'BudgetID', ISNULL(BH.BudgetCode, '') AS 'BudgetCode', ")
            lsSQL.Append("		ISNULL(BH.VendorCode, '') AS 'VendorCode', ISNULL(BH.Description, '') AS 'Description', ")
            lsSQL.Append("		ISNULL(BH.SortID, 1) AS 'SortID', ISNULL(BH.OrgID, " & piOrgId & ") AS 'OrgID', ")
            ' PreviousAmount prefers the value stored on this challan's row, then the sum from the
            ' earlier challans, then 0. For example, if head 3 has 200 on challan 10 and 50 on
            ' challan 12, a current challan 15 with no row for head 3 gets 250.
            lsSQL.Append("		ISNULL(PCH.PreviousAmount, ISNULL(CH.AmountByAuthority, 0)) AS 'PreviousAmount', ")
            lsSQL.Append("		ISNULL(PCH.ID, 0) AS 'ID', ISNULL(PCH.ChallanID, " & piChallanId & ") AS 'ChallanID', ")
            lsSQL.Append("		ISNULL(PCH.Remarks, '') AS 'Remarks', ISNULL(PCH.AmountBySystem, 0) AS 'AmountBySystem', ")
            lsSQL.Append("		ISNULL(PCH.AmountByAuthority, 0) AS 'AmountByAuthority', ISNULL(PCH.ChallanFormula, '') AS 'ChallanFormula', ")
            lsSQL.Append("		ISNULL(PCH.ChallanFormulaValues, '') AS 'ChallanFormulaValues', ISNULL(PCH.Area, 0) AS 'Area', ")
            lsSQL.Append("		ISNULL(PCH.PaidAmount, 0) AS 'PaidAmount', ISNULL(PCH.BaseRate, 0) AS 'BaseRate', ")
            lsSQL.Append("		ISNULL(PCH.IsModify, 0) AS 'IsModify',BH.ProcessId ")
            lsSQL.Append("FROM B_MstBudgetHeads AS BH ")
            ' The derived table CH sums authority amounts per budget head over the proposal's
            ' challans other than the current one.
            lsSQL.Append("LEFT OUTER JOIN (	SELECT BudgetID, SUM(PCH.AmountByAuthority) AS 'AmountByAuthority' ")
            lsSQL.Append("					FROM B_ProposalChallans PC ")
            lsSQL.Append("					INNER JOIN B_ProposalChallanHeads AS PCH ON PC.ProposalID = " & piProposalId & " ")
            ' For a positive challan id, only challans with a lower id count, so challan 11 in the
            ' example above would see only challan 10, giving 200. For 0 or a negative id, every
            ' other challan of the proposal counts.
            lsSQL.Append("						AND PC.ChallanId = PCH.ChallanID AND PC.ChallanId <> " & piChallanId & "" & IIf(piChallanId > 0, " AND PC.ChallanId < " & piChallanId & " ", " "))
            lsSQL.Append("					GROUP BY BudgetID) AS CH ON BH.ID = CH.BudgetID ")
            lsSQL.Append("LEFT OUTER JOIN B_ProposalChallanHeads AS PCH ON PCH.ChallanID = " & piChallanId & " AND BH.ID = PCH.BudgetID ")
            lsSQL.Append("WHERE BH.OrgID = " & piOrgId & " ")

            GetChallanWithPrevPaidAmount = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Like GetChallanByBudgetId, but limited to heads mapped to one office and with an optional
    ''' part-payment filter. On error it logs and returns Nothing.
    ''' </summary>
    Public Function GetChallanHeadsByOfficeId(ByVal piOfficeId As Int32, Optional ByVal plID As String = "ALL", Optional ByVal psBudgetHead As String = "ALL", Optional ByVal plBudgetCode As Long = -1, Optional ByVal psType As String = "ALL", Optional ByVal psDescription As String = "ALL", Optional ByVal plParentID As Long = -1, Optional ByVal SortOrder As String = " SortID ", Optional ByVal plChallanID As Long = -1, Optional ByVal Orderby As SortOrder = SortOrder.Ascending, Optional ByVal BlnAmtOrPrevAmt As Boolean = False, Optional ByVal BlnAmtOrPrevAmtOrAmtBySys As Boolean = False, Optional ByVal BlnChallanAmoutWithzero As Boolean = False, Optional ByVal psDeptId As String = "", Optional ByVal psProcessId As String = "", Optional ByVal piOrgID As Int32 = -1, Optional ByVal piIsPartPayAllowed As String = "") As DataSet
        Dim lobjDataSet As DataSet
        Dim lsSql As String
        Try
            ' GLCode and FundCode here come from the office mapping, while the codes stored on the
            ' challan's own row come back as BHGLCOde and BHFundCode.
            lsSql = "  SELECT   A.ID, BudgetHead, BudgetCode, Type, Description, ParentID, IsCalculated, IsPartPayAllowed, SortID ,Rate , BudgetHeadFormula, DeptId, ProcessId, " & _
                " BO.GLCode, BO.FundCode, (SELECT COUNT(ID) FROM B_MstBudgetHeads WHERE ParentID = A.ID ) AS ChildCount ," & _
                " isnull((Select AmountBySystem from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0) as AmountBySystem, " & _
                " isnull((Select AmountByAuthority from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0) as AmountByAuthority, " & _
                " isnull((Select PreviousAmount from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0) as PreviousAmount, " & _
                " isnull((Select PaidAmount from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0) as PaidAmount, " & _
                " isnull((Select Remarks from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),' ') as Remarks , " & _
                " isnull((Select BD.Area from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID  AND BD.ChallanId = " & plChallanID & "),' ') as Area , " & _
                " isnull((Select BD.GLCode from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID  AND BD.ChallanId = " & plChallanID & "),' ') as BHGLCOde , " & _
                " isnull((Select BD.FundCode from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID  AND BD.ChallanId = " & plChallanID & "),' ') as BHFundCode , " & _
                " isnull((Select BD.ID from B_ProposalChallanHeads BD Where BD.BudgetID = A.ID  AND BD.ChallanId = " & plChallanID & "),' ') as ChallanHeadsID "
            ' The inner join to the office-code table means a head appears once per mapping row it
            ' has for this office, and not at all without one.
            lsSql = lsSql & " FROM B_MstBudgetHeads A Inner Join B_MstBudHeadOfficeCodes BO On A.Id=BO.BudgetId WHERE " & _
                            " BO.OfficeId =" & piOfficeId
            If piOrgID > 0 Then
                lsSql = lsSql & " AND A.OrgID = " & piOrgID
            End If
            If plID <> "ALL" Then
                lsSQL = lsSQL & " AND A.ID in (" & plID & ")"
            End If
            If UCase(psBudgetHead) <> "ALL" Then
                lsSql = lsSql & " AND A.BudgetHead = '" & Replace(psBudgetHead, "'", "''") & "' "
            End If
            If plBudgetCode <> -1 Then
                lsSql = lsSql & " AND A.BudgetCode = " & plBudgetCode
            End If
            If Trim(psDeptId) <> "" Then
                lsSql = lsSql & " AND A.DeptId IN (" & psDeptId & ")"
            End If
            If Trim(psProcessId) <> "" Then
                lsSql = lsSql & " AND A.ProcessId IN (" & psProcessId & ")"
            End If
            ' piIsPartPayAllowed is a raw list for IN despite its prefix. A blank string adds no
            ' filter.
            If Trim(piIsPartPayAllowed) <> "" Then
                lsSql = lsSql & " AND A.IsPartPayAllowed IN (" & piIsPartPayAllowed & ")"
            End If
            If UCase(psType) <> "ALL" Then
                If InStr(1, psType, ",") > 0 Then
                    psType = GetComma(psType)
                    lsSql = lsSql & " AND A.Type in(" & psType & ")"
                Else
                    lsSql = lsSql & " AND A.Type =  '" & Replace(psType, "'", "''") & "'"
                End If
            End If
            If UCase(psDescription) <> "ALL" Then
                lsSql = lsSql & " AND A.Description = '" & Replace(psDescription, "'", "''") & "' "
            End If
            If plParentID <> -1 Then
                lsSql = lsSql & " AND A.ParentID = " & plParentID
            End If
            If Len(Trim(SortOrder)) > 0 Then
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSql = lsSql & " order by " & SortOrder & " ASC "
                Else
                    lsSql = lsSql & " order by " & SortOrder & " DESC "
                End If
            Else
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lsSql = lsSql & " order by ID ASC"
                Else
                    lsSql = lsSql & " order by ID DESC"
                End If
            End If

            lobjDataSet = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)

            GetChallanHeadsByOfficeId = lobjDataSet
        Catch exp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABudgetChallanDetails", "GetChallanHeadsByOfficeId", exp.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sums AmountBySystem over the head rows of a proposal's challans of one ChallanType,
    ''' optionally limited to a raw IsFinal list such as "0,1".
    ''' </summary>
    Public Function GetTotalPenalityAmt(ByVal piProposalId As Integer, ByVal piChallanType As Integer, Optional ByVal IsFinal As String = "") As Double
        Dim lsSQL As String
        Dim lobjDataSet As DataSet
        Dim ldbTotalAmount As Double
        Try
            ldbTotalAmount = 0
            ' The join to B_ProposalChallans supplies ChallanType, and the IN subquery restricts
            ' the challans to the given proposal.
            lsSQL = "Select  Isnull(SUM(AmountBySystem),0) as AmountBySystem  From B_ProposalChallanHeads PCH " & _
                     " INNER JOIN B_ProposalChallans PC ON PC.ChallanId=PCH.ChallanID " & _
                     " Where PC.ChallanType=" & piChallanType & _
                     "  And PCH.ChallanId IN (Select ChallanID From B_ProposalChallans Where ProposalID=" & piProposalId & ")  "
            If IsFinal <> "" Then
                lsSQL = lsSQL & " AND IsFinal IN(" & IsFinal & ")"
            End If
            lobjDataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            If lobjDataSet.Tables(0).Rows.Count > 0 Then
                ldbTotalAmount = lobjDataSet.Tables(0).Rows(0)("AmountBySystem")
            Else
                ldbTotalAmount = 0
            End If
            GetTotalPenalityAmt = ldbTotalAmount
        Catch exp As Exception
            ' The exception is logged and not rethrown, so the Double result stays at its default
            ' of 0, the same value returned when nothing matches.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_ProposalChallanHeads", "GetTotalPenalityAmt", exp.Message)
        Finally
            lsSQL = Nothing
            lobjDataSet = Nothing
        End Try
    End Function
End Class
