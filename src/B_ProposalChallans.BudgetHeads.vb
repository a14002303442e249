' Builds and runs SQL queries over challan records, their budget-head lines and receipts, and
' returns DataTables, DataSets, flags or sums to callers. Each public method assembles its SQL
' text from the arguments it is given. It then passes that text to clsDataAccessFunctions.GetData
' with a named data source, mostly "TCDataSource". When an exception occurs, the method logs it
' through clsFunctions.ErrorLog and falls through to its type's default (Nothing, False or zero);
' GetTotalBudgetHeadAmtById alone rethrows instead. Comma-separated ID lists from callers pass
' through the private ToNumberList before they reach an IN clause. None of these methods read
' instance fields, so they can be called in any order.
Imports RALNETEC.DataAccess
Imports RALNETEC.Verification
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic
Imports System
Partial Public Class B_ProposalChallans

#Region "Propertiesegion"

#End Region

    ''' <summary>
    ''' Returns the rows for one challan, joined to its template proposal and location, so the
    ''' caller gets owner, PAH and architect names plus a composed address line. The SQL dialect
    ''' depends on the data source type: the Oracle text concatenates with || and tests blanks with
    ''' a trimmed IS NULL, while the other text uses + and compares with ''. Both texts end with a
    ''' dangling "where" that the challan filter appended below completes.
    ''' </summary>
    Public Function GetChallanProposalDetail(ByVal plChallanID As Long) As System.Data.DataTable
        Dim lsSql As String
        Dim lodt As System.Data.DataTable

        Try
            ' UCase makes the comparison case-insensitive, so "oracle" also selects the first
            ' branch, and every other source type falls to Case Else.
            Select Case UCase(clsDataAccessFunctions.GetDataSourceType)
                Case "ORACLE"
                    ' This text returns BCP_NO (TempNo when BCPNo is blank) plus a separate BPNO
                    ' taken from the challan's FileNo. The other branch calls the same fallback
                    ' FileNo and has no BPNO, so callers that read columns by name get different
                    ' shapes per source. Each address part is added with its label only when
                    ' non-blank: for example, a TikaNo of 12 with every other number blank gives
                    ' the location name, " Survey NO: 12", then a single space for each blank
                    ' part.
                    lsSql = "SELECT  BPTP.ProposalID as ProposalID,BPTP.ArchitectTypeName as Architect_Name, BPTP.Casetype, BPTP.RevNo, BPTP.OwnerFname || ' ' || BPTP.OwnerMName || ' ' || BPTP.OwnerLName as Owner_Name," _
                    & vbCrLf & " BPTP.PahFname || ' ' || BPTP.PahMName || ' ' || BPTP.PahLName as PAH_Name,BPTC.DeptType," _
                    & vbCrLf & " Case When rtrim(ltrim(BPTP.BCPNo)) Is Null Then  BPTP.TempNo  Else BPTP.BCPNo end as BCP_NO,BPTC.FileNo as BPNO," _
                    & vbCrLf & " RL.LocationName || Case When rtrim(ltrim(BPTP.TikaNo)) Is Null Then  ' '  Else  ' Survey NO: ' || BPTP.TikaNo End " _
                    & vbCrLf & "|| Case When rtrim(ltrim(BPTP.HISSANO)) Is Null Then ' ' Else  ' Hissa NO: ' || BPTP.HISSANO End " _
                    & vbCrLf & "|| Case When rtrim(ltrim(BPTP.PlotNo)) Is Null Then ' ' Else + ' Plot NO: ' || BPTP.PlotNo  End " _
                    & vbCrLf & "|| Case When rtrim(ltrim(BPTP.FinalPlotNo)) Is Null Then ' ' Else  ' Final Plot NO: ' || BPTP.FinalPlotNo End " _
                    & vbCrLf & "|| Case When rtrim(ltrim(BPTP.CTSNo)) Is Null Then ' ' Else  ' CTS NO: ' || BPTP.CTSNo End as Address," _
                    & vbCrLf & " TotalAmountBySystem,TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt,BPTC.ChallanNo as ChallanNo, BPTC.ChallanDate as ChallanDate, ValidityDate, BPTC.PaidAmount, BPTC.ChallanStage,BPTC.ULBCode " _
                    & vbCrLf & " From B_ProposalChallans BPTC " _
                    & vbCrLf & " Left Outer JOIN ELLANO_TemplateProposals BPTP ON BPTP.ProposalId = BPTC.ProposalId  " _
                    & vbCrLf & " Left Outer JOIN " & clsFunctions.GetDatabaseName("DataSource") & "." & clsDataAccessFunctions.DBUser & "Record$location RL ON RL.LocationId = BPTP.Areacode  where "
                Case Else
                    ' With + concatenation, any NULL part makes the whole address NULL, for
                    ' example when the left join finds no location or TikaNo is NULL (NULL does
                    ' not match When ''). The outer Isnull therefore turns such an address into
                    ' ''.
                    lsSql = "SELECT  BPTP.ProposalID as ProposalID,BPTP.ArchitectTypeName as Architect_Name, BPTP.Casetype, BPTP.RevNo, BPTP.OwnerFname + ' ' + BPTP.OwnerMName + ' ' + BPTP.OwnerLName as Owner_Name," _
                    & vbCrLf & " BPTP.PahFname + ' ' + BPTP.PahMName + ' ' + BPTP.PahLName as PAH_Name,BPTC.DeptType, " _
                    & vbCrLf & " Case rtrim(ltrim(BPTP.BCPNo))  When '' Then  BPTP.TempNo  Else BPTP.BCPNo end as FileNo , " _
                    & vbCrLf & " Isnull(RL.LocationName + Case rtrim(ltrim(BPTP.TikaNo)) When '' Then  ''  Else + ' Survey NO: ' + BPTP.TikaNo End " _
                    & vbCrLf & "+ Case rtrim(ltrim(BPTP.HISSANO)) When '' Then '' Else + ' Hissa NO: '+ BPTP.HISSANO End " _
                    & vbCrLf & "+ Case rtrim(ltrim(BPTP.PlotNo)) When '' Then '' Else + ' Plot NO: '+ BPTP.PlotNo  End " _
                    & vbCrLf & "+ Case rtrim(ltrim(BPTP.FinalPlotNo)) When '' Then '' Else + ' Final Plot NO: '+ BPTP.FinalPlotNo End " _
                    & vbCrLf & "+ Case rtrim(ltrim(BPTP.CTSNo)) When '' Then '' Else + ' CTS NO: '+ BPTP.CTSNo End,'') as Address," _
                    & vbCrLf & " TotalAmountBySystem,TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt,BPTC.ChallanNo as ChallanNo, BPTC.ChallanDate as ChallanDate, ValidityDate, BPTC.PaidAmount, BPTC.ChallanStage,BPTC.ULBCode " _
                    & vbCrLf & " from B_ProposalChallans BPTC " _
                    & vbCrLf & " Left Outer JOIN ELLANO_TemplateProposals BPTP ON BPTP.ProposalId = BPTC.ProposalId  " _
                    & vbCrLf & " Left Outer JOIN " & clsFunctions.GetDatabaseName("DataSource") & "." & clsDataAccessFunctions.DBUser & "Record$location RL ON RL.LocationId = BPTP.Areacode  where "

            End Select
            ' plChallanID is a Long, so only digits are appended; for example, 57 completes the
            ' statement as "where  BPTC.ChallanID = 57".
            lsSql = lsSql & " BPTC.ChallanID = " & plChallanID

            ' Only the first table of the returned DataSet is kept.
            lodt = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lodt
        Catch ex As Exception
            ' After logging, control leaves the function without a Return, so the caller receives
            ' Nothing rather than an exception.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalChallans", "GetChallanProposalDetail", ex.Message)
        Finally
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Starts from the always-true "Where 1=1" so that each optional filter can be appended with
    ''' AND in any combination. Each default (0 or -1, All, None, an empty string, 1/1/1900) means
    ''' no filter. With every argument left at its default, the query returns each challan that
    ''' joins to a project detail and a message, ordered by ChallanId ascending.
    ''' </summary>
    Public Function GetChallanByApplicantId(Optional ByVal plProposalID As Long = 0, Optional ByVal plApplicantId As Long = -1, Optional ByVal plChallanID As Long = -1, Optional ByVal psChallanType As clsEnums.enChallanType = clsEnums.enChallanType.All, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As System.Windows.Forms.SortOrder = Windows.Forms.SortOrder.Ascending, Optional ByVal mPaymentStatus As clsEnums.enPaymentStatus = clsEnums.enPaymentStatus.None, Optional ByVal piDeptType As String = "-1", Optional ByVal psChallanNo As String = "", Optional ByVal plMsgSrcId As Integer = -1, Optional ByVal piOrgID As Integer = -1, Optional ByVal psPaymentStatus As String = "", Optional ByVal penChallanStage As clsEnums.enChallanStage = clsEnums.enChallanStage.All) As System.Data.DataSet
        Dim strSQL As String
        Dim loDs As New System.Data.DataSet
        Try

            ' Because these are inner joins, a challan with no B_ProjectDetails row, or whose
            ' project's docId has no message, is never listed. FileNo falls back to TempNo only
            ' when FileNo is the empty string; a NULL FileNo stays NULL.
            strSQL = "SELECT  " _
            & " ChallanId, PC.ProposalID as ProposalID , CreatedOn, LastModifiedOn, CreatorClsId, " _
            & vbCrLf & " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " _
            & vbCrLf & " CASE BP.FileNo  WHEN '' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo, Area, PC.OwnerName as OwnerName , ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " _
            & vbCrLf & " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, ValidityDate, PC.PaidAmount, PC.ChallanStage,PC.ULBCode,PC.IsCustomLogic,PC.IsFullPayReq " _
            & " FROM B_ProposalChallans PC Inner Join B_ProjectDetails BP On BP.ProposalID=PC.ProposalID " _
            & " INNER JOIN message Msg On Msg.MsgId=BP.docId " _
            & " Where 1=1 "

            ' The organisation and proposal IDs filter only when positive, whereas the message
            ' source, challan and applicant IDs use <> -1, so passing 0 for those still filters on
            ' 0.
            If piOrgID > 0 Then strSQL = strSQL & " AND BP.OrgID= " & piOrgID

            If plProposalID > 0 Then strSQL = strSQL & " AND PC.ProposalID= " & plProposalID

            If plMsgSrcId <> -1 Then strSQL = strSQL & " AND Msg.MsgSrcId= " & plMsgSrcId

            If plChallanID <> -1 Then strSQL = strSQL & " AND ChallanId= " & plChallanID

            If plApplicantId <> -1 Then
                strSQL = strSQL & " AND BP.ApplicantId= " & plApplicantId
            End If

            If psChallanType <> clsEnums.enChallanType.All Then
                ' CInt yields the enum's number, so this one-element IN list behaves like an
                ' equality test.
                strSQL = strSQL & " AND ChallanType in(" & CInt(psChallanType) & ")"
            End If

            If penChallanStage <> clsEnums.enChallanStage.All Then
                ' For an Integer-backed enum, GetHashCode returns its numeric value, which is the
                ' number the SQL compares against.
                strSQL = strSQL & " AND ChallanStage = " & penChallanStage.GetHashCode
            End If

            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = "01/01/1900"
            ' An end date left at or before 1900 becomes today, so a start date given alone
            ' filters from that start up to today.
            If pdtToDate.Year <= 1900 Then pdtToDate = System.DateTime.Today
            ' The range is applied only when the start year is after 1900, so an end date passed
            ' without a start date has no effect. The clause text itself comes from
            ' mdlFunctions.GetDateRangeFilteration.
            If pdtFromDate.Year > 1900 Then strSQL = strSQL & mdlFunctions.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")

            If miChallanStatus <> clsEnums.enChallanStatus.None Then
                strSQL = strSQL & " AND ChallanStatus =  " & CInt(miChallanStatus)
            End If

            ' Multiple means the statuses come from psPaymentStatus as a comma-separated list; for
            ' example, "0, 2,x" becomes "PaymentStatus in (0,2)". A blank list adds no payment
            ' filter.
            If mPaymentStatus = clsEnums.enPaymentStatus.Multiple Then

                If Not Trim(psPaymentStatus) = "" Then
                    strSQL = strSQL & " AND PaymentStatus in (" & ToNumberList(psPaymentStatus) & ")"
                End If

            ElseIf mPaymentStatus <> clsEnums.enPaymentStatus.None Then

                ' Asking for either UnPaid or Partially_Paid returns challans in both statuses.
                If mPaymentStatus = clsEnums.enPaymentStatus.UnPaid OrElse mPaymentStatus = clsEnums.enPaymentStatus.Partially_Paid Then
                    strSQL = strSQL & " AND PaymentStatus IN (" & clsEnums.enPaymentStatus.UnPaid.GetHashCode & ", " & clsEnums.enPaymentStatus.Partially_Paid.GetHashCode & ")"
                Else
                    strSQL = strSQL & " AND PaymentStatus = " & mPaymentStatus.GetHashCode
                End If

            End If

            ' piDeptType is placed inside one quoted literal, and doubling apostrophes keeps an
            ' embedded quote inside it. As a result, "A,B" matches the single value 'A,B', not two
            ' departments.
            If piDeptType <> "-1" Then
                strSQL = strSQL & " AND DeptType In ('" & Replace(piDeptType, "'", "''") & "')"
            End If

            If Trim(psChallanNo) <> "" Then
                strSQL = strSQL & " AND ChallanNo ='" & Replace(psChallanNo, "'", "''") & "'"
            End If

            ' A custom sort is used only when the text is one or more comma-separated identifiers
            ' made of letters, digits, underscores and dots, such as "PC.ChallanNo, Challandate".
            ' Anything else falls back to ChallanId. A SortBy of None adds no ORDER BY in either
            ' branch.
            If Len(Trim(psSortOnColumn)) > 0 AndAlso System.Text.RegularExpressions.Regex.IsMatch(Trim(psSortOnColumn), "^[A-Za-z_][A-Za-z0-9_.]*(\s*,\s*[A-Za-z_][A-Za-z0-9_.]*)*$") Then
                If SortBy = Windows.Forms.SortOrder.Ascending Then
                    strSQL = strSQL & " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = Windows.Forms.SortOrder.Descending Then
                    strSQL = strSQL & " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = Windows.Forms.SortOrder.Ascending Then
                    strSQL = strSQL & " order by ChallanId ASC"
                ElseIf SortBy = Windows.Forms.SortOrder.Descending Then
                    strSQL = strSQL & " order by ChallanId DESC"
                End If
            End If

            loDs = clsDataAccessFunctions.GetData(strSQL.ToString, "", Nothing, "TCDataSource", Nothing)

            Return loDs
        Catch ex As Exception
            ' The log names this method GetChallanRecordByApplicant, and the caller receives
            ' Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalChallans", "GetChallanRecordByApplicant", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns True when any challan of the proposal has a head line for the given budget head with
    ''' a positive AmountByAuthority. Lines with zero or negative amounts are ignored, and payment
    ''' status plays no part.
    ''' </summary>
    Function ChkChallanbyBudgetHeadId(ByVal piProposalID As Integer, ByVal piBudgetHeadId As Integer) As Boolean
        Dim strSQL As String
        Dim loDs As New System.Data.DataSet
        Dim mbChkCon As Boolean = False
        Try

            strSQL = " Select CH.ChallanID From B_ProposalChallans PC Inner Join B_ProposalChallanHeads CH On CH.ChallanID=PC.ChallanID " _
                    & " Where CH.AmountByAuthority > 0 And PC.ProposalId=" & piProposalID & " And CH.BudgetID=" & piBudgetHeadId
            loDs = clsDataAccessFunctions.GetData(strSQL, "", Nothing, "TCDataSource", Nothing)
            If loDs.Tables(0).Rows.Count > 0 Then
                mbChkCon = True
            Else
                mbChkCon = False
            End If

            Return mbChkCon
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalChallans", "ChkChallanbyBudgetHeadId", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns True when at least one challan of the proposal has PaymentStatus 1, 2, 3 or 4. It
    ''' reads from the "DataSource" connection rather than "TCDataSource".
    ''' </summary>
    Function CheckAllPaidChallan(ByVal piProposalId As Integer) As Boolean
        Dim lsSQL As String
        Dim liChallanCount As Integer
        Dim lbFlag As Boolean
        Try

            lsSQL = "SELECT COUNT(*) as ChallanCount FROM B_ProposalChallans WHERE PaymentStatus IN (1,2,3,4) And ProposalId =" & piProposalId
            ' COUNT(*) always yields exactly one row, so Rows(0) exists even for a proposal with
            ' no challans, which gives 0 and therefore False.
            liChallanCount = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", Nothing).Tables(0).Rows(0).Item("ChallanCount")
            If liChallanCount > 0 Then
                lbFlag = True
            Else
                lbFlag = False
            End If

            Return lbFlag

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "CheckAllPaidChallan", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums AmountByAuthority per ChallanNo over head lines whose budget ID is in psBudgetID,
    ''' limited to the proposal's challans with PaymentStatus above 0. For example, heads of 100 and
    ''' 50 on one challan give a single row of 150.
    ''' </summary>
    Function GetChallanBudgetHeadById(ByVal psBudgetID As String, ByVal piProposalId As Integer) As System.Data.DataSet
        Dim loDs As System.Data.DataSet
        Dim temp As New System.Collections.ArrayList
        Dim strSql As New System.Text.StringBuilder

        Try
            strSql.Append(" Select Sum(AmountByAuthority) as AmountByAuthority, ChallanNo ") _
            .Append(" From B_ProposalChallanHeads CH Inner Join B_ProposalChallans PC ON CH.ChallanId=PC.ChallanId Where PaymentStatus > 0 ")
            ' psBudgetID is a comma-separated list that ToNumberList reduces to integer tokens.
            strSql.Append(" AND BudgetID IN ( ").Append(ToNumberList(psBudgetID)).Append(")")
            strSql.Append(" AND ProposalId IN ( ").Append(piProposalId).Append(")")
            strSql.Append(" Group By ChallanNo ")
            loDs = clsDataAccessFunctions.GetData(strSql.ToString(), "", Nothing, "TCDataSource", Nothing)
            Return loDs
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetChallanBudgetHeadById", ex.Message)
        Finally
            If Not loDs Is Nothing Then loDs.Dispose()
            loDs = Nothing
            strSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one total of AmountByAuthority across all of the proposal's challans for the given
    ''' budget heads. Isnull makes the sum 0 instead of NULL when no line matches, so the value
    ''' still converts to Double.
    ''' </summary>
    Function GetTotalBudgetHeadAmtById(ByVal psBudgetID As String, ByVal piProposalId As Integer, Optional ByVal psPaymentStatus As String = "") As Double
        Dim loDs As System.Data.DataSet
        Dim temp As New System.Collections.ArrayList
        Dim strSql As New System.Text.StringBuilder

        Try
            strSql.Append(" Select Isnull(Sum(AmountByAuthority),0) as AmountByAuthority ") _
            .Append(" From B_ProposalChallanHeads CH Inner Join B_ProposalChallans PC ON CH.ChallanId=PC.ChallanId Where BudgetID IN ( ").Append(ToNumberList(psBudgetID)).Append(")")
            strSql.Append(" AND ProposalId IN ( ").Append(piProposalId).Append(")")

            ' A status list such as "1,2" gives "PaymentStatus IN ( 1,2)"; a blank list means any
            ' status above zero.
            If Not Trim(psPaymentStatus) = "" Then
                strSql.Append(" AND PaymentStatus IN ( ").Append(ToNumberList(psPaymentStatus)).Append(")")
            Else
                strSql.Append(" AND PaymentStatus > 0 ")
            End If

            loDs = clsDataAccessFunctions.GetData(strSql.ToString(), "", Nothing, "TCDataSource", Nothing)

            ' An aggregate without GROUP BY returns a single row, so the first branch is the one
            ' normally taken.
            If loDs.Tables(0).Rows.Count > 0 Then
                Return loDs.Tables(0).Rows(0).Item("AmountByAuthority")
            Else
                Return 0
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetTotalBudgetHeadAmtById", ex.Message)
            ' Unlike the other queries here, the error is rethrown after logging, so callers see
            ' the failure rather than a zero total.
            Throw
        Finally
            If Not loDs Is Nothing Then loDs.Dispose()
            loDs = Nothing
            strSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists every challan of the proposals whose BCPNO or TEMPNO equals psFileNo, newest proposal
    ''' first, with status, payment-mode and receipt details. The receipt join is an outer join, so
    ''' a challan with two receipts appears twice. A challan with no receipt appears once, with an
    ''' empty receipt number, 1/1/1900 date, 0 amount and '-' mode.
    ''' </summary>
    Function GetChallanList(ByVal psFileNo As String) As System.Data.DataSet
        Dim loDs As System.Data.DataSet
        Dim temp As New System.Collections.ArrayList
        Dim strSql As New System.Text.StringBuilder

        Try
            ' The CASE expressions turn the stored codes into text in SQL; any code not listed,
            ' and a missing receipt mode (-1), shows as '-'.
            strSql.Append(" Select BP.ProposalId, CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo , CaseType, InwardDate, ChallanNo,  ") _
                .Append(" C.ChallanId, C.IsFullPayReq, Challandate, CASE ChallanStatus WHEN 0 THEN 'Draft' WHEN 1 THEN 'Publish' Else '-' End as ChallanStatus, ChallanType, ") _
                .Append(" CASE PaymentStatus WHEN 0 THEN 'UnPaid' WHEN 1 THEN 'Paid' WHEN 2 THEN 'Partially Paid' WHEN 3 THEN 'Reconcilation' Else '-' End as PaymentStatus, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, ") _
                .Append(" TotalAmountBySystem  , Isnull(RC.ReceiptNo,'') as ReceiptNo, Isnull(RC.PaymentDate,'01/01/1900') as PaymentDate, ") _
                .Append(" CASE Isnull(RC.PaymentMode,-1) WHEN '1' THEN 'Cash' WHEN '2' THEN 'cheque' WHEN '3' THEN 'MR' WHEN '4' THEN 'DD' WHEN '5' THEN 'BG' ") _
                .Append(" WHEN '6' THEN 'Online' WHEN '7' THEN 'RTGS_NEFT' WHEN '8' THEN 'MutltiModes' WHEN '9' THEN 'MultiBankTransactions' WHEN '10' THEN 'Payorder' Else '-' End as PaymentMode, ") _
                .Append(" Isnull(RC.PaymentAmount,0) as PaymentAmount, Isnull(RC.PayOrderNo,'') as PayOrderNo, ") _
                .Append(" Isnull(RC.BankName,'') as BankName, Isnull(RC.BranchName,'') as BranchName, C.PaidAmount, C.ChallanStage,C.ULBCode,C.IsCustomLogic,C.IsFullPayReq,C.InstallmentStatus,C.DeptCode,C.IsExemptApplied,C.ExemptedAmt,C.Remarks,C.IsAmtTransferable,C.IsDemandFor ") _
                .Append(" From ELLANO_TemplateProposals BP Inner Join B_ProposalChallans C On BP.ProposalID=C.ProposalID ") _
                .Append(" Left Outer Join B_ProposalChallanReceipt RC On RC.ChallanId=C.ChallanId ")
            ' The same escaped value is matched against both numbers, so a proposal is found by
            ' either its permanent or its temporary number.
            strSql.Append(" Where ( BP.BCPNO ='" & Replace(psFileNo, "'", "''") & "' OR  BP.TEMPNO ='" & Replace(psFileNo, "'", "''") & "') ")
            strSql.Append(" Order By BP.ProposalId DESC")
            loDs = clsDataAccessFunctions.GetData(strSql.ToString(), "", Nothing, "TCDataSource", Nothing)
            Return loDs
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetChallanList", ex.Message)
        Finally
            If Not loDs Is Nothing Then loDs.Dispose()
            loDs = Nothing
            strSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits psList on commas, strips spaces and single quotes from each token, and keeps only
    ''' tokens that parse as Long, rewritten in plain form; for example, "'5', 07,abc" becomes
    ''' "5,7". Duplicates are kept, an empty input gives "", and psList must not be Nothing because
    ''' Split is called on it directly.
    ''' </summary>
    Private Function ToNumberList(ByVal psList As String) As String
        Dim loItems As New System.Collections.Generic.List(Of String)
        Dim llValue As Long
        For Each lsItem As String In psList.Split(","c)
            If Long.TryParse(Trim(lsItem).Trim("'"c), llValue) Then loItems.Add(llValue.ToString())
        Next
        Return String.Join(",", loItems.ToArray())
    End Function

End Class
