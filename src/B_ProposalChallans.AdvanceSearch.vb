Imports RALNETEC.DataAccess
Imports System.Text
Imports System
Imports RALNETEC.Verification
Imports System.Windows.Forms

Imports RALNETEC.Utility

Partial Public Class B_ProposalChallans

#Region "Function Get To Fetch Data In Advance Search"

        ''' ************************************************ 
        ''' <summary>
        ''' Sp for List of Challan 
        ''' </summary>
        ''' <param name="piProposalId"></param>
        ''' <param name="psDeptID">(If -1 for  All Depts)</param>
        ''' <returns></returns>
        ''' <remarks>GetChallanListbyDeptID</remarks>
    Public Function GetChallanListbyDeptID(ByVal piProposalId As Integer, Optional ByVal psDeptID As Integer = -1, Optional ByVal bNewProposalTable As Boolean = False, Optional ByVal penChallanType As clsEnums.enChallanType = clsEnums.enChallanType.All) As DataSet


        ' Collects the query text. The branch chosen below decides which proposal table is joined
        ' and how the FileNo column is built.
        Dim ls_sql As New StringBuilder
        Dim dtResult As DataSet
        Try
            ' With bNewProposalTable False, the default, challans are read against
            ' ELLANO_TemplateProposals and the file number comes from BCPNO. With True, they are
            ' read against B_ProjectDetails, the file number comes from FileNo, and InwardDate is
            ' left out of the column list.
            If bNewProposalTable = False Then
                ' The CASE shows TempNo only when the number equals a single-space string. A NULL
                ' BCPNO matches no WHEN, so FileNo then comes back NULL rather than falling back
                ' to TempNo.
                ls_sql.Append(" Select Distinct BP.ProposalId, CASE BP.BCPNO " & _
                              " WHEN ' ' THEN BP.TempNo " & _
                              " ELSE BP.BCPNO END  AS FileNo , CaseType, InwardDate, ChallanNo,  ")
                ' Status codes are turned into labels inside the query: 0 gives 'Draft', 1 gives
                ' 'Publish', and any other value gives '-'. Callers therefore receive text rather
                ' than the number.
                ls_sql.Append(" C.ChallanId, Challandate, CASE ChallanStatus WHEN 0 THEN 'Draft' WHEN 1 THEN 'Publish' Else '-' End as ChallanStatus, ChallanType, ")
                ' PaymentStatus is labelled the same way. Values 0 to 3 map to UnPaid, Paid,
                ' Partially Paid and Reconcilation, and anything else becomes '-'.
                ls_sql.Append(" CASE PaymentStatus WHEN 0 THEN 'UnPaid' WHEN 1 THEN 'Paid' WHEN 2 THEN 'Partially Paid' WHEN 3 THEN 'Reconcilation' Else '-' End as PaymentStatus, TotalAmountByAuthority,C.GrossAmount,C.AvblForAdjustment,C.AdjustedAmt, ")

                ' Receipt columns come from a left join, so a challan with no receipt still
                ' appears. ISNULL then supplies '' for the receipt number and 01/01/1900 for the
                ' payment date.
                ls_sql.Append(" TotalAmountBySystem  , Isnull(RC.ReceiptNo,'') as ReceiptNo, Isnull(RC.PaymentDate,'01/01/1900') as PaymentDate, ")
                ' ISNULL turns a missing payment mode into -1, which matches none of the WHEN
                ' values and falls through to '-'. For example, a mode of 6 gives 'Online'.
                ls_sql.Append(" CASE Isnull(RC.PaymentMode,-1) WHEN '1' THEN 'Cash' WHEN '2' THEN 'cheque' WHEN '3' THEN 'MR' WHEN '4' THEN 'DD' WHEN '5' THEN 'BG' ")

                ls_sql.Append(" WHEN '6' THEN 'Online' WHEN '7' THEN 'RTGS_NEFT' WHEN '8' THEN 'MutltiModes' WHEN '9' THEN 'MultiBankTransactions' WHEN '10' THEN 'Payorder' Else '-' End as PaymentMode, ")

                ls_sql.Append(" Isnull(RC.PaymentAmount,0) as PaymentAmount, Isnull(RC.PayOrderNo,'') as PayOrderNo, ")
                ls_sql.Append(" Isnull(RC.BankName,'') as BankName, Isnull(RC.BranchName,'') as BranchName, CH.PaidAmount, C.ChallanStage,C.ULBCode,C.IsCustomLogic,C.IsFullPayReq,C.InstallmentStatus,C.DeptCode,C.IsExemptApplied,C.ExemptedAmt,C.Remarks,C.IsAmtTransferable,C.IsDemandFor ")
                ' Challans are inner-joined to the proposal, so only challans whose ProposalID
                ' exists in the proposal table are returned.
                ls_sql.Append(" From ELLANO_TemplateProposals BP Inner Join B_ProposalChallans C On BP.ProposalID=C.ProposalID ")
                ' Each receipt and each head of a challan adds rows. DISTINCT only removes rows
                ' that are identical in every selected column, so a challan with two different
                ' receipts still appears twice.
                ls_sql.Append(" Left Outer Join B_ProposalChallanReceipt RC On RC.ChallanId=C.ChallanId ")
                ls_sql.Append(" Left Outer Join B_ProposalChallanHeads CH On CH.ChallanId=C.ChallanId ")
                ls_sql.Append(" Left Outer Join B_MstBudgetHeads BH on BH.ID = CH.BudgetID ")
                ' piProposalId is an Integer, so only a number is placed into the query text here.
                ls_sql.Append(" Where BP.ProposalId =" & piProposalId)
                ' The default of -1 means every department. Any other value filters on the budget
                ' head's DeptID, and because that test sits in the WHERE clause, challans with no
                ' matching head row are dropped even though the head join is an outer join.
                If Trim(psDeptID) <> -1 Then
                    ls_sql.Append(" AND BH.DeptID= " & psDeptID)
                End If
                ' The enum's numeric value is appended to the text, and the All member skips this
                ' filter.
                If penChallanType <> clsEnums.enChallanType.All Then
                    ls_sql.Append(" AND C.ChallanType= " & penChallanType)
                End If

            Else
                ls_sql.Append(" Select Distinct BP.ProposalId, CASE BP.FileNo " & _
                              " WHEN ' ' THEN BP.TempNo " & _
                              " ELSE BP.FileNo END  AS FileNo , CaseType, ChallanNo,  ")
                ls_sql.Append(" C.ChallanId, Challandate, CASE ChallanStatus WHEN 0 THEN 'Draft' WHEN 1 THEN 'Publish' Else '-' End as ChallanStatus, ChallanType, ")
                ls_sql.Append(" CASE PaymentStatus WHEN 0 THEN 'UnPaid' WHEN 1 THEN 'Paid' WHEN 2 THEN 'Partially Paid' WHEN 3 THEN 'Reconcilation' Else '-' End as PaymentStatus, C.TotalAmountByAuthority,C.GrossAmount,C.AvblForAdjustment,C.AdjustedAmt, ")

                ls_sql.Append(" C.TotalAmountBySystem  , Isnull(RC.ReceiptNo,'') as ReceiptNo, Isnull(RC.PaymentDate,'01/01/1900') as PaymentDate, ")
                ls_sql.Append(" CASE Isnull(RC.PaymentMode,-1) WHEN '1' THEN 'Cash' WHEN '2' THEN 'cheque' WHEN '3' THEN 'MR' WHEN '4' THEN 'DD' WHEN '5' THEN 'BG' ")

                ls_sql.Append(" WHEN '6' THEN 'Online' WHEN '7' THEN 'RTGS_NEFT' WHEN '8' THEN 'MutltiModes' WHEN '9' THEN 'MultiBankTransactions' WHEN '10' THEN 'Payorder' Else '-' End as PaymentMode, ")

                ls_sql.Append(" Isnull(RC.PaymentAmount,0) as PaymentAmount, Isnull(RC.PayOrderNo,'') as PayOrderNo, ")
                ls_sql.Append(" Isnull(RC.BankName,'') as BankName, Isnull(RC.BranchName,'') as BranchName, CH.PaidAmount, C.ChallanStage,C.ULBCode,C.IsCustomLogic,C.IsFullPayReq,C.InstallmentStatus,C.DeptCode,C.IsExemptApplied,C.ExemptedAmt,C.Remarks,C.IsAmtTransferable,C.IsDemandFor ")
                ' This branch joins B_ProjectDetails instead. The receipt, head and budget joins
                ' and both filters after it match the other branch.
                ls_sql.Append(" From B_ProjectDetails BP Inner Join B_ProposalChallans C On BP.ProposalID=C.ProposalID ")
                ls_sql.Append(" Left Outer Join B_ProposalChallanReceipt RC On RC.ChallanId=C.ChallanId ")
                ls_sql.Append(" Left Outer Join B_ProposalChallanHeads CH On CH.ChallanId=C.ChallanId ")
                ls_sql.Append(" Left Outer Join B_MstBudgetHeads BH on BH.ID = CH.BudgetID ")
                ls_sql.Append(" Where BP.ProposalId =" & piProposalId)
                If Trim(psDeptID) <> -1 Then
                    ls_sql.Append(" AND BH.DeptID= " & psDeptID)
                End If
                If penChallanType <> clsEnums.enChallanType.All Then
                    ls_sql.Append(" AND C.ChallanType= " & penChallanType)
                End If
            End If

            ' Both branches share this ordering, so the rows for one challan stay together,
            ' ordered by ChallanId within the proposal.
            ls_sql.Append(" Order By BP.ProposalId, C.ChallanId ")
            ' Runs on the "TCDataSource" connection with no parameter list, because every value is
            ' already part of the text.
            dtResult = clsDataAccessFunctions.GetData(ls_sql.ToString, "", Nothing, "TCDataSource", Nothing)
            Return dtResult
        Catch ex As Exception
            ' The error is logged under this class and method name, and the bare Throw then
            ' rethrows the same exception with its original stack trace.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetChallanListbyDeptID", ex.Message)
            Throw
        Finally
            If dtResult IsNot Nothing Then dtResult.Dispose()
            dtResult = Nothing
            ls_sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds a challan's id from its number. Single quotes in the number are doubled so the value
    ''' stays inside the string literal. With no matching row the result is 0, and if several rows
    ''' share the number, the first row returned is used.
    ''' </summary>
    Public Function getChallanId(ByVal sChallanNo As String) As Integer
        Dim dtResult As DataSet
        Dim ls_sql As New StringBuilder
        Try
            ls_sql.Append(" Select Isnull(ChallanId,0) as ChallanId From  B_ProposalChallans Where ChallanNo='").Append(Replace(sChallanNo, "'", "''")).Append("'")
            dtResult = clsDataAccessFunctions.GetData(ls_sql.ToString, "", Nothing, "TCDataSource", Nothing)
            If dtResult.Tables(0).Rows.Count > 0 Then
                ' ISNULL in the query turns a NULL id into 0, so this line returns either a real
                ' id or 0.
                Return dtResult.Tables(0).Rows(0)("ChallanId")
            Else
                Return 0
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "getChallanId", ex.Message)
            Throw
        Finally
            If dtResult IsNot Nothing Then dtResult.Dispose()
            dtResult = Nothing
            ls_sql = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Challans List By Challan No
    ''' </summary>
    ''' <param name="psChallanNo"></param>
    ''' <param name="psChallanType"></param>
    ''' <remarks></remarks>
    Public Function GetMyDetailByCHNo(ByVal psChallanNo As String, Optional ByVal psChallanType As clsEnums.enChallanType = clsEnums.enChallanType.All, Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrder = SortOrder.Ascending, Optional ByVal penChallanStage As clsEnums.enChallanStage = clsEnums.enChallanStage.All)
        ' Loads one challan into this object by its number. The filters below narrow the match,
        ' and the first row of the sorted result is passed to Ini_Challan. When nothing matches,
        ' the object is left unchanged. The function assigns no return value, so callers get
        ' Nothing.
        Dim ls_sql As String
        Dim dtResult As New DataSet
        Try
            ls_sql = "SELECT   ChallanId, ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                    " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                    " FileNo, Area, OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                    " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus , ValidityDate, FirmId, FundType, " & vbCrLf & _
                    " ReferenceChallanID, IsAttemptedOnline, ConsultantId, IsPaymentResponseStatus, PaidAmount, ChallanStage,ULBCode, MessageId,OrgID,IsCustomLogic,IsFullPayReq,CreatorName,InstallmentStatus,DeptCode,IsExemptApplied,ExemptedAmt,Remarks,IsAmtTransferable,IsDemandFor, RSAppID "
            ' WHERE 1=1 lets every later filter start with AND, whether or not an earlier filter
            ' was added.
            ls_sql += " FROM B_ProposalChallans WHERE 1=1 "
            ls_sql += " AND ChallanNo='" & Replace(psChallanNo, "'", "''") & "'"
            If psChallanType <> clsEnums.enChallanType.All Then
                ' ChallanType is a single enum here, so the IN list holds just its numeric value.
                ls_sql += " AND ChallanType in(" & psChallanType & ")"
            End If
            If (penChallanStage <> clsEnums.enChallanStage.All) Then
                ' ChallanStage is turned into its number through GetHashCode, and the All member
                ' skips the filter.
                ls_sql += " AND ChallanStage = " & penChallanStage.GetHashCode
            End If
            ' The None member of the status enum means no status filter is applied.
            If miChallanStatus <> clsEnums.enChallanStatus.None Then
                ls_sql += " AND ChallanStatus =  " & miChallanStatus
            End If
            ' The column name returned by GetSortColumn is placed directly into the ORDER BY text.
            ' When it comes back blank, ChallanId is used as the sort key instead.
            psSortOnColumn = GetSortColumn(psSortOnColumn)
            If (Len(Trim(psSortOnColumn)) > 0) Then
                ' SortOrder.None matches neither branch, so no ORDER BY is added. The row order,
                ' and with it the row that Ini_Challan receives, is then left to the database.
                If SortBy = SortOrder.Ascending Then
                    ls_sql += " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    ls_sql += " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    ls_sql += " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    ls_sql += " order by ChallanId DESC"
                End If
            End If
            dtResult = clsDataAccessFunctions.GetData(ls_sql.ToString, "", Nothing, "TCDataSource", Nothing)

            If dtResult.Tables(0).Rows.Count > 0 Then
                ' Only the first row is used, and any further matches are ignored.
                Ini_Challan(dtResult.Tables(0).Rows.Item(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetMyDetail", ex.Message)
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Totals the authority and system amounts per budget head for one proposal, across all its
    ''' challans whose payment status is in psPaymentStatus. That argument is a comma-separated list
    ''' of status numbers, such as "1,2", and is placed into the IN clause as given.
    ''' </summary>
    Public Function GetAllPaidBudgetHeadAmt(ByVal piProposalId As Integer, ByVal psPaymentStatus As String) As Object
        Dim ls_sql As String
        Dim dtResult As New DataSet
        Try

            ' The positive-sum test runs on each head row before grouping, so a head row whose two
            ' amounts add up to zero or less is left out. A row where either amount is NULL is
            ' also left out, because the sum is then NULL.
            ls_sql = "Select B.Id, B.Description, SUM(BH.AmountByAuthority) as AmountByAuthority, SUM(BH.AmountBySystem) as  AmountBySystem " & vbCrLf & _
                                " From B_ProposalChallans C Inner Join B_ProposalChallanHeads BH On  C.ChallanId=BH.ChallanId " & vbCrLf & _
                                " Inner Join B_MstBudgetHeads B On B.ID=BH.BudgetID " & vbCrLf & _
                                " Where ProposalID= " & piProposalId & " And C.PaymentStatus In (" & psPaymentStatus & ") And (BH.AmountByAuthority + BH.AmountBySystem) >0 " & _
                                " Group By B.Id,  B.Description  Order By B.Id, B.Description "

            dtResult = clsDataAccessFunctions.GetData(ls_sql.ToString, "", Nothing, "TCDataSource", Nothing)

            Return dtResult
        Catch ex As Exception
            ' The error is logged but not rethrown. The function therefore ends without a return
            ' value, and on failure the caller receives Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetAllPaidBudgetHeadAmt", ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Counts one proposal's challans. psPaymentStatus and psChallanType are optional
    ''' comma-separated lists, and a blank list adds no filter. For example, proposal 7 with
    ''' psPaymentStatus "1" gives "Where ProposalId=7 And PaymentStatus IN (1)".
    ''' </summary>
    Public Function GetChallanCount(ByVal piProposalId As Integer, Optional ByVal psPaymentStatus As String = "", Optional ByVal psChallanType As String = "") As Integer
        Try
            Dim ls_sql As String
            Dim dtResult As New DataSet
            ls_sql = " Select Count(ChallanId) as Total From B_ProposalChallans Where ProposalId=" & piProposalId
            If Trim(psPaymentStatus) <> "" Then
                ls_sql = ls_sql & " And PaymentStatus IN (" & psPaymentStatus & ")"
            End If
            If Trim(psChallanType) <> "" Then
                ls_sql = ls_sql & " And ChallanType In (" & psChallanType & ")"
            End If
            dtResult = clsDataAccessFunctions.GetData(ls_sql.ToString, "", Nothing, "TCDataSource", Nothing)

            ' COUNT with no GROUP BY always returns exactly one row, so this branch normally reads
            ' the Total column.
            If dtResult.Tables(0).Rows.Count > 0 Then
                Return Convert.ToInt32(dtResult.Tables(0).Rows(0).Item("Total"))
            Else
                Return 0
            End If

        Catch ex As Exception
            ' Logs the error and rethrows it, so a failed count reaches the caller instead of
            ' being reported as zero.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetChallanCount", ex.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Lists challans that match optional filters. Each filter is added only when its argument
    ''' differs from its no-filter default: -1 for the id, blank strings for the lists, "-1" for
    ''' department type and creator, None for status, and 0 or less for firm, consultant and
    ''' organisation.
    ''' </summary>
    Public Function GetConsultantChallanList(Optional ByVal plChallanID As Long = -1, Optional ByVal psChallanType As String = "", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrder = SortOrder.Ascending, Optional ByVal mPaymentStatus As String = "", Optional ByVal piDeptType As String = "-1", Optional ByVal psChallanNo As String = "", Optional ByVal psChallanCreatedBy As String = "-1", Optional ByVal bChallanNoLike As Boolean = False, Optional ByVal piFirmId As Integer = 0, Optional ByVal piConsultantId As Integer = 0, Optional ByVal pspaymentResponse As String = "", Optional ByVal piOrgID As Integer = -1) As DataSet
        Dim ls_sql As String
        Dim dtResult As New DataSet
        Dim dtTemp1 As New DataSet
        Dim loParams As New SortedList
        Try
            ls_sql = "SELECT   ChallanId, PC.ProposalID, PC.CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                    " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                    " FileNo, Area, OwnerName, ArchitectName, PC.Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                    " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, " & _
                    " ValidityDate, PC.FirmId, " & vbCrLf & _
                    " FundType, ReferenceChallanID, IsAttemptedOnline, PC.ConsultantId, IsPaymentResponseStatus, PC.PaidAmount, PC.ChallanStage,PC.ULBCode,PC.IsCustomLogic,PC.IsFullPayReq,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor "
            ' Person is left-joined on ConsultantId. When piOrgID is positive, the test on P.OrgID
            ' drops challans with no matching person, because a NULL OrgID fails the comparison.
            ls_sql += " FROM B_ProposalChallans PC Left Outer Join Person P On  P.PersonId=PC.ConsultantId  WHERE 1=1 "
            If piOrgID > 0 Then
                ls_sql += " AND P.OrgID= " & piOrgID
            End If
            If (plChallanID <> -1) Then
                ls_sql += " AND ChallanId= " & plChallanID
            End If
            If Trim(psChallanType) <> "" Then
                ' psChallanType and psChallanCreatedBy are comma-separated lists placed into their
                ' IN clauses as given. The default of "-1" for the creator list means any creator.
                ls_sql += " AND ChallanType in(" & psChallanType & ")"
            End If

            If psChallanCreatedBy <> "-1" Then
                ls_sql += " AND PC.CreatorId in(" & psChallanCreatedBy & ")"
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = "01/01/1900"
            End If
            ' A To date in 1900 or earlier, which includes the default, is replaced with today.
            If pdtToDate.Year <= 1900 Then
                pdtToDate = Today
            End If
            ' The date range is applied only when the From date is after 1900. If the From date is
            ' left at its default and only a To date is passed, no date filter is added at all.
            If pdtFromDate.Year > 1900 Then
                ' GetDateRangeFilteration receives the column name ChallanDate together with the
                ' AND and BETWEEN keywords, and the text it returns is appended.
                ls_sql += GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If
            If miChallanStatus <> clsEnums.enChallanStatus.None Then
                ls_sql += " AND ChallanStatus =  " & miChallanStatus
            End If
            If Trim(mPaymentStatus) <> "" Then
                ls_sql += " AND PaymentStatus IN (" & mPaymentStatus & ")"
            End If
            If piDeptType <> "-1" Then
                ' Department type is the only filter bound as a parameter. The IN list holds that
                ' single string value, so the argument is compared as one value rather than split
                ' into several.
                ls_sql += " AND DeptType In (@DeptType)"
                loParams.Add("@DeptType", New DBParameter("@DeptType", DbType.String, piDeptType))
            End If
            ' When bChallanNoLike is False, the number must match exactly. When it is True, the
            ' number may appear anywhere in ChallanNo because % is placed on both sides, so "12"
            ' matches "A-123". Quotes are doubled in both cases.
            If bChallanNoLike = False Then
                If Trim(psChallanNo) <> "" Then
                    ls_sql += " AND ChallanNo ='" & Replace(psChallanNo, "'", "''") & "'"
                End If
            ElseIf bChallanNoLike = True Then
                If Trim(psChallanNo) <> "" Then
                    ls_sql += " AND ChallanNo LIKE '%" & Replace(psChallanNo, "'", "''") & "%'"
                End If
            End If
            If piFirmId > 0 Then
                ls_sql += " AND PC.FirmId =" & piFirmId
            End If
            If piConsultantId > 0 Then
                ls_sql += " AND PC.ConsultantId =" & piConsultantId
            End If
            If Trim(pspaymentResponse) <> "" Then
                ' pspaymentResponse is a comma-separated list for IsPaymentResponseStatus and is
                ' placed into the IN clause as given.
                ls_sql += " AND PC.IsPaymentResponseStatus In(" & pspaymentResponse & ")"
            End If
            ' Sorting works as in GetMyDetailByCHNo: a blank sort column falls back to ChallanId,
            ' and SortOrder.None adds no ORDER BY.
            psSortOnColumn = GetSortColumn(psSortOnColumn)
            If (Len(Trim(psSortOnColumn)) > 0) Then
                If SortBy = SortOrder.Ascending Then
                    ls_sql += " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    ls_sql += " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    ls_sql += " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    ls_sql += " order by ChallanId DESC"
                End If
            End If
            ' loParams stays empty unless the department filter was set, and it is passed in
            ' either case.
            dtResult = clsDataAccessFunctions.GetData(ls_sql.ToString, "", Nothing, "TCDataSource", loParams)

            Return dtResult
        Catch ex As Exception
            ' Logs the error and rethrows it unchanged to the caller.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetConsultantChallanList", ex.Message)
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Takes the same arguments as GetConsultantChallanList and builds a similar query, but
    ''' inner-joins RS_FirmDetail. A challan therefore appears only if its FirmID matches a firm
    ''' row.
    ''' </summary>
    Public Function GetFirmChallanList(Optional ByVal plChallanID As Long = -1, Optional ByVal psChallanType As String = "", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrder = SortOrder.Ascending, Optional ByVal mPaymentStatus As String = "", Optional ByVal piDeptType As String = "-1", Optional ByVal psChallanNo As String = "", Optional ByVal psChallanCreatedBy As String = "-1", Optional ByVal bChallanNoLike As Boolean = False, Optional ByVal piFirmId As Integer = 0, Optional ByVal piConsultantId As Integer = 0, Optional ByVal pspaymentResponse As String = "", Optional ByVal piOrgID As Integer = -1) As DataSet
        Dim ls_sql As String
        Dim dtResult As New DataSet
        Dim dtTemp1 As New DataSet
        Dim loParams As New SortedList
        Try
            ls_sql = "SELECT   ChallanId, PC.ProposalID, PC.CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                    " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                    " FileNo, Area, OwnerName, ArchitectName, PC.Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                    " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, " & _
                    " ValidityDate, PC.FirmId, " & vbCrLf & _
                    " FundType, ReferenceChallanID, IsAttemptedOnline, PC.ConsultantId, IsPaymentResponseStatus, PC.PaidAmount, PC.ChallanStage,PC.ULBCode,PC.IsCustomLogic,PC.IsFullPayReq,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor "
            ls_sql += " FROM B_ProposalChallans PC INNER Join RS_FirmDetail FD On  FD.Id=PC.FirmID  WHERE 1=1 "

            If (plChallanID <> -1) Then
                ls_sql += " AND ChallanId= " & plChallanID
            End If
            If Trim(psChallanType) <> "" Then
                ls_sql += " AND ChallanType in(" & psChallanType & ")"
            End If

            If psChallanCreatedBy <> "-1" Then
                ls_sql += " AND PC.CreatorId in(" & psChallanCreatedBy & ")"
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = "01/01/1900"
            End If
            If pdtToDate.Year <= 1900 Then
                pdtToDate = Today
            End If
            If pdtFromDate.Year > 1900 Then
                ls_sql += GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If
            If miChallanStatus <> clsEnums.enChallanStatus.None Then
                ls_sql += " AND ChallanStatus =  " & miChallanStatus
            End If
            If Trim(mPaymentStatus) <> "" Then
                ls_sql += " AND PaymentStatus IN (" & mPaymentStatus & ")"
            End If
            If piDeptType <> "-1" Then
                ls_sql += " AND DeptType In (@DeptType)"
                loParams.Add("@DeptType", New DBParameter("@DeptType", DbType.String, piDeptType))
            End If
            If bChallanNoLike = False Then
                If Trim(psChallanNo) <> "" Then
                    ls_sql += " AND ChallanNo ='" & Replace(psChallanNo, "'", "''") & "'"
                End If
            ElseIf bChallanNoLike = True Then
                If Trim(psChallanNo) <> "" Then
                    ls_sql += " AND ChallanNo LIKE '%" & Replace(psChallanNo, "'", "''") & "%'"
                End If
            End If
            If piFirmId > 0 Then
                ls_sql += " AND PC.FirmId =" & piFirmId
            End If
            ' Here the organisation filter tests the firm's OrgID rather than a person's.
            If piOrgID > 0 Then
                ls_sql += " AND FD.OrgID =" & piOrgID
            End If

            If Trim(pspaymentResponse) <> "" Then
                ls_sql += " AND PC.IsPaymentResponseStatus In(" & pspaymentResponse & ")"
            End If
            psSortOnColumn = GetSortColumn(psSortOnColumn)
            If (Len(Trim(psSortOnColumn)) > 0) Then
                If SortBy = SortOrder.Ascending Then
                    ls_sql += " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    ls_sql += " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    ls_sql += " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    ls_sql += " order by ChallanId DESC"
                End If
            End If
            dtResult = clsDataAccessFunctions.GetData(ls_sql.ToString, "", Nothing, "TCDataSource", loParams)

            Return dtResult
        Catch ex As Exception
            ' Unlike GetConsultantChallanList, the error is logged but not rethrown, so on failure
            ' the caller receives Nothing instead of a DataSet.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetConsultantChallanList", ex.Message)
        Finally
        End Try
    End Function
#End Region


End Class
