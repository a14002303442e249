#Region "Imports"
Imports System.Text
Imports System.Windows.Forms
Imports RALNETEC.DataAccess
#End Region

Partial Public Class B_ProposalChallans

#Region "Constants"
    ''' <summary>
    ''' Two-state reconciliation flag: 0 means not reconciled, 1 means reconciled.
    ''' </summary>
    Enum enReconsileState
        NotReconsile = 0
        Reconsile = 1
    End Enum
    ''' <summary>
    ''' Governs whether a published challan may be saved with zero totals.
    ''' updateChallanWithNoTransaction writes such a challan only under ZeroOrLessThen (1) and
    ''' refuses it under GreaterThenZero (0).
    ''' </summary>
    Enum enAmountCanbe
        ZeroOrLessThen = 1
        GreaterThenZero = 0
    End Enum
    ''' <summary>
    ''' Payment response states run from 0 (None) to 3 (Success), with 1 for not initialised and 2
    ''' for failed.
    ''' </summary>
    Enum enPaymentResponse
        None = 0
        Notinitialise = 1
        Failed = 2
        Success = 3
    End Enum
#End Region

#Region "Declarations"
#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns display-ready rows for one proposal's challans, with status and payment-mode codes
    ''' already turned into text. bNewProposalTable chooses the proposal table. False reads
    ''' ELLANO_TemplateProposals, using BCPNO and including InwardDate. True reads B_ProjectDetails,
    ''' using FileNo and no InwardDate column. On an exception it logs and returns Nothing.
    ''' </summary>
    Public Function GetChallanListbyDeptIDs(ByVal piProposalId As Integer, Optional ByVal psDeptID As String = "", Optional ByVal bNewProposalTable As Boolean = False) As DataSet
        Dim strSQL As String
        Dim objDs As DataSet
        Dim stBuilder As New System.Text.StringBuilder
        Try

            If bNewProposalTable = False Then
                ' When the file number is a single space, the temporary number is shown instead.
                ' For example, BCPNO ' ' with TempNo 'T-12' gives FileNo 'T-12'. A challan without
                ' a receipt gets PaymentMode -1, shown as '-', an amount of 0 and a date of
                ' 01/01/1900.
                stBuilder.Append(" Select Distinct BP.ProposalId, CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo , CaseType, InwardDate, ChallanNo,  " _
                             ).Append(" C.ChallanId, C.IsFullPayReq, Challandate, CASE ChallanStatus WHEN 0 THEN 'Draft' WHEN 1 THEN 'Publish' Else '-' End as ChallanStatus, ChallanType, " _
                             ).Append(" CASE PaymentStatus WHEN 0 THEN 'UnPaid' WHEN 1 THEN 'Paid' WHEN 2 THEN 'Partially Paid' WHEN 3 THEN 'Reconcilation' Else '-' End as PaymentStatus, TotalAmountByAuthority,C.GrossAmount,C.AvblForAdjustment,C.AdjustedAmt, " _
                             ).Append(" TotalAmountBySystem  , Isnull(RC.ReceiptNo,'') as ReceiptNo, Isnull(RC.PaymentDate,'01/01/1900') as PaymentDate, " _
                             ).Append(" CASE Isnull(RC.PaymentMode,-1) WHEN '1' THEN 'Cash' WHEN '2' THEN 'cheque' WHEN '3' THEN 'MR' WHEN '4' THEN 'DD' WHEN '5' THEN 'BG' " _
                             ).Append(" WHEN '6' THEN 'Online' WHEN '7' THEN 'RTGS_NEFT' WHEN '8' THEN 'MutltiModes' WHEN '9' THEN 'MultiBankTransactions' WHEN '10' THEN 'Payorder' Else '-' End as PaymentMode, " _
                             ).Append(" Isnull(RC.PaymentAmount,0) as PaymentAmount, Isnull(RC.PayOrderNo,'') as PayOrderNo, " _
                             ).Append(" Isnull(RC.BankName,'') as BankName, Isnull(RC.BranchName,'') as BranchName, CH.PaidAmount, C.ChallanStage,C.ULBCode,C.IsCustomLogic,C.IsFullPayReq,C.InstallmentStatus,C.DeptCode,C.IsExemptApplied,C.ExemptedAmt,C.Remarks,C.IsAmtTransferable,C.IsDemandFor " _
                             ).Append(" From ELLANO_TemplateProposals BP Inner Join B_ProposalChallans C On BP.ProposalID=C.ProposalID " _
                             ).Append(" Left Outer Join B_ProposalChallanReceipt RC On RC.ChallanId=C.ChallanId " _
                             ).Append(" Left Outer Join B_ProposalChallanHeads CH On CH.ChallanId=C.ChallanId " _
                             ).Append(" Left Outer Join B_MstBudgetHeads BH on BH.ID = CH.BudgetID ")
                ' Because receipts and heads are left-joined, a challan with two receipts and
                ' three heads can give up to six rows. DISTINCT removes only rows identical in
                ' every selected column, and CH.PaidAmount can differ from head to head.
                stBuilder.Append(" Where BP.ProposalId =" & piProposalId)

                If Trim(psDeptID) <> "" Then
                    ' psDeptID is placed verbatim inside IN (...), so it must be a comma-separated
                    ' list of department ids such as 3,7. A row whose head has no matching budget
                    ' head gets a null DeptID and fails the IN test, so the filter keeps only
                    ' challans with a head in those departments.
                    stBuilder.Append(" AND BH.DeptID In (" & psDeptID).Append(")")
                End If
            Else
                stBuilder.Append(" Select Distinct BP.ProposalId, CASE BP.FileNo  WHEN ' ' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo , CaseType, ChallanNo,  " _
                             ).Append(" C.ChallanId, C.IsFullPayReq, Challandate, CASE ChallanStatus WHEN 0 THEN 'Draft' WHEN 1 THEN 'Publish' Else '-' End as ChallanStatus, ChallanType, " _
                             ).Append(" CASE PaymentStatus WHEN 0 THEN 'UnPaid' WHEN 1 THEN 'Paid' WHEN 2 THEN 'Partially Paid' WHEN 3 THEN 'Reconcilation' Else '-' End as PaymentStatus, TotalAmountByAuthority,C.GrossAmount,C.AvblForAdjustment,C.AdjustedAmt, " _
                             ).Append(" TotalAmountBySystem  , Isnull(RC.ReceiptNo,'') as ReceiptNo, Isnull(RC.PaymentDate,'01/01/1900') as PaymentDate, " _
                             ).Append(" CASE Isnull(RC.PaymentMode,-1) WHEN '1' THEN 'Cash' WHEN '2' THEN 'cheque' WHEN '3' THEN 'MR' WHEN '4' THEN 'DD' WHEN '5' THEN 'BG' " _
                             ).Append(" WHEN '6' THEN 'Online' WHEN '7' THEN 'RTGS_NEFT' WHEN '8' THEN 'MutltiModes' WHEN '9' THEN 'MultiBankTransactions' WHEN '10' THEN 'Payorder' Else '-' End as PaymentMode, " _
                             ).Append(" Isnull(RC.PaymentAmount,0) as PaymentAmount, Isnull(RC.PayOrderNo,'') as PayOrderNo, " _
                             ).Append(" Isnull(RC.BankName,'') as BankName, Isnull(RC.BranchName,'') as BranchName, CH.PaidAmount, C.ChallanStage,C.ULBCode,C.IsCustomLogic,C.IsFullPayReq,C.InstallmentStatus,C.DeptCode,C.IsExemptApplied,C.ExemptedAmt,C.Remarks,C.IsAmtTransferable,C.IsDemandFor " _
                             ).Append(" From B_ProjectDetails BP Inner Join B_ProposalChallans C On BP.ProposalID=C.ProposalID " _
                            ).Append(" Left Outer Join B_ProposalChallanReceipt RC On RC.ChallanId=C.ChallanId " _
                            ).Append(" Left Outer Join B_ProposalChallanHeads CH On CH.ChallanId=C.ChallanId " _
                            ).Append(" Left Outer Join B_MstBudgetHeads BH on BH.ID = CH.BudgetID ")
                stBuilder.Append(" Where BP.ProposalId =" & piProposalId)

                If Trim(psDeptID) <> "" Then
                    ' Same department filter as the other branch, with the same rule that psDeptID
                    ' is a ready-made comma-separated id list.
                    stBuilder.Append(" AND BH.DeptID In (" & psDeptID).Append(")")
                End If
            End If

            ' Ordering by proposal and then challan keeps all rows of one challan next to each
            ' other for display.
            stBuilder.Append(" Order By BP.ProposalId, C.ChallanId ")

            objDs = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(stBuilder.ToString, "", Nothing, "TCDataSource", Nothing)
            Return objDs

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetChallanListbyDeptIDs", ex.Message)
            ' The Finally block clears objDs only after Return has already handed the DataSet to
            ' the caller. Only the error path, which has no Return, yields Nothing.
            If objDs IsNot Nothing Then objDs.Dispose()
        Finally
            objDs = Nothing
            stBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the same query as GetChallanListbyDeptIDs with one extra column, InsDetail. It comes
    ''' from the database function GetUnPaidInstallment for each challan and is shown as a single
    ''' space when that function gives null. Filters, ordering and error handling are the same.
    ''' </summary>
    Public Function GetChallanListbyDepartmentID(ByVal piProposalId As Integer, Optional ByVal psDeptID As String = "", Optional ByVal bNewProposalTable As Boolean = False) As DataSet
        Dim strSQL As String
        Dim objDs As DataSet
        Dim stBuilder As New System.Text.StringBuilder

        Try

            If bNewProposalTable = False Then
                ' This branch reads ELLANO_TemplateProposals and includes InwardDate. The Else
                ' branch reads B_ProjectDetails and omits InwardDate.
                stBuilder.Append(" Select Distinct BP.ProposalId, CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo , CaseType, InwardDate, ChallanNo,  " _
                             ).Append(" C.ChallanId, C.IsFullPayReq, Challandate, CASE ChallanStatus WHEN 0 THEN 'Draft' WHEN 1 THEN 'Publish' Else '-' End as ChallanStatus, ChallanType, " _
                             ).Append(" CASE PaymentStatus WHEN 0 THEN 'UnPaid' WHEN 1 THEN 'Paid' WHEN 2 THEN 'Partially Paid' WHEN 3 THEN 'Reconcilation' Else '-' End as PaymentStatus, TotalAmountByAuthority,C.GrossAmount,C.AvblForAdjustment,C.AdjustedAmt, " _
                             ).Append(" TotalAmountBySystem  , Isnull(RC.ReceiptNo,'') as ReceiptNo, Isnull(RC.PaymentDate,'01/01/1900') as PaymentDate, " _
                             ).Append(" CASE Isnull(RC.PaymentMode,-1) WHEN '1' THEN 'Cash' WHEN '2' THEN 'cheque' WHEN '3' THEN 'MR' WHEN '4' THEN 'DD' WHEN '5' THEN 'BG' " _
                             ).Append(" WHEN '6' THEN 'Online' WHEN '7' THEN 'RTGS_NEFT' WHEN '8' THEN 'MutltiModes' WHEN '9' THEN 'MultiBankTransactions' WHEN '10' THEN 'Payorder' Else '-' End as PaymentMode, " _
                             ).Append(" Isnull(RC.PaymentAmount,0) as PaymentAmount, Isnull(RC.PayOrderNo,'') as PayOrderNo, Isnull(GetUnPaidInstallment(C.ChallanId),' ') as InsDetail, " _
                             ).Append(" Isnull(RC.BankName,'') as BankName, Isnull(RC.BranchName,'') as BranchName, CH.PaidAmount, C.ChallanStage,C.ULBCode,C.IsCustomLogic,C.IsFullPayReq,C.InstallmentStatus,C.DeptCode,C.IsExemptApplied,C.ExemptedAmt,C.Remarks,C.IsAmtTransferable,C.IsDemandFor " _
                             ).Append(" From ELLANO_TemplateProposals BP Inner Join B_ProposalChallans C On BP.ProposalID=C.ProposalID " _
                             ).Append(" Left Outer Join B_ProposalChallanReceipt RC On RC.ChallanId=C.ChallanId " _
                             ).Append(" Left Outer Join B_ProposalChallanHeads CH On CH.ChallanId=C.ChallanId " _
                             ).Append(" Left Outer Join B_MstBudgetHeads BH on BH.ID = CH.BudgetID ")
                stBuilder.Append(" Where BP.ProposalId =" & piProposalId)

                If Trim(psDeptID) <> "" Then
                    stBuilder.Append(" AND BH.DeptID In (" & psDeptID).Append(")")
                End If
            Else
                stBuilder.Append(" Select Distinct BP.ProposalId, CASE BP.FileNo  WHEN ' ' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo , CaseType, ChallanNo,  " _
                             ).Append(" C.ChallanId, C.IsFullPayReq, Challandate, CASE ChallanStatus WHEN 0 THEN 'Draft' WHEN 1 THEN 'Publish' Else '-' End as ChallanStatus, ChallanType, " _
                             ).Append(" CASE PaymentStatus WHEN 0 THEN 'UnPaid' WHEN 1 THEN 'Paid' WHEN 2 THEN 'Partially Paid' WHEN 3 THEN 'Reconcilation' Else '-' End as PaymentStatus, TotalAmountByAuthority,C.GrossAmount,C.AvblForAdjustment,C.AdjustedAmt, " _
                             ).Append(" TotalAmountBySystem  , Isnull(RC.ReceiptNo,'') as ReceiptNo, Isnull(RC.PaymentDate,'01/01/1900') as PaymentDate, " _
                             ).Append(" CASE Isnull(RC.PaymentMode,-1) WHEN '1' THEN 'Cash' WHEN '2' THEN 'cheque' WHEN '3' THEN 'MR' WHEN '4' THEN 'DD' WHEN '5' THEN 'BG' " _
                             ).Append(" WHEN '6' THEN 'Online' WHEN '7' THEN 'RTGS_NEFT' WHEN '8' THEN 'MutltiModes' WHEN '9' THEN 'MultiBankTransactions' WHEN '10' THEN 'Payorder' Else '-' End as PaymentMode, " _
                             ).Append(" Isnull(RC.PaymentAmount,0) as PaymentAmount, Isnull(RC.PayOrderNo,'') as PayOrderNo, Isnull(GetUnPaidInstallment(C.ChallanId),' ') as InsDetail,  " _
                             ).Append(" Isnull(RC.BankName,'') as BankName, Isnull(RC.BranchName,'') as BranchName, CH.PaidAmount, C.ChallanStage,C.ULBCode,C.IsCustomLogic,C.IsFullPayReq,C.InstallmentStatus,C.DeptCode,C.IsExemptApplied,C.ExemptedAmt,C.Remarks,C.IsAmtTransferable,C.IsDemandFor " _
                             ).Append(" From B_ProjectDetails BP Inner Join B_ProposalChallans C On BP.ProposalID=C.ProposalID " _
                            ).Append(" Left Outer Join B_ProposalChallanReceipt RC On RC.ChallanId=C.ChallanId " _
                            ).Append(" Left Outer Join B_ProposalChallanHeads CH On CH.ChallanId=C.ChallanId " _
                            ).Append(" Left Outer Join B_MstBudgetHeads BH on BH.ID = CH.BudgetID ")
                stBuilder.Append(" Where BP.ProposalId =" & piProposalId)

                If Trim(psDeptID) <> "" Then
                    stBuilder.Append(" AND BH.DeptID In (" & psDeptID).Append(")")
                End If
            End If

            stBuilder.Append(" Order By BP.ProposalId, C.ChallanId ")

            objDs = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(stBuilder.ToString, "", Nothing, "TCDataSource", Nothing)
            Return objDs


        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetChallanListbyDepartmentID", ex.Message)
            If objDs IsNot Nothing Then objDs.Dispose()
        Finally
            objDs = Nothing
            stBuilder = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads a proposal's challans, filtered by type, number, status and optionally a single
    ''' ChallanId, and copies the first returned row into this instance through Ini_Challan. With no
    ''' rows, the instance is left unchanged. Returns the DataSet, or Nothing after a logged
    ''' exception. The miChallanStatus parameter hides the field of the same name inside this
    ''' method.
    ''' </summary>
    Public Function GetMyDetailByProposalID(ByVal plProposalID As Long _
                                           , Optional ByVal psChallanType As clsEnums.enChallanType = clsEnums.enChallanType.All _
                                           , Optional ByVal psChallanNo As String = "ALL" _
                                           , Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None _
                                           , Optional ByVal psSortOnColumn As String = "" _
                                           , Optional ByVal SortBy As SortOrder = SortOrder.Ascending _
                                           , Optional ByVal plChallanID As Integer = 0)

        Dim strSQL As String
        Dim dsChallan As New DataSet

        Try

            ' The condition 1=1 lets every later filter be appended with a leading AND, whichever
            ' of them apply.
            strSQL = "SELECT * FROM B_ProposalChallans WHERE 1=1 "

            strSQL = strSQL & " AND ProposalID= " & plProposalID

            ' A positive plChallanID narrows the result to one challan, so the row loaded below is
            ' exactly that challan.
            If plChallanID > 0 Then   'to read the single record in Editing case
                strSQL = strSQL & " AND ChallanId= " & plChallanID
            End If

            ' enChallanType.All adds no type condition. Any other value is written as its integer
            ' code.
            If psChallanType <> clsEnums.enChallanType.All Then
                strSQL = strSQL & " AND ChallanType in(" & CInt(psChallanType) & ")"
            End If
            If psChallanNo <> "ALL" Then
                ' A comma in psChallanNo marks a list, which GetComma reshapes before it goes into
                ' IN (...). A single number is quoted with embedded single quotes doubled, so AB'1
                ' becomes 'AB''1'.
                If InStr(1, psChallanNo, ",") > 0 Then
                    psChallanNo = GetComma(psChallanNo)
                    strSQL = strSQL & " AND ChallanNo in(" & psChallanNo & ")"
                Else
                    strSQL = strSQL & " AND ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"
                End If
            End If
            ' enChallanStatus.None means no status condition. Any other value is compared as its
            ' integer code.
            If miChallanStatus <> clsEnums.enChallanStatus.None Then
                strSQL = strSQL & " AND ChallanStatus =  " & CInt(miChallanStatus)
            End If
            ' The requested column is passed through GetSortColumn first. If the result is empty,
            ' sorting falls back to ChallanId.
            psSortOnColumn = GetSortColumn(psSortOnColumn)
            If Len(Trim(psSortOnColumn)) > 0 Then
                ' SortOrder.None adds no ORDER BY at all. Row order, and with it the row
                ' Ini_Challan receives, is then left to the database.
                If SortBy = SortOrder.Ascending Then
                    strSQL = strSQL & " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    strSQL = strSQL & " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    strSQL = strSQL & " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    strSQL = strSQL & " order by ChallanId DESC"
                End If
            End If

            dsChallan = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(strSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            If dsChallan.Tables(0).Rows.Count > 0 Then
                ' Only the first row is loaded. With several matches, the instance holds the first
                ' challan in the chosen order; for example, Descending with no sort column loads
                ' the highest ChallanId.
                Ini_Challan(dsChallan.Tables(0).Rows(0))
            End If

            Return dsChallan
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetMyDetailByProposalID", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Lists receipts joined to their challans for reconciliation or accounts posting. With
    ''' plIsPostedToAccounts 0, it combines pending online receipts with non-online receipts. Any
    ''' other value lists receipts carrying that posted flag, optionally narrowed by area codes and
    ''' an accounts GRN date range. menChallanType and msAreaCode are inserted verbatim into IN
    ''' lists, so they must be comma-separated values.
    ''' </summary>
    Public Function GetReconcileChallanList(ByVal plIsPostedToAccounts As Int16 _
                                           , Optional ByVal pdtAccountsGRNFromDate As DateTime = #1/1/1900# _
                                           , Optional ByVal pdtAccountsGRNToDate As DateTime = #1/1/1900# _
                                           , Optional ByVal menChallanType As String = "" _
                                           , Optional ByVal msAreaCode As String = "") As DataSet


        Dim strSql As String
        Dim objDs As New DataSet

        Try

            ' In this branch, the area code and GRN date arguments play no part in the query.
            If plIsPostedToAccounts = 0 Then    ' Case of Play (Read rejected also / Receipt Tab)


                ' First half of the union covers online receipts (PaymentMode 6) with
                ' IsReconcileReq 1 and ReceiptStatus 2. The condition (PC.ProposalID = 0 OR 1=1)
                ' is always true and restricts nothing.
                strSql = "SELECT   PC.ChallanId, PC.ProposalID,Isnull(PCR.ReceiptNo,'') as ReceiptNo,PCR.PaymentDate, PCR.PaymentMode, PCR.Id, PCR.ReconcileDate,Isnull(PCR.PaymentAmount,0) as ReceiptAmount " _
                         & ", Isnull(PCR.ID,0) As ReceiptID,CreatorId" _
                         & ", PC.ChallanNo, Challandate, PC.ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo, Area, BP.OwnerFName, ArchitectTypeName, OwnerAddrress " _
                         & " , ChallanStatus, DeptType, TotalAmountBySystem, PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, ValidityDate, PC.FirmId,FundType, ReferenceChallanID, PC.OwnerName, PC.Address, PC.ArchitectName" _
                         & ", IsAttemptedOnline,PC.ConsultantId,PC.ULBCode,PC.IsCustomLogic,PC.IsFullPayReq,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor" _
                         & " , PCR.IsPostedToAccounts, PCR.AccountsGRNNum,PCR.AccountsScrollNum, PCR.AccountsGRNDate, PCR.AccountsGRNType" _
                         & " FROM B_ProposalChallans PC Inner Join B_ProposalChallanReceipt PCR ON PCR.ChallanId=PC.ChallanId " _
                         & "Left Outer Join ELLANO_TemplateProposals BP On  BP.ProposalID=PC.ProposalId  WHERE (PC.ProposalID = 0 OR 1=1)  AND PaymentMode =  6 And PCR.IsPostedToAccounts =" & plIsPostedToAccounts & "AND PCR.IsReconcileReq IN (1) AND PCR.ReceiptStatus IN (2) And PC.ChallanType in ( " & menChallanType & ")"

                ' Second half covers receipts in any other payment mode with ReceiptStatus 1.
                ' UNION drops rows repeated across both halves, and the final ORDER BY sorts the
                ' combined result newest payment date first.
                strSql = strSql & "UNION SELECT   PC.ChallanId, PC.ProposalID,Isnull(PCR.ReceiptNo,'') as ReceiptNo,PCR.PaymentDate, PCR.PaymentMode, PCR.Id, PCR.ReconcileDate,Isnull(PCR.PaymentAmount,0) as ReceiptAmount " _
                        & ", Isnull(PCR.ID,0) As ReceiptID,CreatorId" _
                        & ", PC.ChallanNo, Challandate, PC.ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo, Area, BP.OwnerFName, ArchitectTypeName, OwnerAddrress " _
                        & " , ChallanStatus, DeptType, TotalAmountBySystem, PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, ValidityDate, PC.FirmId,FundType, ReferenceChallanID, PC.OwnerName, PC.Address, PC.ArchitectName" _
                        & ", IsAttemptedOnline,PC.ConsultantId,PC.ULBCode,PC.IsCustomLogic,PC.IsFullPayReq,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor" _
                        & " , PCR.IsPostedToAccounts, PCR.AccountsGRNNum,PCR.AccountsScrollNum, PCR.AccountsGRNDate, PCR.AccountsGRNType" _
                        & " FROM B_ProposalChallans PC Inner Join B_ProposalChallanReceipt PCR ON PCR.ChallanId=PC.ChallanId " _
                        & "Left Outer Join ELLANO_TemplateProposals BP On  BP.ProposalID=PC.ProposalId  WHERE (PC.ProposalID = 0 OR 1=1)  AND PaymentMode Not IN(6) And PCR.IsPostedToAccounts =" & plIsPostedToAccounts & "And PCR.ReceiptStatus IN (1) And PC.ChallanType in ( " & menChallanType & ") Order by PaymentDate DESC "


            Else
                ' Posted branch: only the posted flag and challan type restrict rows here. Area
                ' and date conditions are appended after this statement when supplied.
                strSql = "SELECT   PC.ChallanId, PC.ProposalID,Isnull(PCR.ReceiptNo,'') as ReceiptNo,PCR.PaymentDate, PCR.PaymentMode, PCR.Id, PCR.ReconcileDate,Isnull(PCR.PaymentAmount,0) as ReceiptAmount " _
                         & ", Isnull(PCR.ID,0) As ReceiptID,CreatorId" _
                         & ", PC.ChallanNo, Challandate, PC.ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo, Area, BP.OwnerFName, ArchitectTypeName, OwnerAddrress " _
                         & " , ChallanStatus, DeptType, TotalAmountBySystem, PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, ValidityDate, PC.FirmId,FundType, ReferenceChallanID, PC.OwnerName, PC.Address, PC.ArchitectName" _
                         & ", IsAttemptedOnline,PC.ConsultantId,PC.ULBCode,PC.IsCustomLogic,PC.IsFullPayReq,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor" _
                         & ", PCR.IsPostedToAccounts, PCR.AccountsGRNNum,PCR.AccountsScrollNum, PCR.AccountsGRNDate, PCR.AccountsGRNType" _
                         & " FROM B_ProposalChallans PC Inner Join B_ProposalChallanReceipt PCR ON PCR.ChallanId=PC.ChallanId " _
                         & "Left Outer Join ELLANO_TemplateProposals BP On  BP.ProposalID=PC.ProposalId  WHERE (PC.ProposalID = 0 OR 1=1)  And PC.ChallanType in ( " & menChallanType & ")" _
                         & "AND PCR.IsPostedToAccounts =" & plIsPostedToAccounts
                ' A blank msAreaCode leaves out the area condition. Otherwise the codes are
                ' matched against the proposal's AreaCode.
                If Trim(msAreaCode) <> "" Then
                    strSql = strSql & " And BP.AreaCode IN (" & msAreaCode & ")"
                End If

                ' The default dates fall in 1900, so the date filter is added only when a later
                ' from-date is supplied. GetDateRangeFilteration then builds the BETWEEN condition
                ' on AccountsGRNDate from both dates.
                If pdtAccountsGRNFromDate.Year > 1900 Then
                    strSql = strSql & GetDateRangeFilteration(pdtAccountsGRNFromDate, pdtAccountsGRNToDate, "AccountsGRNDate", " AND ", " BETWEEN ")
                End If
                ' Posted receipts come back newest accounts GRN date first.
                strSql = strSql & " Order by PCR.AccountsGRNDate DESC "

            End If

            objDs = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(strSql.ToString, "", Nothing, "TCDataSource", Nothing)
            Return objDs

        Catch ex As Exception
            ' On an error the method logs and ends without a Return, so the caller gets Nothing.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetReconcileChallanList", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Decides whether a challan is fully paid, by one of two rules. With InstallmentStatus above
    ''' 0, it is paid when B_ProposalChPaySch holds no row with PayStatus 0 for the challan.
    ''' Otherwise it is paid when the receipts' PaymentAmount total reaches TotalAmountByAuthority.
    ''' An unknown challan id gives False, and an exception is logged and also yields the Boolean
    ''' default False.
    ''' </summary>
    Public Function GetTotalChallanAmtPaid(ByVal piChallanID As Integer) As Boolean
        Try
            Dim strSQL As String
            Dim objDS As New DataSet
            Dim dblTotalDemand, dblTotalPaid As Double
            Dim bIsPaid As Boolean = False
            Dim InsStatus As Integer
            strSQL = "SELECT   ChallanId, ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                     " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                     " FileNo, Area, OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                     " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus , ValidityDate, FirmId, FundType, " & vbCrLf & _
                     " ReferenceChallanID, IsAttemptedOnline, ConsultantId, IsPaymentResponseStatus, PaidAmount, ChallanStage,ULBCode, MessageId,OrgID,IsCustomLogic,IsFullPayReq,Flag,IsAdjusted, CreatorName,InstallmentStatus,DeptCode,IsExemptApplied,ExemptedAmt,Remarks,IsAmtTransferable,IsDemandFor "
            strSQL = strSQL & " FROM B_ProposalChallans WHERE ChallanId= " & piChallanID
            objDS = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(strSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            If objDS.Tables(0).Rows.Count > 0 Then
                ' The demand is the authority total, not the system total, so only
                ' TotalAmountByAuthority decides the receipt comparison.
                dblTotalDemand = objDS.Tables(0).Rows(0)("TotalAmountByAuthority")
                InsStatus = objDS.Tables(0).Rows(0)("InstallmentStatus")
                Dim intUnpaidIns As Integer
                If InsStatus > 0 Then
                    ' The installment count and the receipt sum use the DataSource connection
                    ' name, while the challan itself is read through TCDataSource.
                    intUnpaidIns = RALNETEC.DataAccess.clsDataAccessFunctions.GetValue("Select Count(*) as Unpaid From B_ProposalChPaySch Where PayStatus=0 And ChallanId=" & piChallanID, "DataSource", Nothing)
                    ' A single unpaid installment row, for example one of three, makes the challan
                    ' count as unpaid whatever the receipts total.
                    If intUnpaidIns > 0 Then
                        bIsPaid = False
                    Else
                        bIsPaid = True
                    End If
                Else
                    ' Example: a demand of 5000 with receipts of 3000 and 2000 sums to 5000 and
                    ' counts as paid. Receipts totalling 4999 do not.
                    dblTotalPaid = RALNETEC.DataAccess.clsDataAccessFunctions.GetValue("Select Sum(PaymentAmount) as Total From  B_ProposalChallanReceipt Where ChallanId=" & piChallanID, "DataSource", Nothing)
                    If dblTotalPaid >= dblTotalDemand Then
                        bIsPaid = True
                    Else
                        bIsPaid = False
                    End If
                End If
            Else
                bIsPaid = False
            End If
            Return bIsPaid

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetTotalChallanAmtPaid", ex.Message)
        End Try
    End Function

#End Region

End Class
