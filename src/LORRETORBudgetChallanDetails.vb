' Reads and writes ELLANO_CHALLANBUDGETDETAIL rows, each linking a challan to a budget head with
' an amount, and runs read queries over ELLANO_BudgetMaster. Each method builds SQL text by
' concatenating values and passes it to clsDataAccessFunctions under the "TCDataSource" name.
' Callers set ChallanID, BudgetID and Amount before CreateBudgetDetails. UpdateBudgetDetails also
' needs ValueID, because its WHERE matches on ValueID and ChallanID. GetBudgetDetails loads one
' row back into the four fields through Ini_LORRETORBudgetChallanDetails. Exceptions are caught
' and passed to clsFunctions.ErrorLog, not rethrown, so a failure shows up as 0, False, Nothing or
' unchanged fields.
Imports RALNETEC.DataAccess

Public Class LORRETORBudgetChallanDetails

    ''' <summary>
    ''' The insert never supplies ValueID, so it is filled only by Ini_LORRETORBudgetChallanDetails
    ''' or by the caller.
    ''' </summary>
    Private mlValueID As Long = 0
    Public Property ValueID() As Long
        Get
            ValueID = mlValueID
        End Get
        Set(ByVal Value As Long)
            mlValueID = Value
        End Set
    End Property

    Private mlChallanID As Long = 0
    Public Property ChallanID() As Long
        Get
            ChallanID = mlChallanID
        End Get
        Set(ByVal Value As Long)
            mlChallanID = Value
        End Set
    End Property

    Private mlBudgetID As Long = 0
    Public Property BudgetID() As Long
        Get
            BudgetID = mlBudgetID
        End Get
        Set(ByVal Value As Long)
            mlBudgetID = Value
        End Set
    End Property

    Private mdAmount As Double = 0
    Public Property Amount() As Double
        Get
            Amount = mdAmount
        End Get
        Set(ByVal Value As Double)
            mdAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' The values go straight into the statement: ChallanID 12, BudgetID 3 and Amount 150.5 give
    ''' "VALUES(12,3,150.5)". On success it returns the challan ID, not an ID for the new row; on
    ''' any exception it returns 0.
    ''' </summary>
    Public Function CreateBudgetDetails()
        Dim lsSql As String
        Try


            lsSql = "Insert Into ELLANO_CHALLANBUDGETDETAIL (ChallanID ,BudgetID,Amount "
            lsSql += ")" & vbCrLf & "VALUES("
            lsSql = lsSql & mlChallanID & "," & mlBudgetID & "," & mdAmount

            lsSql = lsSql & ")" & vbCrLf
            clsDataAccessFunctions.AddData(lsSql, "ELLANO_CHALLANBUDGETDETAIL", "TCDataSource", Nothing)
            Return mlChallanID

        Catch excp As Exception
            CreateBudgetDetails = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetailsNew", "CreateBudgetDetails", excp.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' The WHERE text comes from GetBudgetDetailsSQLCondition; for example, flag 1 with values 3
    ''' and 12 gives "BudgetID = 3 AND ChallanID = 12". Only the first returned row is loaded. If no
    ''' row matches, Rows(0) throws, the error is logged and the fields keep their old values.
    ''' </summary>
    Sub GetBudgetDetails(ByVal plFlag As Long, ByRef pvCNT As Integer, ByVal ParamArray pvFlagValue() As Object)
        Dim strSql As String
        Dim rsTemp As DataSet
        Try
            strSql = " SELECT ValueID, ChallanID, BudgetID, Amount"
            strSql = strSql & " From ELLANO_CHALLANBUDGETDETAIL WHERE " & GetBudgetDetailsSQLCondition(plFlag, pvFlagValue)
            rsTemp = clsDataAccessFunctions.GetData(strSql, "", Nothing, "TCDataSource", Nothing)
            Ini_LORRETORBudgetChallanDetails(rsTemp.Tables(0).Rows(0))
        Catch excp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetailsNew", "GetBudgetDetails", excp.Message)
        Finally
            If rsTemp IsNot Nothing Then
                rsTemp.Dispose()
            End If
            rsTemp = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' -1 means no filter on that column. ChallanID 12 alone gives "Where 1 = 1 And ChallanID =
    ''' 12", and the "1 = 1" lets every optional filter start with "And".
    ''' </summary>
    Public Function GetBudgetDetailRecords(Optional ByVal ChallanID As Long = -1, Optional ByVal BudgetID As Long = -1) As DataSet
        Dim lRset As DataSet
        Try
            Dim lsSql As String = "Select ValueID, ChallanID, BudgetID, Amount"
            lsSql = lsSql & " From ELLANO_CHALLANBUDGETDETAIL"
            lsSql = lsSql & " Where 1 = 1"
            If ChallanID <> -1 Then
                lsSql = lsSql & " And ChallanID = " & ChallanID
            End If
            If BudgetID <> -1 Then
                lsSql = lsSql & " And BudgetID = " & BudgetID
            End If

            lRset = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            Return lRset
        Catch excp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetailsNew", "GetBudgetDetailRecords", excp.Message)
        Finally
            If lRset IsNot Nothing Then
                lRset.Dispose()
            End If
            lRset = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Values are converted implicitly from Object. A DBNull in a column throws during its
    ''' assignment, and fields assigned before it keep their new values.
    ''' </summary>
    Friend Sub Ini_LORRETORBudgetChallanDetails(ByVal pyDataRow As DataRow)
        ValueID = pyDataRow("ValueID")
        ChallanID = pyDataRow("ChallanId")
        BudgetID = pyDataRow("BudgetID")
        Amount = pyDataRow("Amount")
    End Sub

    ''' <summary>
    ''' Only flag 1 builds a condition. pvFlagValue is indexed as an array: element 0 is the budget
    ''' ID and element 1 is the challan ID, and CLng throws on a value that is not numeric.
    ''' </summary>
    Private Function GetBudgetDetailsSQLCondition(ByVal plFlag As Long, ByVal pvFlagValue As Object) As String
        Dim lsSqlString As String
        Select Case plFlag
            Case 1  ' Record based on BudgetID and ChallanID
                lsSqlString = " BudgetID  = " & CLng(pvFlagValue(0)) & " AND ChallanID = " & CLng(pvFlagValue(1))
        End Select
        GetBudgetDetailsSQLCondition = lsSqlString
    End Function

    ''' <summary>
    ''' Every comma-separated part and every dot-separated name is wrapped in brackets, with any
    ''' inner "]" doubled. For example, "BM.Description, Amount" becomes "[BM].[Description],
    ''' [Amount]". A name that is already bracketed is unwrapped first, so it is not wrapped twice.
    ''' The caller then appends ASC or DESC once, so the direction applies only to the last column.
    ''' </summary>
    Private Function QuoteSortColumns(ByVal psColumns As String) As String
        Dim lsParts() As String = psColumns.Split(","c)
        For i As Integer = 0 To lsParts.Length - 1
            Dim lsNames() As String = lsParts(i).Trim().Split("."c)
            For j As Integer = 0 To lsNames.Length - 1
                Dim lsName As String = lsNames(j).Trim()
                If lsName.Length >= 2 AndAlso lsName.StartsWith("[") AndAlso lsName.EndsWith("]") Then
                    lsName = lsName.Substring(1, lsName.Length - 2).Replace("]]", "]")
                End If
                lsNames(j) = "[" & lsName.Replace("]", "]]") & "]"
            Next
            lsParts(i) = String.Join(".", lsNames)
        Next
        Return String.Join(", ", lsParts)
    End Function

    ''' <summary>
    ''' Sets Amount and BudgetID on the row matching both ValueID and ChallanID, so this method
    ''' cannot move a detail to another challan. It returns True after the commit; on any exception
    ''' it rolls back and returns False.
    ''' </summary>
    Function UpdateBudgetDetails()
        Dim lblnTransStarted As Boolean
        Try
            lblnTransStarted = clsDataAccessFunctions.BeginTrans("DataSource")
            Dim lsSql As String
            lsSql = "UPDATE ELLANO_CHALLANBUDGETDETAIL SET "
            lsSql = lsSql & " Amount  =  " & mdAmount & ","
            lsSql = lsSql & " BudgetID =  " & mlBudgetID

            lsSql = lsSql & " WHERE ValueID   = " & mlValueID & " AND ChallanID = " & mlChallanID
            clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)
            lblnTransStarted = True
            clsDataAccessFunctions.CommitTrans(lblnTransStarted, "DataSource")
            UpdateBudgetDetails = True
        Catch excp As Exception
            lblnTransStarted = True
            clsDataAccessFunctions.RollBackTrans(lblnTransStarted, "DataSource")
            UpdateBudgetDetails = False
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetailsNew", "UpdateBudgetDetails", excp.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Lists master budget heads, left-joined to their challan detail rows. A head with no detail
    ''' row comes back with Amount 0 and ChallanID -1, through isnull. For head 'FI32A', a subquery
    ''' takes the BudgetHead from Record$BudgetHeads for the challan's location instead.
    ''' </summary>
    Function GetChallanBudget(Optional ByVal psType As String = "R", Optional ByVal plChallanID As Long = -1, Optional ByVal plBudgetID As Long = -1, Optional ByVal SortOrder As String = "", Optional ByVal Orderby As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending, Optional ByVal WithAllBudgetHead As Boolean = False, Optional ByVal plProposalId As Long = -1) As DataSet
        Try
            Dim lStrsql As String = ""
            lStrsql = " SELECT BM.ID,BM.Description, BM.BudgetHead as BudgetHead1, isnull(CBD.Amount,0) as Amount, " & _
                             " isnull(CBD.ChallanID,-1) as ChallanID, " & _
                             " CASE BM.BudgetHead WHEN 'FI32A' THEN "
            ' Only whether plProposalId is positive matters, and its value is never put into the
            ' SQL. A positive value finds the location through the proposal's AreaCode; otherwise
            ' it uses the challan's Area.
            If plProposalId > 0 Then
                lStrsql += " (SELECT RBH.BudgetHead FROM ELLANO_TemplateChallan TC, ELLANO_TemplateProposals PROP, " & _
                                    " Record$BudgetHeads RBH WHERE TC.ProposalID = PROP.ProposalID " & _
                                    " AND RBH.LocationID = Prop.AreaCode AND TC.challanid = CBD.ChallanID)  " & _
                                    " ELSE BM.BudgetHead END AS BudgetHead "

            Else

                lStrsql += " (SELECT RBH.BudgetHead FROM ELLANO_TemplateChallan TC, " & _
                                    " Record$BudgetHeads RBH WHERE " & _
                                    " RBH.LocationID = TC.Area AND TC.challanid = CBD.ChallanID)  " & _
                                    " ELSE BM.BudgetHead END AS BudgetHead "

            End If

            lStrsql += " FROM ELLANO_BudgetMaster BM  " & _
                            " LEFT OUTER JOIN ELLANO_CHALLANBUDGETDETAIL CBD ON BM.ID = CBD.BudgetID "
            ' With the challan filter in the ON clause, a head booked only on other challans joins
            ' to nothing and comes back once with null detail columns instead of being dropped.
            If plChallanID <> -1 AndAlso WithAllBudgetHead Then lStrsql = lStrsql & " AND CBD.ChallanID = " & plChallanID
            lStrsql += " WHERE 1=1  "
            ' A value with commas goes through GetComma and into an IN list. A single value has
            ' its apostrophes doubled and is upper-cased, so "r" gives BM.Type = 'R'.
            If InStr(1, psType, ",") > 0 Then
                psType = GetComma(psType)
                lStrsql = lStrsql & " AND BM.Type in (" & UCase(psType) & ")"
            Else
                lStrsql = lStrsql & " AND BM.Type = '" & UCase(Replace(psType, "'", "''")) & "'"
            End If
            If plChallanID <> -1 Then
                ' The join already limits detail rows to this challan, so this keeps the rows
                ' booked on this challan plus every head with no entry for this challan.
                If WithAllBudgetHead = True Then
                    lStrsql = lStrsql & " AND (CBD.ChallanID = " & plChallanID & _
                                        " OR (ISNULL(CBD.ChallanID, - 1) = - 1)) "
                Else
                    ' Here the filter is in WHERE, so heads with no detail row for this challan
                    ' are excluded and only booked heads remain.
                    lStrsql = lStrsql & " AND CBD.ChallanID = " & plChallanID
                End If
            End If
            ' The filter is in WHERE, so any row without a matching detail, which has a null
            ' BudgetID, is removed.
            If plBudgetID <> -1 Then
                lStrsql = lStrsql & " AND BudgetID= " & plBudgetID
            End If
            ' Column names in SortOrder are bracketed by QuoteSortColumns, and Orderby picks only
            ' the direction. If SortOrder is empty, the rows are sorted by BudgetID.
            If Len(Trim(SortOrder)) > 0 Then

                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lStrsql = lStrsql & " order by " & QuoteSortColumns(SortOrder) + " ASC "
                Else
                    lStrsql = lStrsql & " order by " & QuoteSortColumns(SortOrder) + " DESC "
                End If
            Else
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lStrsql = lStrsql & " order by BudgetID ASC"
                Else
                    lStrsql = lStrsql & " order by BudgetID  DESC"
                End If
            End If

            Return clsDataAccessFunctions.GetData(lStrsql, "", Nothing, "TCDataSource", Nothing)
        Catch excp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetails", "GetBudgetMaster", excp.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' "ALL", in any case, or -1 means no filter on that column. For example, plID 5 and psType "r"
    ''' give "WHERE 1=1 AND ID = 5 AND Type = 'R' order by ID ASC". BudgetHead and Description are
    ''' compared as given, not upper-cased.
    ''' </summary>
    Function GetBudgetMaster(ByRef pvCount As Long, Optional ByVal plID As Long = -1, Optional ByVal psBudgetHead As String = "ALL", Optional ByVal plBudgetCode As Long = -1, Optional ByVal psType As String = "ALL", Optional ByVal psDescription As String = "ALL", Optional ByVal SortOrder As String = "", Optional ByVal Orderby As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending) As DataTable
        Try
            Dim lStrsql As String = ""
            lStrsql = "SELECT   ID, BudgetHead, BudgetCode, Type, Description "
            lStrsql = lStrsql & " FROM ELLANO_BudgetMaster WHERE 1=1 "
            If plID <> -1 Then
                lStrsql = lStrsql & " AND ID = " & plID
            End If
            If UCase(psBudgetHead) <> "ALL" Then
                lStrsql = lStrsql & " AND BudgetHead = '" & Replace(psBudgetHead, "'", "''") & "' "
            End If
            If plBudgetCode <> -1 Then
                lStrsql = lStrsql & " AND BudgetCode = " & plBudgetCode
            End If
            If UCase(psType) <> "ALL" Then
                If InStr(1, psType, ",") > 0 Then
                    psType = GetComma(psType)
                    lStrsql = lStrsql & " AND Type in (" & UCase(psType) & ")"

                Else
                    lStrsql = lStrsql & " AND Type = '" & UCase(Replace(psType, "'", "''")) & "'"
                End If
            End If
            If UCase(psDescription) <> "ALL" Then
                lStrsql = lStrsql & " AND Description = '" & Replace(psDescription, "'", "''") & "' "
            End If

            If Len(Trim(SortOrder)) > 0 Then

                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lStrsql = lStrsql & " order by " & QuoteSortColumns(SortOrder) + " ASC "
                Else
                    lStrsql = lStrsql & " order by " & QuoteSortColumns(SortOrder) + " DESC "
                End If
            Else
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    lStrsql = lStrsql & " order by ID ASC"
                Else
                    lStrsql = lStrsql & " order by ID DESC"
                End If
            End If

            Dim ltable As DataTable
            ltable = clsDataAccessFunctions.GetData(lStrsql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' pvCount is assigned only after the query succeeds. On failure it keeps the caller's
            ' value and the function returns Nothing.
            pvCount = ltable.Rows.Count
            GetBudgetMaster = ltable
        Catch excp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetailsNew", "GetBudgetMaster", excp.Message)
        Finally

        End Try
    End Function
End Class
