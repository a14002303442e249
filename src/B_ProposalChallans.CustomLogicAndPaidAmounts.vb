Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.BPAMS.clsEnums
Imports System.Text

Partial Public Class B_ProposalChallans

#Region "Methods"

    ''' <summary>
    ''' Builds one SQL query over challans joined to the consultant's Person row and any receipts,
    ''' then adds one AND clause for each filter whose argument differs from its default. A challan
    ''' with several receipts comes back once per receipt, and one with no receipt comes back once
    ''' with blank receipt columns. Any exception is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetChallanListByConsultantId(Optional ByVal plConsultantID As Long = -1, Optional ByVal plChallanID As Long = -1, Optional ByVal psChallanType As clsEnums.enChallanType = clsEnums.enChallanType.All, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrder = SortOrder.Ascending, Optional ByVal mPaymentStatus As enPaymentStatus = clsEnums.enPaymentStatus.None, Optional ByVal piDeptType As String = "-1", Optional ByVal psChallanNo As String = "", Optional ByVal plFirmId As Long = -1, Optional ByVal penChallanStage As clsEnums.enChallanStage = clsEnums.enChallanStage.All, Optional ByVal piRSAppID As Integer = 0) As DataSet
        Dim dsChallanHeads As New DataSet
        Dim sCriteria As String
        Dim loParams As New SortedList

        Try
            ' The Where 1=1 lets every optional filter below be appended as " AND ..." without
            ' checking whether it is the first condition.
            sCriteria = "SELECT   PC.ChallanId, PC.CreatedOn, PC.LastModifiedOn, CreatorClsId, Isnull(ReceiptNo,'') as ReceiptNo , Isnull(PaymentDate,'1900-01-01 12:00:00.000') as PaymentDate, " & vbCrLf & _
                        " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt," & vbCrLf & _
                        " FileNo , Area, PC.OwnerName as OwnerName , ArchitectName, PC.Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                        " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, ValidityDate, PC.FirmId, FundType, ReferenceChallanID, " & vbCrLf & _
                        " IsAttemptedOnline, ConsultantId, IsPaymentResponseStatus, PC.PaidAmount, PC.ChallanStage,PC.ULBCode,PC.IsCustomLogic,PC.IsFullPayReq,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor, PC.RSAppID " & vbCrLf & _
                        " FROM B_ProposalChallans PC Inner Join Person P On P.PersonId=PC.ConsultantId " & _
                        " Left Outer Join B_ProposalChallanReceipt RC On RC.ChallanId=PC.ChallanId " & _
                        " Where 1=1 "

            ' The challan filter is skipped only for exactly -1, while the consultant and firm
            ' filters below are skipped for any value of 0 or less. So a challan ID of 0 still
            ' adds ChallanId = 0.
            If plChallanID <> -1 Then
                sCriteria &= " AND PC.ChallanId= " & plChallanID
            End If

            If plConsultantID > 0 Then
                sCriteria &= " AND PC.ConsultantId= " & plConsultantID
            End If

            If plFirmId > 0 Then
                sCriteria &= " AND PC.FirmId = " & plFirmId
            End If

            ' VB concatenation writes the enum's numeric value, so a single challan type becomes
            ' an IN list with one member.
            If psChallanType <> clsEnums.enChallanType.All Then
                sCriteria &= " AND ChallanType in(" & psChallanType & ")"
            End If

            ' GetHashCode is used to turn the stage into the number placed in the SQL text.
            If penChallanStage <> clsEnums.enChallanStage.All Then
                sCriteria &= " AND ChallanStage = " & penChallanStage.GetHashCode
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = "01/01/1900"
            End If

            ' A to-date left at its 1900 default becomes today, so a from-date alone filters from
            ' that day up to today.
            If pdtToDate.Year <= 1900 Then
                pdtToDate = Today
            End If

            ' The date range is applied only when the from-date falls in a year after 1900. A
            ' to-date given without a from-date therefore has no effect.
            If pdtFromDate.Year > 1900 Then
                sCriteria &= GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If

            If miChallanStatus <> clsEnums.enChallanStatus.None Then
                sCriteria &= " AND ChallanStatus =  " & miChallanStatus
            End If


            ' UnPaid and Partially_Paid are treated as one group: asking for either returns
            ' challans in both states. Every other status matches only itself.
            If mPaymentStatus <> clsEnums.enPaymentStatus.None Then
                If mPaymentStatus = clsEnums.enPaymentStatus.UnPaid OrElse mPaymentStatus = clsEnums.enPaymentStatus.Partially_Paid Then
                    sCriteria &= " AND PaymentStatus IN (" & clsEnums.enPaymentStatus.UnPaid.GetHashCode & ", " & clsEnums.enPaymentStatus.Partially_Paid.GetHashCode & ")"
                Else
                    sCriteria &= " AND PaymentStatus = " & mPaymentStatus.GetHashCode
                End If
            End If
            ' The whole DeptType string is bound as one parameter value. The IN list therefore
            ' holds a single item, and a value such as "1,2" is compared as one string rather than
            ' split.
            If piDeptType <> "-1" Then
                sCriteria &= " AND DeptType In (@DeptType)"
                loParams.Add("@DeptType", New DBParameter("@DeptType", DbType.String, piDeptType))
            End If
            ' Single quotes are doubled so a challan number containing an apostrophe stays inside
            ' the SQL literal. The match is exact, unlike the LIKE option in
            ' GetReceiptRecordByProposalId.
            If Trim(psChallanNo) <> "" Then
                sCriteria &= " AND ChallanNo ='" & psChallanNo.Replace("'", "''") & "'"
            End If

            If piRSAppID > 0 Then
                sCriteria &= " AND PC.RSAppID = " & piRSAppID
            End If

            ' If GetSortColumn returns a blank name, the order falls back to PC.ChallanId. With a
            ' SortOrder other than Ascending or Descending, no ORDER BY is added at all.
            psSortOnColumn = GetSortColumn(psSortOnColumn)
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = Windows.Forms.SortOrder.Ascending Then
                    sCriteria &= " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = Windows.Forms.SortOrder.Descending Then
                    sCriteria &= " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = Windows.Forms.SortOrder.Ascending Then
                    sCriteria &= " order by PC.ChallanId ASC"
                ElseIf SortBy = Windows.Forms.SortOrder.Descending Then
                    sCriteria &= " order by PC.ChallanId DESC"
                End If
            End If


            ' The query runs on the TCDataSource connection, with loParams supplying @DeptType
            ' whenever that filter was added.
            dsChallanHeads = GetData(sCriteria.ToString, "", Nothing, "TCDataSource", loParams)
            Return dsChallanHeads

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalChallans", _
                               "GetChallanListByConsultantId", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns challans with their receipts for one proposal, or for all proposals when the
    ''' proposal ID is 0. A row count of ELLANO_TemplateProposals picks which project table supplies
    ''' the file number and owner columns. The optional filters are then appended the same way as in
    ''' GetChallanListByConsultantId. Any exception is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetReceiptRecordByProposalId(Optional ByVal plProposalID As Long = 0, Optional ByVal plChallanID As Long = -1, Optional ByVal psChallanType As clsEnums.enChallanType = clsEnums.enChallanType.All, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrder = SortOrder.Ascending, Optional ByVal mPaymentStatus As enPaymentStatus = clsEnums.enPaymentStatus.None, Optional ByVal piDeptType As String = "-1", Optional ByVal psChallanNo As String = "", Optional ByVal psState As String = "-1", Optional ByVal psChallanCreatedBy As String = "-1", Optional ByVal bChallanNoLike As Boolean = False, Optional ByVal psFormNo As String = "", Optional ByVal penChallanStage As clsEnums.enChallanStage = clsEnums.enChallanStage.All, Optional ByVal penIsReconcileReq As clsEnums.enReconcilationRequire = clsEnums.enReconcilationRequire.NA, Optional ByVal penReceiptStatus As clsEnums.enReceiptStatus = clsEnums.enReceiptStatus.None, Optional ByVal penPaymentMode As String = "") As DataSet
        Dim dsChallanHeads As New DataSet
        Dim dsProposalCount As New DataSet
        Dim sCriteria As String
        Dim loParams As New SortedList
        Try
            ' COUNT always returns one row, even on an empty table, so reading Rows(0) below does
            ' not fail for lack of rows.
            sCriteria = "Select Count(ProposalID) as Total From ELLANO_TemplateProposals "
            dsProposalCount = GetData(sCriteria.ToString, "", Nothing, "TCDataSource", Nothing)
            Dim nCount As Integer
            nCount = dsProposalCount.Tables(0).Rows(0).Item("Total")

            ' Any nonzero ID, including a negative one, takes this branch and matches only that
            ' proposal's challans. Because 0 is the only other case, sCriteria is always replaced
            ' before the filters are appended.
            If plProposalID <> 0 Then
                ' When ELLANO_TemplateProposals holds rows, its BCPNO, OwnerFName,
                ' ArchitectTypeName and OwnerAddrress columns are read. Otherwise B_ProjectDetails
                ' is joined and its FileNo and OwnerName are used.
                If nCount > 0 Then
                    ' SQL Server pads strings when comparing with =, so a blank or empty BCPNO
                    ' falls back to TempNo. A NULL BCPNO takes the ELSE branch and returns NULL.
                    sCriteria = "SELECT   PC.ChallanId, PC.ProposalID,Isnull(PCR.ReceiptNo,'') as ReceiptNo, Isnull(PCR.PayOrderNo,'') as PayOrderNo, PCR.PaymentDate, PCR.PaymentMode, PCR.Id, PCR.ReconcileDate, Isnull(PCR.PaymentAmount,0) as ReceiptAmount , Isnull(PCR.ID,0) As ReceiptID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                                        " CreatorId, PC.ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                                        " CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo, Area, BP.OwnerFName, ArchitectTypeName, OwnerAddrress , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                                        " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, " & _
                                        " ISnull(Msg.State,0) as State, ValidityDate, PC.FirmId, FundType, ReferenceChallanID, PC.OwnerName, PC.Address, PC.ArchitectName, IsAttemptedOnline, PC.ConsultantId,PC.ULBCode,PC.IsCustomLogic,PC.IsFullPayReq,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor  "
                    sCriteria &= " FROM B_ProposalChallans PC " & _
                                    " Left outer Join B_ProposalChallanReceipt PCR ON PCR.ChallanId=PC.ChallanId " & _
                                    " Left Outer Join ELLANO_TemplateProposals BP On  BP.ProposalID=PC.ProposalId " & _
                                    " Left Outer Join Message Msg On Msg.MsgId=BP.DocId  WHERE PC.ProposalID = " & plProposalID
                Else
                    sCriteria = "SELECT   PC.ChallanId, PC.ProposalID,Isnull(PCR.ReceiptNo,'') as ReceiptNo, Isnull(PCR.PayOrderNo,'') as PayOrderNo, PCR.PaymentDate, PCR.PaymentMode, PCR.Id, PCR.ReconcileDate,Isnull(PCR.PaymentAmount,0) as ReceiptAmount , Isnull(PCR.ID,0) As ReceiptID,CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                                        " CreatorId, PC.ChallanNo, PC.Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                                        " CASE BP.FileNo  WHEN ' ' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo, Area, BP.OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                                        " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, " & _
                                        " ISnull(Msg.State,0) as State, ValidityDate, PC.FirmId, FundType, ReferenceChallanID, IsAttemptedOnline,PC.ConsultantId ,PC.ULBCode,PC.IsCustomLogic,PC.IsFullPayReq,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor "
                    sCriteria &= " FROM B_ProposalChallans PC " & _
                                    " Left outer Join B_ProposalChallanReceipt PCR ON PCR.ChallanId=PC.ChallanId" & _
                                    " Left Outer Join B_ProjectDetails BP On  BP.ProposalID=PC.ProposalId " & _
                                    " Left Outer Join Message Msg On Msg.MsgId=BP.DocId  WHERE PC.ProposalID = " & plProposalID
                End If
            ElseIf plProposalID = 0 Then
                ' With a proposal ID of 0, the OR 1=1 makes the proposal condition always true, so
                ' challans of every proposal are returned and only the filters below narrow them.
                If nCount > 0 Then
                    sCriteria = "SELECT   PC.ChallanId, PC.ProposalID,Isnull(PCR.ReceiptNo,'') as ReceiptNo,Isnull(PCR.PayOrderNo,'') as PayOrderNo, PCR.PaymentDate, PCR.PaymentMode, PCR.Id, PCR.ReconcileDate,Isnull(PCR.PaymentAmount,0) as ReceiptAmount , Isnull(PCR.ID,0) As ReceiptID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                                        " CreatorId, PC.ChallanNo, Challandate, PC.ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                                        " CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo, Area, BP.OwnerFName, ArchitectTypeName, OwnerAddrress , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                                        " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, " & _
                                        " ISnull(Msg.State,0) as State, ValidityDate, PC.FirmId, FundType, ReferenceChallanID, PC.OwnerName, PC.Address, PC.ArchitectName, IsAttemptedOnline,PC.ConsultantId,PC.ULBCode,PC.IsCustomLogic,PC.IsFullPayReq ,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor "
                    sCriteria &= " FROM B_ProposalChallans PC" & _
                                " Left outer Join B_ProposalChallanReceipt PCR ON PCR.ChallanId=PC.ChallanId" & _
                                    " Left Outer Join ELLANO_TemplateProposals BP On  BP.ProposalID=PC.ProposalId " & _
                                    " Left Outer Join Message Msg On Msg.MsgId=BP.DocId  WHERE (PC.ProposalID = " & plProposalID & " OR 1=1) "
                Else
                    sCriteria = "SELECT   PC.ChallanId, PC.ProposalID,Isnull(PCR.ReceiptNo,'') as ReceiptNo,Isnull(PCR.PayOrderNo,'') as PayOrderNo, PCR.PaymentDate, PCR.PaymentMode, PCR.Id, PCR.ReconcileDate,Isnull(PCR.PaymentAmount,0) as ReceiptAmount , Isnull(PCR.ID,0) As ReceiptID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                                        " CreatorId, PC.ChallanNo, Challandate, PC.ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                                        " CASE BP.FileNo  WHEN ' ' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo, Area, BP.OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                                        " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, " & _
                                        " ISnull(Msg.State,0) as State, ValidityDate, PC.FirmId, FundType, ReferenceChallanID, IsAttemptedOnline, PC.ConsultantId,PC.ULBCode,PC.IsCustomLogic,PC.IsFullPayReq ,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor "
                    sCriteria &= " FROM B_ProposalChallans PC " & _
                                " Left outer Join B_ProposalChallanReceipt PCR ON PCR.ChallanId=PC.ChallanId" & _
                                " Left Outer Join B_ProjectDetails BP On  BP.ProposalID=PC.ProposalId " & _
                                " Left Outer Join Message Msg On Msg.MsgId=BP.DocId  WHERE (PC.ProposalID = " & plProposalID & " OR 1=1) "
                End If
            End If

            If plChallanID <> -1 Then
                sCriteria &= " AND PC.ChallanId= " & plChallanID
            End If

            ' Converts the enum to its numeric value, as in GetChallanListByConsultantId.
            If psChallanType <> clsEnums.enChallanType.All Then
                sCriteria &= " AND ChallanType in(" & psChallanType & ")"
            End If

            If penChallanStage <> clsEnums.enChallanStage.All Then
                sCriteria &= " AND ChallanStage = " & penChallanStage.GetHashCode
            End If

            ' psChallanCreatedBy goes into the IN list unchanged, so the caller must pass a
            ' comma-separated list of creator IDs.
            If psChallanCreatedBy <> "-1" Then
                sCriteria &= " AND CreatorId in(" & psChallanCreatedBy & ")"
            End If

            ' The date handling matches GetChallanListByConsultantId: the to-date defaults to
            ' today, and the range applies only when the from-date is after 1900.
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = "01/01/1900"
            End If

            If pdtToDate.Year <= 1900 Then
                pdtToDate = Today
            End If

            If pdtFromDate.Year > 1900 Then
                sCriteria &= GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If

            If miChallanStatus <> clsEnums.enChallanStatus.None Then
                sCriteria &= " AND ChallanStatus =  " & miChallanStatus
            End If


            ' Unlike GetChallanListByConsultantId, UnPaid is not widened to include Partially_Paid
            ' here; the status must match exactly.
            If mPaymentStatus <> clsEnums.enPaymentStatus.None Then
                sCriteria &= " AND PaymentStatus =  " & mPaymentStatus
            End If

            ' penPaymentMode is a comma-separated list of PaymentMode codes written into the SQL
            ' as given. A blank or all-space string skips the filter.
            If Trim(penPaymentMode) <> "" Then
                sCriteria &= " AND PaymentMode IN (  " & penPaymentMode & ")"
            End If

            If piDeptType <> "-1" Then
                sCriteria &= " AND DeptType In (@DeptType)"
                loParams.Add("@DeptType", New DBParameter("@DeptType", DbType.String, piDeptType))
            End If

            ' In LIKE mode the number matches as a substring: "123" matches any challan number
            ' containing 123. Both modes double single quotes first.
            If bChallanNoLike = False Then
                If Trim(psChallanNo) <> "" Then
                    sCriteria &= " AND ChallanNo ='" & psChallanNo.Replace("'", "''") & "'"
                End If
            ElseIf bChallanNoLike = True Then
                If Trim(psChallanNo) <> "" Then
                    sCriteria &= " AND ChallanNo LIKE '%" & psChallanNo.Replace("'", "''") & "%'"
                End If
            End If

            ' psState filters the Message row's State and is also written into SQL as given.
            ' Challans without a Message row have a NULL Msg.State and drop out of any State
            ' filter.
            If psState <> "-1" Then
                sCriteria &= " AND Msg.State IN (" & psState & ")"
            End If

            ' This filter and the receipt-status filter below test columns of the left-joined
            ' receipt. Challans that have no receipt then have NULLs there and are excluded.
            If penIsReconcileReq <> clsEnums.enReconcilationRequire.NA Then
                sCriteria &= " AND PCR.IsReconcileReq IN (" & penIsReconcileReq & ")"
            End If

            If penReceiptStatus <> clsEnums.enReceiptStatus.None Then
                sCriteria &= " AND PCR.ReceiptStatus IN (" & penReceiptStatus & ")"
            End If

            ' Only one form number is supported: the whole string, with quotes doubled, becomes a
            ' single quoted IN value.
            If Trim(psFormNo) <> "" Then
                sCriteria &= " AND BP.FormNo IN ('" & psFormNo.Replace("'", "''") & "')"
            End If

            ' Sorting follows the same rules as in GetChallanListByConsultantId, including no
            ' ORDER BY for SortOrder.None.
            psSortOnColumn = GetSortColumn(psSortOnColumn)
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = Windows.Forms.SortOrder.Ascending Then
                    sCriteria &= " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = Windows.Forms.SortOrder.Descending Then
                    sCriteria &= " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = Windows.Forms.SortOrder.Ascending Then
                    sCriteria &= " order by PC.ChallanId ASC"
                ElseIf SortBy = Windows.Forms.SortOrder.Descending Then
                    sCriteria &= " order by PC.ChallanId DESC"
                End If
            End If


            dsChallanHeads = GetData(sCriteria.ToString, "", Nothing, "TCDataSource", loParams)
            Return dsChallanHeads

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", _
                               "GetChallanRecordByProposalId", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' This function gets Challan Records based on the Payment Status.
    ''' </summary>
    Public Function GetChallanListForCustomLogic(ByVal psPaymentStatus As String) As DataSet
        Dim dsList As DataSet
        Dim sCriteria As New StringBuilder
        Try

            ' psPaymentStatus is placed inside the IN list unchanged, so it must be a
            ' comma-separated list of numeric PaymentStatus codes. Only challans still marked
            ' IsCustomLogic=0 are returned.
            sCriteria.Append("SELECT * FROM B_ProposalChallans WHERE PaymentStatus IN (" & psPaymentStatus & ") AND IsCustomLogic=0")

            ' The Finally block below runs after this Return has captured the reference, so the
            ' caller receives the DataSet after Dispose has been called on it.
            dsList = GetData(sCriteria.ToString, "", Nothing, "TCDataSource", Nothing)
            Return dsList

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_ProposalChallans", _
                               "GetChallanListForCustomLogic", ex.Message)
        Finally
            If dsList IsNot Nothing Then
                dsList.Dispose()
            End If
            dsList = Nothing
            sCriteria = Nothing
        End Try
    End Function

    ''' <summary>
    ''' this function updates the column IsCustomLogic to 1
    ''' </summary>
    Public Function UpdateIsCustomLogic(ByVal piChallanID As Integer) As Boolean
        Dim lsUpdateQuery As New StringBuilder
        Dim lbIsInserted As Boolean
        Try
            lsUpdateQuery.Append("UPDATE B_ProposalChallans SET IsCustomLogic=1 WHERE ChallanID=" & piChallanID)
            ' This update uses the "DataSource" connection name, while the reads in this class use
            ' "TCDataSource".
            lbIsInserted = UpdateData(lsUpdateQuery.ToString, "DataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_ProposalChallans", _
                               "UpdateIsCustomLogic", ex.Message)
        End Try
        Return lbIsInserted
    End Function

    ''' <summary>
    ''' Get Challans for Message Id.
    ''' </summary>
    Public Function GetChallanListbyMessageID(ByVal piMessageId As Integer, Optional ByVal psDeptID As Integer = -1) As DataSet
        Dim dsList As DataSet
        Dim sCriteria As New System.Text.StringBuilder

        Try

            ' Distinct collapses only rows that are identical in every column. A challan with
            ' several heads or receipts still yields one row per head-and-receipt combination,
            ' because CH.PaidAmount and the receipt columns differ between them.
            sCriteria.Append(" Select Distinct C.MessageId, Msg.MessageNo AS FileNo , ChallanNo,  ") _
                     .Append(" C.ChallanId, Challandate, CASE ChallanStatus WHEN 0 THEN 'Draft' WHEN 1 THEN 'Publish' Else '-' End as ChallanStatus, ChallanType, ") _
                     .Append(" CASE PaymentStatus WHEN 0 THEN 'UnPaid' WHEN 1 THEN 'Paid' WHEN 2 THEN 'Partially Paid' WHEN 3 THEN 'Reconcilation' Else '-' End as PaymentStatus, TotalAmountByAuthority,C.GrossAmount,C.AvblForAdjustment,C.AdjustedAmt, ") _
                     .Append(" TotalAmountBySystem  , Isnull(RC.ReceiptNo,'') as ReceiptNo, Isnull(RC.PaymentDate,'01/01/1900') as PaymentDate, ") _
                     .Append(" CASE Isnull(RC.PaymentMode,-1) WHEN '1' THEN 'Cash' WHEN '2' THEN 'cheque' WHEN '3' THEN 'MR' WHEN '4' THEN 'DD' WHEN '5' THEN 'BG' ") _
                     .Append(" WHEN '6' THEN 'Online' WHEN '7' THEN 'RTGS_NEFT' WHEN '8' THEN 'MutltiModes' WHEN '9' THEN 'MultiBankTransactions' WHEN '10' THEN 'Payorder' Else '-' End as PaymentMode, ") _
                     .Append(" Isnull(RC.PaymentAmount,0) as PaymentAmount, Isnull(RC.PayOrderNo,'') as PayOrderNo, ") _
                     .Append(" Isnull(RC.BankName,'') as BankName, Isnull(RC.BranchName,'') as BranchName, CH.PaidAmount, C.ChallanStage,C.ULBCode,C.OrgID,C.IsCustomLogic,C.IsFullPayReq,C.InstallmentStatus,C.DeptCode,C.IsExemptApplied,C.ExemptedAmt,C.Remarks,C.IsAmtTransferable,C.IsDemandFor ") _
                     .Append(" From B_ProposalChallans C  ") _
                     .Append(" Inner Join  Message Msg On Msg.MsgId=C.MessageId ") _
                     .Append(" Left Outer Join B_ProposalChallanReceipt RC On RC.ChallanId=C.ChallanId ") _
                     .Append(" Left Outer Join B_ProposalChallanHeads CH On CH.ChallanId=C.ChallanId ") _
                     .Append(" Left Outer Join B_MstBudgetHeads BH on BH.ID = CH.BudgetID ")


            ' The inner join to Message means a challan whose MessageId has no Message row is
            ' never listed.
            sCriteria.Append(" Where C.MessageId =" & piMessageId)

            ' A department ID of -1 or less skips this filter. Any other value filters on the
            ' left-joined budget head, so challans without a matching head row are dropped, as in
            ' an inner join.
            If psDeptID > -1 Then
                sCriteria.Append(" AND BH.DeptID= " & psDeptID)
            End If

            sCriteria.Append(" Order By C.ChallanId ")

            dsList = GetData(sCriteria.ToString, "", Nothing, "TCDataSource", Nothing)
            Return dsList

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", _
                               "GetChallanListbyMessageID", ex.Message)
        Finally
            If dsList IsNot Nothing Then
                dsList.Dispose()
            End If
            dsList = Nothing
            sCriteria = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function to get the head wise amount Paid for specific COF and FOA ChallanTypes.
    ''' </summary>
    Public Function GetHeadWisePaidAmount(ByVal psProposalID As String, ByVal psChallanType As String, Optional ByVal psChallanStage As String = "") As DataSet

        Dim dsHeadWisePaidAmount As DataSet
        Dim sCriteria As String

        ' psProposalID and psChallanType are written into the IN lists unchanged, so each must be
        ' a comma-separated list of numbers.
        sCriteria = "SELECT BdHeadId,BM.BudgetCode,BM.VendorCode,BM.Description, SUM(CRH.PaidAmount) AS PaidAmount" & vbCrLf & _
                    "   FROM B_ChallanReceiptHeads CRH" & vbCrLf & _
                    "       INNER JOIN B_MstBudgetHeads BM on BM.ID = CRH.BdHeadId" & vbCrLf & _
                    "       INNER JOIN B_ProposalChallans BCP on BCP.ChallanId = CRH.ChallanId " & vbCrLf & _
                    "           AND BCP.ProposalID IN (" & psProposalID & ")  AND BCP.ChallanType IN (" & psChallanType & ") " & vbCrLf

        ' With no WHERE clause, the optional stage condition becomes part of the inner join's ON
        ' clause. For an inner join this removes the same rows a WHERE filter would.
        If psChallanStage <> "" Then
            sCriteria = sCriteria & " AND ChallanStage in (" & psChallanStage & ")" & vbCrLf
        End If

        ' The GROUP BY lists every non-aggregated column, which SQL Server requires; any column
        ' added to the SELECT must be added here too.
        sCriteria = sCriteria & " GROUP By BdHeadId,BM.BudgetCode,BM.VendorCode,BM.Description"

        dsHeadWisePaidAmount = GetData(sCriteria, "", Nothing, "TCDataSource", Nothing)
        Return dsHeadWisePaidAmount

    End Function

#End Region

End Class
