#Region "Imports"
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports RALNETEC.DataAccess
Imports System.Data.OracleClient
#End Region

Partial Public Class B_ProposalChallans

#Region "Initiation of Class Level Variable"

#End Region

#Region "Business Methods"
#Region "Get Record Set"
    ''' <summary>
    ''' Builds one SQL SELECT over B_ProposalChallans, left-joined to a proposal table and to
    ''' Message, then appends an AND condition for each filter argument that carries a real value,
    ''' adds an ORDER BY and runs the text through clsDataAccessFunctions.GetData on the
    ''' TCDataSource connection. Whether ELLANO_TemplateProposals holds any rows decides which
    ''' proposal table is joined and which column list is used. Any exception is logged and
    ''' swallowed, and because the function name is then never assigned, the caller receives Nothing
    ''' rather than an empty DataSet.
    ''' </summary>
    Public Function GetChallanRecordByType(Optional ByVal plProposalID As Long = 0, Optional ByVal plChallanID As Long = -1, Optional ByVal psChallanType As String = "", _
    Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None, _
    Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrder = SortOrder.Ascending, Optional ByVal mPaymentStatus As String = "", _
    Optional ByVal piDeptType As String = "-1", Optional ByVal psChallanNo As String = "", Optional ByVal psState As String = "-1", Optional ByVal psChallanCreatedBy As String = "-1", _
    Optional ByVal bChallanNoLike As Boolean = False, Optional ByVal psFormNo As String = "", Optional ByVal psFileNo As String = "", Optional ByVal piFirmId As Integer = 0, Optional ByVal piConsultantId As Integer = 0, Optional ByVal pspaymentResponse As String = "", Optional ByVal piOrgID As Integer = -1, Optional ByVal penChallanStage As clsEnums.enChallanStage = clsEnums.enChallanStage.All, Optional ByVal plMessageID As Long = 0) As DataSet

        Dim ldstemp As New DataSet
        Dim strBuilder As String
        ' Named parameters handed to GetData, keyed by parameter name. Only @DeptType is ever
        ' added here; every other filter value is written straight into the SQL text.
        Dim loParams As New SortedList
        Dim ldstBPAMC As New DataSet
        Try
            ' Counts the rows in ELLANO_TemplateProposals on the same TCDataSource connection. The
            ' count decides both the column list below and which table is joined as BP, so the two
            ' choices always agree. A COUNT query returns exactly one row, which is why Rows(0) is
            ' read without a check.
            strBuilder = "Select Count(ProposalID) as Total From ELLANO_TemplateProposals "
            ldstBPAMC = clsDataAccessFunctions.GetData(strBuilder.ToString, "", Nothing, "TCDataSource", Nothing)
            Dim TotalProposal As Integer
            TotalProposal = CInt(ldstBPAMC.Tables(0).Rows(0).Item("Total"))

            ' Template-proposal shape. FileNo comes from BP.BCPNO with BP.TempNo as the fallback,
            ' and owner, address and architect are read both from BP columns and from the
            ' challan's own PC.OwnerName, PC.Address and PC.ArchitectName.
            If TotalProposal > 0 Then
                strBuilder = "SELECT   ChallanId, PC.ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                " CASE BP.BCPNO  WHEN '' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo, Area, BP.OwnerFName, ArchitectTypeName, OwnerAddrress , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                 " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus,  ISnull(Msg.State,0) as State, ValidityDate, PC.FirmId, " & vbCrLf & _
                " FundType, ReferenceChallanID, PC.OwnerName, PC.Address, PC.ArchitectName, IsAttemptedOnline, PC.ConsultantId, " & vbCrLf & _
                " IsPaymentResponseStatus, PC.PaidAmount, PC.ChallanStage,PC.ULBCode, PC.MessageId,PC.OrgID,PC.IsCustomLogic,PC.IsFullPayReq,PC.Flag,PC.IsAdjusted, PC.CreatorName,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor, PC.RSAppID "
            Else
                ' Project-details shape, used when the template table is empty. FileNo is taken
                ' from BP.FileNo with BP.TempNo as the fallback, and BP.OwnerName replaces the
                ' template owner columns. The PC owner, address and architect columns are not
                ' selected, so consumers cannot rely on the same column set in both cases.
                strBuilder = "SELECT   ChallanId, PC.ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                 " CASE BP.FileNo  WHEN '' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo, Area, BP.OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus,  ISnull(Msg.State,0) as State, ValidityDate, PC.FirmId, " & vbCrLf & _
                " FundType, ReferenceChallanID, IsAttemptedOnline, PC.ConsultantId, IsPaymentResponseStatus, PC.PaidAmount, PC.ChallanStage,PC.ULBCode, PC.MessageId,PC.OrgID,PC.IsCustomLogic,PC.IsFullPayReq,PC.Flag,PC.IsAdjusted, PC.CreatorName,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor, PC.RSAppID  "
            End If

            Dim bIsWhere As Boolean = False

            ' VB converts the Long to Boolean, so any non-zero ID takes this branch and filters on
            ' equality, negative IDs included; for example, 125 gives WHERE PC.ProposalID = 125.
            ' Zero is the only value left for the ElseIf, so a FROM and a WHERE are always
            ' appended and every later filter can start with AND.
            If plProposalID Then
                If TotalProposal > 0 Then
                    strBuilder = strBuilder & " FROM B_ProposalChallans PC Left Outer Join ELLANO_TemplateProposals BP On  BP.ProposalID=PC.ProposalId  Left Outer Join Message Msg On Msg.MsgId=BP.DocId  WHERE PC.ProposalID = " & plProposalID
                Else
                    strBuilder = strBuilder & " FROM B_ProposalChallans PC Left Outer Join B_ProjectDetails BP On  BP.ProposalID=PC.ProposalId  Left Outer Join Message Msg On Msg.MsgId=BP.DocId  WHERE PC.ProposalID = " & plProposalID
                    bIsWhere = True
                End If
            ElseIf plProposalID = 0 Then
                If TotalProposal > 0 Then
                    ' (PC.ProposalID = 0 OR 1=1) is always true, so with no proposal given all
                    ' challans pass. The clause serves to open the WHERE for the AND filters that
                    ' follow.
                    strBuilder = strBuilder & " FROM B_ProposalChallans PC Left Outer Join ELLANO_TemplateProposals BP On  BP.ProposalID=PC.ProposalId  Left Outer Join Message Msg On Msg.MsgId=BP.DocId  WHERE (PC.ProposalID = " & plProposalID & " OR 1=1) "
                Else
                    strBuilder = strBuilder + " FROM B_ProposalChallans PC Left Outer Join B_ProjectDetails BP On  BP.ProposalID=PC.ProposalId  Left Outer Join Message Msg On Msg.MsgId=BP.DocId  WHERE (PC.ProposalID = " & plProposalID & " OR 1=1) "
                End If
            End If

            ' The organisation filter is skipped whenever a firm or consultant ID is given. With
            ' piOrgID = 4 and no firm or consultant, this adds PC.OrgID= 4. With piOrgID = 4 and
            ' piFirmId = 9, it adds nothing here, and the firm filter further down narrows the
            ' rows instead.
            If piOrgID > 0 AndAlso piFirmId <= 0 AndAlso piConsultantId <= 0 Then
                strBuilder = strBuilder & " AND PC.OrgID= " & piOrgID
            End If

            ' MessageId is filtered only for positive IDs, and the column is left unqualified.
            If plMessageID > 0 Then
                strBuilder = strBuilder & " AND MessageId= " & plMessageID
            End If

            ' -1 is the "any challan" sentinel. 0 is not, so passing 0 filters for ChallanId = 0.
            If plChallanID <> -1 Then
                strBuilder = strBuilder & " AND ChallanId= " & plChallanID
            End If

            ' The argument is a ready-made comma-separated list placed verbatim inside IN(...), so
            ' "1,3" yields ChallanType in(1,3). The caller is responsible for passing a
            ' syntactically valid list.
            If Trim(psChallanType) <> "" Then
                strBuilder = strBuilder & " AND ChallanType in(" & psChallanType & ")"
            End If

            ' Creator IDs follow the same list convention, with the string "-1" meaning no filter.
            If psChallanCreatedBy <> "-1" Then
                strBuilder = strBuilder & " AND CreatorId in(" & psChallanCreatedBy & ")"
            End If

            ' The stage enters the SQL as the number returned by its GetHashCode.
            If penChallanStage <> clsEnums.enChallanStage.All Then
                strBuilder = strBuilder & " AND ChallanStage = " & penChallanStage.GetHashCode()
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = "01/01/1900"
            End If

            ' A to-date at or before 1900, including the default, is replaced by today, so a
            ' from-date alone means from that day up to today.
            If pdtToDate.Year <= 1900 Then
                pdtToDate = Today
            End If

            ' The range is added only when the from-date is after 1900, so a to-date passed
            ' without a from-date filters nothing. The exact range text comes from
            ' mdlFunctions.GetDateRangeFilteration for the ChallanDate column.
            If pdtFromDate.Year > 1900 Then
                strBuilder = strBuilder & mdlFunctions.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If
            ' VB's & operator writes the enum into the SQL as its numeric value.
            If Not miChallanStatus = clsEnums.enChallanStatus.None Then
                strBuilder = strBuilder & " AND ChallanStatus =  " & miChallanStatus
            End If

            ' Payment statuses are a raw comma-separated list, just as challan types are.
            If Trim(mPaymentStatus) <> "" Then
                strBuilder = strBuilder & " AND PaymentStatus IN (" & mPaymentStatus & ")"
            End If

            ' This is the one bound parameter. The whole piDeptType string is bound as a single
            ' value, so the IN matches only rows whose DeptType equals that string, not each item
            ' of a list.
            If piDeptType <> "-1" Then
                strBuilder = strBuilder & " AND DeptType In (@DeptType)"
                loParams.Add("@DeptType", New DBParameter("@DeptType", DbType.String, piDeptType))
            End If
            ' bChallanNoLike switches between exact matching and contains-matching. In both modes
            ' single quotes are doubled so the value stays inside the SQL literal; for example,
            ' AB'1 becomes 'AB''1' or '%AB''1%'. A blank number adds no condition in either mode.
            If bChallanNoLike = False Then
                If Trim(psChallanNo) <> "" Then
                    strBuilder = strBuilder & " AND ChallanNo ='" & Replace(psChallanNo, "'", "''") & "'"
                End If
            ElseIf bChallanNoLike = True Then
                If Trim(psChallanNo) <> "" Then
                    strBuilder = strBuilder & " AND ChallanNo LIKE '%" & Replace(psChallanNo, "'", "''") & "%'"
                End If
            End If

            ' This compares the raw Msg.State, whereas the selected State column maps a missing
            ' message to 0 through ISNULL. Challans without a Message row are therefore not
            ' matched by a State of 0 here.
            If psState <> "-1" Then
                strBuilder = strBuilder & " AND Msg.State IN (" & psState & ")"
            End If

            ' The form number is quoted as one literal, so it matches a single value exactly even
            ' though IN is used.
            If Trim(psFormNo) <> "" Then
                strBuilder = strBuilder & " AND BP.FormNo IN ('" & Replace(psFormNo, "'", "''") & "')"
            End If

            ' This filters on the challan's own PC.FileNo, not on the computed FileNo column from
            ' the select list.
            If Trim(psFileNo) <> "" Then
                strBuilder = strBuilder & " AND PC.FileNo IN ('" & Replace(psFileNo, "'", "''") & "')"
            End If

            ' Firm and consultant IDs are numbers appended directly; zero or negative means no
            ' filter.
            If piFirmId > 0 Then
                strBuilder = strBuilder & " AND PC.FirmId =" & piFirmId
            End If

            If piConsultantId > 0 Then
                strBuilder = strBuilder & " AND PC.ConsultantId =" & piConsultantId
            End If

            ' Payment-response statuses are another raw comma-separated list.
            If Trim(pspaymentResponse) <> "" Then
                strBuilder = strBuilder & " AND PC.IsPaymentResponseStatus In(" & pspaymentResponse & ")"
            End If

            ' The requested column passes through GetSortColumn, and if that yields blank,
            ' ChallanId becomes the sort key. SortOrder.None matches neither branch, so no ORDER
            ' BY is added and rows come back in the database's own order.
            psSortOnColumn = GetSortColumn(psSortOnColumn)
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrder.Ascending Then
                    strBuilder = strBuilder + " order by " + psSortOnColumn + " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    strBuilder = strBuilder + " order by " + psSortOnColumn + " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    strBuilder = strBuilder + " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    strBuilder = strBuilder + " order by ChallanId DESC"
                End If
            End If

            ' Runs the assembled query with loParams on TCDataSource; the DataSet it returns is
            ' the function's result.
            ldstemp = clsDataAccessFunctions.GetData(strBuilder.ToString, "", Nothing, "TCDataSource", loParams)
            GetChallanRecordByType = ldstemp

        Catch objExp As Exception
            ' Only the exception message is logged. No result is assigned, so callers must be
            ' ready for Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetChallanRecordByType", objExp.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Follows the same query pattern as GetChallanRecordByType, but the query is always scoped to
    ''' one firm and always joined to ELLANO_TemplateProposals. Table names are prefixed by
    ''' clsDataAccessFunctions.DBUser, and the query runs on the DataSource connection instead of
    ''' TCDataSource. Challan type and payment status arrive as enums rather than SQL lists. Errors
    ''' are logged and Nothing is returned.
    ''' </summary>
    Public Function GetChallanRecordByFirmId(Optional ByVal plFirmID As Long = 0, Optional ByVal plChallanID As Long = -1, Optional ByVal psChallanType As clsEnums.enChallanType = clsEnums.enChallanType.All, _
    Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None, _
    Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrder = SortOrder.Ascending, Optional ByVal mPaymentStatus As clsEnums.enPaymentStatus = clsEnums.enPaymentStatus.None, _
    Optional ByVal piDeptType As String = "-1", Optional ByVal psChallanNo As String = "", Optional ByVal psState As String = "-1", Optional ByVal psChallanCreatedBy As String = "-1", Optional ByVal bChallanNoLike As Boolean = False, Optional ByVal penChallanStage As clsEnums.enChallanStage = clsEnums.enChallanStage.All, Optional ByVal piOrgID As Integer = -1) As DataSet

        Dim ldstemp As New DataSet
        Dim strBuilder As String
        Dim loParams As New SortedList

        Try
            ' Unlike the first method, FileNo is selected directly, with no TempNo fallback.
            strBuilder = "SELECT   ChallanId, PC.ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
            " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
            " FileNo, Area, OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
            " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus,  ISnull(Msg.State,0) as State, ValidityDate, " & vbCrLf & _
            " PC.FirmId, FundType, ReferenceChallanID, IsAttemptedOnline, PC.ConsultantId, IsPaymentResponseStatus, PC.PaidAmount, PC.ChallanStage,PC.ULBCode, PC.MessageId,PC.OrgID,PC.IsCustomLogic,PC.IsFullPayReq,PC.Flag,PC.IsAdjusted, PC.CreatorName,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor, PC.RSAppID  "
            ' The firm condition is always present, so it opens the WHERE for the AND filters.
            ' With the default plFirmID of 0, only rows with FirmId = 0 are returned. Message gets
            ' no DBUser prefix.
            strBuilder = strBuilder & " FROM " & clsDataAccessFunctions.DBUser & "B_ProposalChallans PC Left Outer Join " & clsDataAccessFunctions.DBUser & "ELLANO_TemplateProposals BP On  BP.ProposalID=PC.ProposalId  Left Outer Join Message Msg On Msg.MsgId=BP.DocId  WHERE (PC.FirmId = " & plFirmID & ") "

            ' As above, -1 is the no-filter sentinel for the challan ID.
            If plChallanID <> -1 Then
                strBuilder = strBuilder & " AND ChallanId= " & plChallanID
            End If
            ' Unlike GetChallanRecordByType, the organisation filter applies together with the
            ' firm filter.
            If piOrgID > 0 Then
                strBuilder = strBuilder & " AND PC.OrgID=" & piOrgID
            End If
            ' An enum value other than All is written as its number, giving an IN list of exactly
            ' one item.
            If psChallanType <> clsEnums.enChallanType.All Then
                strBuilder = strBuilder & " AND ChallanType in(" & psChallanType & ")"
            End If
            If penChallanStage <> clsEnums.enChallanStage.All Then
                strBuilder = strBuilder & " AND ChallanStage = " & penChallanStage.GetHashCode()
            End If
            ' Creator IDs remain a raw comma-separated list, with "-1" meaning no filter.
            If psChallanCreatedBy <> "-1" Then
                strBuilder = strBuilder & " AND CreatorId in(" & psChallanCreatedBy & ")"
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = "01/01/1900"
            End If

            If pdtToDate.Year <= 1900 Then
                pdtToDate = Today
            End If

            If pdtFromDate.Year > 1900 Then
                strBuilder = strBuilder & mdlFunctions.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If
            If Not miChallanStatus = clsEnums.enChallanStatus.None Then
                strBuilder = strBuilder & " AND ChallanStatus =  " & miChallanStatus
            End If

            ' Asking for either UnPaid or Partially_Paid returns both kinds, since the two are
            ' treated together as not fully paid. Any other status is matched exactly by its
            ' number.
            If Not mPaymentStatus = clsEnums.enPaymentStatus.None Then
                If mPaymentStatus = clsEnums.enPaymentStatus.UnPaid OrElse mPaymentStatus = clsEnums.enPaymentStatus.Partially_Paid Then
                    strBuilder = strBuilder & " AND PaymentStatus IN (" & clsEnums.enPaymentStatus.UnPaid.GetHashCode & ", " & clsEnums.enPaymentStatus.Partially_Paid.GetHashCode & ")"
                Else
                    strBuilder = strBuilder & " AND PaymentStatus = " & mPaymentStatus.GetHashCode()
                End If
            End If


            ' @DeptType is bound as one string value, as in the first method.
            If piDeptType <> "-1" Then
                strBuilder = strBuilder & " AND DeptType In (@DeptType)"
                loParams.Add("@DeptType", New DBParameter("@DeptType", DbType.String, piDeptType))
            End If
            ' Exact or contains matching on the challan number, with quotes doubled, as in
            ' GetChallanRecordByType.
            If bChallanNoLike = False Then
                If Trim(psChallanNo) <> "" Then
                    strBuilder = strBuilder & " AND ChallanNo ='" & Replace(psChallanNo, "'", "''") & "'"
                End If
            ElseIf bChallanNoLike = True Then
                If Trim(psChallanNo) <> "" Then
                    strBuilder = strBuilder & " AND ChallanNo LIKE '%" & Replace(psChallanNo, "'", "''") & "%'"
                End If
            End If
            ' psState is a raw list compared against Msg.State, as in the first method.
            If psState <> "-1" Then
                strBuilder = strBuilder & " AND Msg.State IN (" & psState & ")"
            End If


            ' Sorting follows the same rules as above: GetSortColumn first, ChallanId as the
            ' fallback, and no ORDER BY for SortOrder.None.
            psSortOnColumn = GetSortColumn(psSortOnColumn)
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrder.Ascending Then
                    strBuilder = strBuilder + " order by " + psSortOnColumn + " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    strBuilder = strBuilder + " order by " + psSortOnColumn + " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    strBuilder = strBuilder + " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    strBuilder = strBuilder + " order by ChallanId DESC"
                End If
            End If

            ' Uses the DataSource connection name, unlike the TCDataSource used by the other two
            ' methods.
            ldstemp = clsDataAccessFunctions.GetData(strBuilder.ToString, "", Nothing, "DataSource", loParams)
            GetChallanRecordByFirmId = ldstemp

        Catch objExp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetChallanRecordByFirmId", objExp.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns challans filtered by architect, developer, proposal, message and the usual challan
    ''' fields. The inner joins mean only challans with both a matching template proposal and a
    ''' Message row are returned. The base WHERE 1=1 lets every filter begin with AND. The select
    ''' adds Msg.MsgSubTypId but has no State column. Errors are logged and Nothing is returned.
    ''' </summary>
    Public Function GetChallanByArchitectId(Optional ByVal plProposalID As Long = 0, Optional ByVal plArchitectID As Long = -1, Optional ByVal plChallanID As Long = -1, Optional ByVal psChallanType As clsEnums.enChallanType = clsEnums.enChallanType.All, _
    Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None, _
    Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrder = SortOrder.Ascending, Optional ByVal mPaymentStatus As clsEnums.enPaymentStatus = clsEnums.enPaymentStatus.None, _
    Optional ByVal piDeptType As String = "-1", Optional ByVal psChallanNo As String = "", Optional ByVal plDeveloperID As Long = -1, Optional ByVal penChallanStage As clsEnums.enChallanStage = clsEnums.enChallanStage.All, Optional ByVal plMessageID As Long = 0, Optional ByVal piOrgID As Integer = -1) As DataSet

        Dim ldstemp As New DataSet
        Dim strBuilder As String
        Dim loParams As New SortedList

        Try

            strBuilder = "SELECT   ChallanId, PC.ProposalID as ProposalID , CreatedOn, LastModifiedOn, CreatorClsId, " + _
            vbCrLf + " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt,Msg.MsgSubTypId, " + _
            vbCrLf + " CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo , Area, PC.OwnerName as OwnerName , ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " + _
            vbCrLf + " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, ValidityDate, PC.FirmId, FundType, ReferenceChallanID, " + _
            vbCrLf + " IsAttemptedOnline, ConsultantId, IsPaymentResponseStatus, PC.PaidAmount, PC.ChallanStage,PC.ULBCode , PC.MessageId,PC.OrgID,PC.IsCustomLogic,PC.IsFullPayReq,PC.Flag,PC.IsAdjusted, PC.CreatorName,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor, PC.RSAppID  " + _
            vbCrLf + " FROM B_ProposalChallans PC Inner Join ELLANO_Templateproposals BP On BP.ProposalID=PC.ProposalID  Inner Join Message Msg On Msg.MsgId=BP.DocId Where 1=1 "

            ' Only a positive proposal ID filters here; unlike GetChallanRecordByType, a negative
            ' ID is ignored.
            If plProposalID > 0 Then
                strBuilder = strBuilder & " AND PC.ProposalID= " & plProposalID
            End If
            If plMessageID > 0 Then
                strBuilder = strBuilder & " AND MessageId= " & plMessageID
            End If
            If piOrgID > 0 Then
                strBuilder = strBuilder & " AND PC.OrgID=" & piOrgID
            End If
            If plChallanID <> -1 Then
                strBuilder = strBuilder & " AND ChallanId= " & plChallanID
            End If

            ' Filters on BP.ArchitectId, where -1 means any architect.
            If plArchitectID <> -1 Then
                strBuilder = strBuilder & " AND BP.ArchitectId= " & plArchitectID
            End If
            If plDeveloperID <> -1 Then
                strBuilder = strBuilder & " AND BP.DeveloperName = " & plDeveloperID
            End If

            If psChallanType <> clsEnums.enChallanType.All Then
                strBuilder = strBuilder & " AND ChallanType in(" & psChallanType & ")"
            End If

            If penChallanStage <> clsEnums.enChallanStage.All Then
                strBuilder = strBuilder & " AND ChallanStage = " & penChallanStage.GetHashCode()
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = "01/01/1900"
            End If

            ' Dates are defaulted the same way as in the other methods: the to-date becomes today
            ' when unset, and a range is added only for a from-date after 1900.
            If pdtToDate.Year <= 1900 Then
                pdtToDate = Today
            End If

            If pdtFromDate.Year > 1900 Then
                strBuilder = strBuilder & mdlFunctions.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If
            If Not miChallanStatus = clsEnums.enChallanStatus.None Then
                strBuilder = strBuilder & " AND ChallanStatus =  " & miChallanStatus
            End If

            ' Uses the same UnPaid/Partially_Paid grouping as GetChallanRecordByFirmId.
            If Not mPaymentStatus = clsEnums.enPaymentStatus.None Then
                If mPaymentStatus = clsEnums.enPaymentStatus.UnPaid OrElse mPaymentStatus = clsEnums.enPaymentStatus.Partially_Paid Then
                    strBuilder = strBuilder & " AND PaymentStatus IN (" & clsEnums.enPaymentStatus.UnPaid.GetHashCode & ", " & clsEnums.enPaymentStatus.Partially_Paid.GetHashCode & ")"
                Else
                    strBuilder = strBuilder & " AND PaymentStatus = " & mPaymentStatus.GetHashCode()
                End If
            End If


            If piDeptType <> "-1" Then
                strBuilder = strBuilder & " AND DeptType In (@DeptType)"
                loParams.Add("@DeptType", New DBParameter("@DeptType", DbType.String, piDeptType))
            End If
            ' Only exact challan-number matching is offered here; there is no LIKE mode and no
            ' State filter.
            If Trim(psChallanNo) <> "" Then
                strBuilder = strBuilder & " AND ChallanNo ='" & Replace(psChallanNo, "'", "''") & "'"
            End If

            psSortOnColumn = GetSortColumn(psSortOnColumn)
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrder.Ascending Then
                    strBuilder = strBuilder + " order by " + psSortOnColumn + " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    strBuilder = strBuilder + " order by " + psSortOnColumn + " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    strBuilder = strBuilder + " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    strBuilder = strBuilder + " order by ChallanId DESC"
                End If
            End If

            ' Runs on TCDataSource with loParams, which holds at most the @DeptType parameter.
            ldstemp = clsDataAccessFunctions.GetData(strBuilder.ToString, "", Nothing, "TCDataSource", loParams)
            GetChallanByArchitectId = ldstemp

        Catch objExp As Exception
            ' The log entry names the method GetChallanRecordByArchitectId, so search the logs for
            ' that text.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalChallans", "GetChallanRecordByArchitectId", objExp.Message)
        Finally
        End Try

    End Function
#End Region

#End Region
End Class
