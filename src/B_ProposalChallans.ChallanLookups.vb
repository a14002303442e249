' Builds SQL SELECT text against B_ProposalChallans and runs it through
' clsDataAccessFunctions.GetData on the TCDataSource connection, returning challan rows filtered
' by ID, challan number, proposal and many optional criteria. The three single-challan lookups
' also pass the first returned row to Ini_Challan, so callers get that call's effect as well as
' the rows. GetChallanRecordByProposalId first counts ELLANO_TemplateProposals to choose which
' proposal table to join, then appends one AND clause for each optional argument moved off its
' sentinel default. Sort text passes through GetSortColumn and numeric lists through
' GetNumericList before reaching the query, and every exception is written to
' clsFunctions.ErrorLog instead of being rethrown.
#Region " Imports "

Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports RALNETEC.DataAccess
Imports CoServer.SEAppSession



#End Region


Partial Public Class B_ProposalChallans
#Region " Properties & Variables "
#End Region

    ''' <summary>
    ''' Fetches the challan with the given ChallanId, optionally narrowed by type, stage, number and
    ''' status, and returns the DataSet. When a row comes back, the first one is handed to
    ''' Ini_Challan. If building or running the query throws, the error is logged and the function
    ''' ends without a Return, so the caller gets Nothing.
    ''' </summary>
    Function GetChallanByChallanID(ByVal plChallanID As Integer, Optional ByVal psChallanType As clsEnums.enChallanType = clsEnums.enChallanType.All, Optional ByVal psChallanNo As String = "ALL", Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrder = SortOrder.Ascending, Optional ByVal penChallanStage As clsEnums.enChallanStage = clsEnums.enChallanStage.All) As DataSet

        Dim strQuery As String
        Dim dsProposal As New DataSet

        Try
            ' A sort text with characters outside the allowed set comes back empty, which drops
            ' the query to the default ChallanId ordering below.
            psSortOnColumn = GetSortColumn(psSortOnColumn)
            'build query string
            strQuery = "SELECT   ChallanId, ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                                " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                                " FileNo, Area, OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                                " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus , ValidityDate, FirmId, FundType, ReferenceChallanID, " & vbCrLf & _
                                " IsAttemptedOnline, ConsultantId, IsPaymentResponseStatus, PaidAmount, ChallanStage,ULBCode, MessageId,OrgID," & vbCrLf & _
                                " IsCustomLogic,IsFullPayReq,Flag,IsAdjusted, CreatorName,InstallmentStatus,DeptCode,IsExemptApplied,ExemptedAmt," & vbCrLf & _
                                " Remarks,IsAmtTransferable,IsDemandFor, RSAppID "
            ' WHERE 1=1 lets every filter that follows begin with AND, whichever of them are
            ' actually added.
            strQuery &= " FROM B_ProposalChallans WHERE 1=1 "


            'Filters 

            strQuery &= " AND ChallanId= " & plChallanID
            ' Concatenating the enum with & writes its numeric value, so the clause reads like
            ' "ChallanType in(2)"; the All value adds no clause.
            If psChallanType <> clsEnums.enChallanType.All Then
                strQuery &= " AND ChallanType in(" & psChallanType & ")"
            End If

            If penChallanStage <> clsEnums.enChallanStage.All Then
                ' For an Integer-backed enum, GetHashCode gives its numeric value, so this
                ' compares ChallanStage to the stage number.
                strQuery &= " AND ChallanStage = " & penChallanStage.GetHashCode
            End If

            ' "ALL" is the sentinel for no number filter; any other text, including an empty
            ' string, adds a clause.
            If psChallanNo <> "ALL" Then
                ' A comma means several numbers were passed; GetComma turns the text into the
                ' contents of the IN list.
                If InStr(1, psChallanNo, ",") > 0 Then
                    psChallanNo = GetComma(psChallanNo)
                    strQuery &= " AND ChallanNo in(" & psChallanNo & ")"
                Else
                    ' A single number is quoted with embedded quotes doubled, so AB'1 is sent as
                    ' 'AB''1'.
                    strQuery &= " AND ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"
                End If

            End If

            ' None adds no clause; other statuses are written as their numeric value.
            If miChallanStatus <> clsEnums.enChallanStatus.None Then
                strQuery &= " AND ChallanStatus =  " & miChallanStatus
            End If

            ' A caller-supplied column wins over the ChallanId default, with ASC or DESC appended
            ' after it.
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrder.Ascending Then
                    strQuery &= " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    strQuery &= " order by " & psSortOnColumn & " DESC "
                End If
            Else
                ' If SortBy is SortOrder.None, neither branch matches and the query has no ORDER
                ' BY at all.
                If SortBy = SortOrder.Ascending Then
                    strQuery &= " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    strQuery &= " order by ChallanId DESC"
                End If
            End If
            dsProposal = clsDataAccessFunctions.GetData(strQuery.ToString(), "", Nothing, "TCDataSource", Nothing)
            ' The result is assumed to hold at least one table; when no challan matches,
            ' Ini_Challan is not called and the empty DataSet is still returned.
            If dsProposal.Tables(0).Rows.Count > 0 Then
                Ini_Challan(dsProposal.Tables(0).Rows(0))
            End If
            Return dsProposal
        Catch ex As Exception
            ' The exception message is only logged; nothing is rethrown, so the caller learns of a
            ' failure only by getting Nothing back.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetChallanRecord", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Looks up a challan by its number, optionally within one ULB code and organisation, and hands
    ''' the first matching row to Ini_Challan. The function declares no return type and has no
    ''' Return statement, so what it hands back is Nothing; its result reaches the caller only
    ''' through the Ini_Challan call.
    ''' </summary>
    Function GetChallanByChallanNo(ByVal psChallanNo As String, Optional ByVal psULBCode As String = "", Optional ByVal piOrgID As Integer = 0)
        Dim strQuery As String
        Dim dsProposal As New DataSet

        Try
            strQuery = "SELECT   ChallanId, ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                                " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                                " FileNo, Area, OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                                " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus , ValidityDate, FirmId, FundType, " & vbCrLf & _
                                " ReferenceChallanID, IsAttemptedOnline, ConsultantId, IsPaymentResponseStatus, PaidAmount, ChallanStage,ULBCode, MessageId,OrgID,IsCustomLogic,IsFullPayReq,Flag,IsAdjusted, CreatorName,InstallmentStatus,DeptCode,IsExemptApplied,ExemptedAmt,Remarks,IsAmtTransferable,IsDemandFor, RSAppID "
            strQuery = strQuery & " FROM B_ProposalChallans WHERE 1=1 "

            'Filters 
            strQuery &= " AND ChallanNo='" & Replace(psChallanNo, "'", "''") & "'"
            ' A blank or all-space ULB code means no ULB filter.
            If Trim(psULBCode) <> "" Then
                strQuery &= " AND ULBCode='" & Replace(psULBCode, "'", "''") & "'"
            End If
            ' Zero and negative organisation IDs leave OrgID unfiltered.
            If piOrgID > 0 Then
                strQuery &= " AND OrgID=" & piOrgID
            End If

            dsProposal = clsDataAccessFunctions.GetData(strQuery.ToString(), "", Nothing, "TCDataSource", Nothing)
            ' When several challans share the number, only the first row the database returns goes
            ' to Ini_Challan, and no ORDER BY fixes which one that is.
            If dsProposal.Tables(0).Rows.Count > 0 Then
                Ini_Challan(dsProposal.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetChallanByChallanNo", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Runs the same ChallanId query as GetChallanByChallanID, with the same filters and the same
    ''' ordering, and also passes the first row to Ini_Challan. Because no return type is declared,
    ''' the DataSet comes back typed as Object. On an exception, the error is logged under
    ''' GetMyDetail and Nothing is returned.
    ''' </summary>
    Function GetMyDetail(ByVal plChallanID As Integer, Optional ByVal psChallanType As clsEnums.enChallanType = clsEnums.enChallanType.All, Optional ByVal psChallanNo As String = "ALL", Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrder = SortOrder.Ascending, Optional ByVal penChallanStage As clsEnums.enChallanStage = clsEnums.enChallanStage.All)

        Dim strQuery As String
        Dim dsProposal As New DataSet

        Try
            strQuery = "SELECT   ChallanId, ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                                " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                                " FileNo, Area, OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                                " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus , ValidityDate, FirmId, FundType, " & vbCrLf & _
                                " ReferenceChallanID, IsAttemptedOnline, ConsultantId, IsPaymentResponseStatus, PaidAmount, ChallanStage,ULBCode, MessageId,OrgID,IsCustomLogic,IsFullPayReq,Flag,IsAdjusted, CreatorName,InstallmentStatus,DeptCode,IsExemptApplied,ExemptedAmt,Remarks,IsAmtTransferable,IsDemandFor, RSAppID "
            strQuery = strQuery & " FROM B_ProposalChallans WHERE 1=1 "
            'Filters 
            strQuery &= " AND ChallanId= " & plChallanID
            ' Validating the sort text here, after the ChallanId clause, changes nothing, because
            ' the result is only used when ORDER BY is appended.
            psSortOnColumn = GetSortColumn(psSortOnColumn)

            If psChallanType <> clsEnums.enChallanType.All Then
                strQuery &= " AND ChallanType in(" & psChallanType & ")"
            End If

            If penChallanStage <> clsEnums.enChallanStage.All Then
                strQuery &= " AND ChallanStage = " & penChallanStage.GetHashCode
            End If

            If psChallanNo <> "ALL" Then
                If InStr(1, psChallanNo, ",") > 0 Then
                    psChallanNo = GetComma(psChallanNo)
                    strQuery = strQuery & " AND ChallanNo in(" & psChallanNo & ")"
                Else
                    strQuery = strQuery & " AND ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"

                End If
            End If

            If miChallanStatus <> clsEnums.enChallanStatus.None Then
                strQuery &= " AND ChallanStatus =  " & miChallanStatus
            End If

            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrder.Ascending Then
                    strQuery &= " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    strQuery &= " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    strQuery &= " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    strQuery &= " order by ChallanId DESC"
                End If
            End If
            ' The query text is already complete at this point; calling ToString on a String
            ' returns the same text.
            dsProposal = clsDataAccessFunctions.GetData(strQuery.ToString(), "", Nothing, "TCDataSource", Nothing)
            If dsProposal.Tables(0).Rows.Count > 0 Then
                Ini_Challan(dsProposal.Tables(0).Rows(0))
            End If
            Return dsProposal
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetMyDetail", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Lists challans joined to their proposal and message records, with about twenty optional
    ''' filters. Each filter stays off while its argument keeps its sentinel default: -1 or "-1" for
    ''' the ID and list arguments, 0 for proposal, message and organisation, blank for the text
    ''' arguments, and None or All for the enums. On an exception, the error is logged and Nothing
    ''' is returned.
    ''' </summary>
    Function GetChallanRecordByProposalId(Optional ByVal plProposalID As Long = 0 _
                                        , Optional ByVal plChallanID As Long = -1 _
                                        , Optional ByVal psChallanType As clsEnums.enChallanType = clsEnums.enChallanType.All _
                                        , Optional ByVal pdtFromDate As Date = #1/1/1900# _
                                        , Optional ByVal pdtToDate As Date = #1/1/1900# _
                                        , Optional ByVal miChallanStatus As clsEnums.enChallanStatus = clsEnums.enChallanStatus.None, Optional ByVal psSortOnColumn As String = "" _
                                        , Optional ByVal SortBy As SortOrder = SortOrder.Ascending _
                                        , Optional ByVal mPaymentStatus As clsEnums.enPaymentStatus = clsEnums.enPaymentStatus.None _
                                        , Optional ByVal piDeptType As String = "-1" _
                                        , Optional ByVal psChallanNo As String = "" _
                                        , Optional ByVal psState As String = "-1" _
                                        , Optional ByVal psChallanCreatedBy As String = "-1" _
                                        , Optional ByVal bChallanNoLike As Boolean = False _
                                        , Optional ByVal psFormNo As String = "" _
                                        , Optional ByVal psPaymentStatus As String = "" _
                                        , Optional ByVal penChallanStage As clsEnums.enChallanStage = clsEnums.enChallanStage.All, Optional ByVal plMessageID As Long = 0 _
                                        , Optional ByVal piOrgID As Integer = 0 _
                                        , Optional ByVal psDeptCode As String = "" _
                                        , Optional ByVal psFileNo As String = "") As DataSet

        Dim strQuery As String

        Dim dsProposal As New DataSet
        Dim dstemplate As New DataSet
        Dim intTmpCount As Integer
        Try
            strQuery = "Select Count(ProposalID) as Total From ELLANO_TemplateProposals "
            dstemplate = clsDataAccessFunctions.GetData(strQuery.ToString(), "", Nothing, "TCDataSource", Nothing)
            ' The total counts every row in ELLANO_TemplateProposals, not just this proposal's.
            ' Any row at all switches every query below to join that table (BCPNO, OwnerFName)
            ' instead of B_ProjectDetails (FileNo, OwnerName). A COUNT query always returns
            ' one row, so Rows(0) exists.
            intTmpCount = dstemplate.Tables(0).Rows(0)("Total")


            ' A non-zero proposal ID, including a negative one, restricts the rows to that
            ' proposal. Zero takes the ElseIf branch, so strQuery is always assigned before the
            ' filters are appended.
            If plProposalID <> 0 Then
                If intTmpCount > 0 Then

                    ' From the template table, FileNo falls back to TempNo when BCPNO is an empty
                    ' string. The owner, address and architect columns are taken from both BP and
                    ' PC, so the result has both sets.
                    strQuery = "SELECT   ChallanId, PC.ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                                " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                                " CASE BP.BCPNO  WHEN '' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo, Area, BP.OwnerFName, ArchitectTypeName, OwnerAddrress , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                                " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus,  ISnull(Msg.State,0) as State, ValidityDate, PC.FirmId, FundType, " & vbCrLf & _
                                " ReferenceChallanID, PC.OwnerName, PC.Address, PC.ArchitectName, IsAttemptedOnline, PC.ConsultantId, " & vbCrLf & _
                                " IsPaymentResponseStatus, PC.PaidAmount, PC.ChallanStage,PC.ULBCode , PC.MessageId,PC.OrgID,PC.IsCustomLogic,PC.IsFullPayReq,PC.Flag,PC.IsAdjusted, PC.CreatorName,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor, PC.RSAppID "
                    strQuery = strQuery & " FROM B_ProposalChallans PC" & _
                                          " Left Outer Join ELLANO_TemplateProposals BP On  BP.ProposalID=PC.ProposalId " & _
                                          " Left Outer Join Message Msg On Msg.MsgId=BP.DocId " & _
                                          " WHERE PC.ProposalID = " & plProposalID
                Else
                    ' The same column layout drawn from B_ProjectDetails: FileNo falls back to
                    ' TempNo when FileNo is empty, and the owner name comes from BP.
                    strQuery = "SELECT   ChallanId, PC.ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                                " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                                " CASE BP.FileNo  WHEN '' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo, Area, BP.OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                                " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus,  ISnull(Msg.State,0) as State, ValidityDate, PC.FirmId, FundType, " & vbCrLf & _
                                " ReferenceChallanID, IsAttemptedOnline,PC.ConsultantId,IsPaymentResponseStatus, PC.PaidAmount, PC.ChallanStage ,PC.ULBCode , PC.MessageId,PC.OrgID,PC.IsCustomLogic,PC.IsFullPayReq,PC.Flag,PC.IsAdjusted, PC.CreatorName,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor, PC.RSAppID "
                    strQuery = strQuery & " FROM B_ProposalChallans PC" & _
                                          " Left Outer Join B_ProjectDetails BP On  BP.ProposalID=PC.ProposalId " & _
                                          " Left Outer Join Message Msg On Msg.MsgId=BP.DocId " & _
                                          " WHERE PC.ProposalID = " & plProposalID
                End If
            ElseIf plProposalID = 0 Then
                If intTmpCount > 0 Then

                    strQuery = "SELECT   ChallanId, PC.ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                                " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                                " CASE BP.BCPNO  WHEN '' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo, Area, BP.OwnerFName, ArchitectTypeName, OwnerAddrress , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                                " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus,  ISnull(Msg.State,0) as State, ValidityDate, PC.FirmId, FundType, " & vbCrLf & _
                                " ReferenceChallanID, PC.OwnerName, PC.Address, PC.ArchitectName, IsAttemptedOnline,PC.ConsultantId, " & vbCrLf & _
                                " IsPaymentResponseStatus, PC.PaidAmount, PC.ChallanStage,PC.ULBCode , PC.MessageId,PC.OrgID,PC.IsCustomLogic,PC.IsFullPayReq," & vbCrLf & _
                                " PC.Flag,PC.IsAdjusted, PC.CreatorName,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks," & vbCrLf & _
                                " PC.IsAmtTransferable,PC.IsDemandFor, PC.RSAppID "
                    strQuery = strQuery & " FROM B_ProposalChallans PC" & _
                                          " Left Outer Join ELLANO_TemplateProposals BP On  BP.ProposalID=PC.ProposalId " & _
                                          " Left Outer Join Message Msg On Msg.MsgId=BP.DocId " & _
                                          " WHERE (PC.ProposalID = " & plProposalID & " OR 1=1) "
                Else
                    strQuery = "SELECT   ChallanId, PC.ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf & _
                                " CreatorId, ChallanNo, Challandate, ChallanType, TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, " & vbCrLf & _
                                " CASE BP.FileNo  WHEN '' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo, Area, BP.OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf & _
                                " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus,  ISnull(Msg.State,0) as State, ValidityDate, PC.FirmId, FundType, " & vbCrLf & _
                                " ReferenceChallanID, IsAttemptedOnline, PC.ConsultantId, IsPaymentResponseStatus, PC.PaidAmount, PC.ChallanStage,PC.ULBCode  , PC.MessageId,PC.OrgID,PC.IsCustomLogic,PC.IsFullPayReq,PC.Flag,PC.IsAdjusted, PC.CreatorName,PC.InstallmentStatus,PC.DeptCode,PC.IsExemptApplied,PC.ExemptedAmt,PC.Remarks,PC.IsAmtTransferable,PC.IsDemandFor, PC.RSAppID "
                    strQuery = strQuery & " FROM B_ProposalChallans PC" & _
                                           " Left Outer Join B_ProjectDetails BP On  BP.ProposalID=PC.ProposalId " & _
                                           " Left Outer Join Message Msg On Msg.MsgId=BP.DocId " & _
                                           " WHERE (PC.ProposalID = " & plProposalID & " OR 1=1) "
                End If

            End If
            ' A file number matches either the main number or the temporary number, using the
            ' column names of whichever table was joined above.
            If psFileNo <> "" Then
                If intTmpCount > 0 Then
                    strQuery &= " AND (BP.BCPNO=" & clsFunctions.GetQuote(psFileNo, False) & " OR BP.TempNo=" & clsFunctions.GetQuote(psFileNo, False) & ")"
                Else
                    strQuery &= " AND (BP.FileNo=" & clsFunctions.GetQuote(psFileNo, False) & " OR BP.TempNo=" & clsFunctions.GetQuote(psFileNo, False) & ")"
                End If
            End If
            ' -1 is the no-filter sentinel here, so passing 0 really filters on ChallanId = 0.
            If plChallanID <> -1 Then
                strQuery = strQuery & " AND ChallanId= " & plChallanID
            End If
            If plMessageID > 0 Then
                strQuery &= " AND MessageId= " & plMessageID
            End If
            ' OrgID is qualified with PC because both joined tables could expose a column of that
            ' name.
            If piOrgID > 0 Then
                strQuery &= " AND PC.OrgID=" & piOrgID
            End If
            If psChallanType <> clsEnums.enChallanType.All Then
                strQuery &= " AND ChallanType in(" & psChallanType & ")"
            End If
            If penChallanStage <> clsEnums.enChallanStage.All Then
                strQuery &= " AND ChallanStage = " & penChallanStage.GetHashCode
            End If
            If psChallanCreatedBy <> "-1" Then
                ' The creator list is rebuilt by GetNumericList: "5, 12" becomes "5,12". A
                ' non-numeric entry throws, which the Catch below logs, and the function returns
                ' Nothing.
                strQuery &= " AND CreatorId in(" & GetNumericList(psChallanCreatedBy) & ")"
            End If
            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = "01/01/1900"
            ' A To date in or before year 1900, such as the default, becomes today, so a From date
            ' alone selects from that date up to today.
            If pdtToDate.Year <= 1900 Then pdtToDate = Today
            If psDeptCode <> "" Then
                strQuery &= " AND PC.DeptCode=" & clsFunctions.GetQuote(psDeptCode, False)
            End If
            ' The date range is applied only when the From date is after 1900; a To date given on
            ' its own has no effect. GetDateRangeFilteration builds the BETWEEN clause on
            ' ChallanDate.
            If pdtFromDate.Year > 1900 Then
                strQuery &= GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If
            If miChallanStatus <> clsEnums.enChallanStatus.None Then
                strQuery &= " AND ChallanStatus =  " & miChallanStatus
            End If
            ' Multiple takes its statuses from psPaymentStatus as a numeric list, and a blank list
            ' adds no filter at all.
            If mPaymentStatus = clsEnums.enPaymentStatus.Multiple Then
                If Trim(psPaymentStatus) <> "" Then
                    strQuery &= " AND PaymentStatus in (" & GetNumericList(psPaymentStatus) & ")"
                End If
            ElseIf mPaymentStatus <> clsEnums.enPaymentStatus.None Then
                ' Asking for UnPaid or for Partially_Paid returns both, so either choice lists
                ' every challan with an outstanding balance.
                If mPaymentStatus = clsEnums.enPaymentStatus.UnPaid OrElse mPaymentStatus = clsEnums.enPaymentStatus.Partially_Paid Then
                    strQuery &= " AND PaymentStatus IN (" & clsEnums.enPaymentStatus.UnPaid.GetHashCode & ", " & clsEnums.enPaymentStatus.Partially_Paid.GetHashCode & ")"
                Else
                    ' Any other status except None is matched exactly, by its numeric value.
                    strQuery &= " AND PaymentStatus = " & mPaymentStatus.GetHashCode
                End If
            End If

            If piDeptType <> "-1" Then
                ' The whole string becomes one quoted literal, so "A,B" matches a DeptType equal
                ' to A,B and not A or B separately.
                strQuery &= " AND DeptType In ('" & Replace(piDeptType, "'", "''") & "')"
            End If
            ' An exact match is the default; when bChallanNoLike is set, the number is wrapped in
            ' % on both sides, so "12" also matches "A1234".
            If Not bChallanNoLike Then
                If Trim(psChallanNo) <> "" Then
                    strQuery &= " AND ChallanNo ='" & Replace(psChallanNo, "'", "''") & "'"
                End If
            ElseIf bChallanNoLike Then
                If Trim(psChallanNo) <> "" Then
                    strQuery &= " AND ChallanNo LIKE '%" & Replace(psChallanNo, "'", "''") & "%'"
                End If
            End If
            If psState <> "-1" Then
                ' This compares the raw Msg.State and not the ISNULL value, so challans with no
                ' message row never pass a state filter.
                strQuery &= " AND Msg.State IN (" & GetNumericList(psState) & ")"
            End If
            'Filters 
            If Trim(psFormNo) <> "" Then
                ' As with DeptType, the form number is one quoted literal inside IN, not a split
                ' list.
                strQuery &= " AND BP.FormNo IN ('" & Replace(psFormNo, "'", "''") & "')"
            End If
            ' The sort column may name a qualified column such as PC.ChallanDate, since dots and
            ' brackets pass GetSortColumn.
            psSortOnColumn = GetSortColumn(psSortOnColumn)

            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrder.Ascending Then
                    strQuery &= " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    strQuery &= " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    strQuery &= " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    strQuery &= " order by ChallanId DESC"
                End If
            End If


            ' Unlike the single-challan lookups, this method returns all matching rows and does
            ' not call Ini_Challan.
            dsProposal = clsDataAccessFunctions.GetData(strQuery.ToString(), "", Nothing, "TCDataSource", Nothing)
            Return dsProposal
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "GetChallanRecordByProposalId", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Turns a comma-separated list into digits-only text for an IN clause. Each item is trimmed
    ''' and parsed as a Long, then written back, so " 007, 3" becomes "7,3". An empty input splits
    ''' into one empty item, which fails to parse, so "" also throws ArgumentException instead of
    ''' producing an empty list.
    ''' </summary>
    Private Function GetNumericList(ByVal psValues As String) As String
        Dim lstValues As New List(Of String)
        For Each sItem As String In psValues.Split(","c)
            Dim lValue As Long
            ' Stopping at the first bad item keeps any non-numeric text out of the SQL; callers
            ' rely on their own Catch to handle the throw.
            If Not Long.TryParse(Trim(sItem), lValue) Then
                Throw New ArgumentException("Invalid list value.")
            End If
            lstValues.Add(lValue.ToString())
        Next
        ' Values are joined with bare commas, in the order given, and duplicates are kept.
        Return String.Join(",", lstValues)
    End Function

    ''' <summary>
    ''' Returns the sort text unchanged when it has only letters, digits, underscores, dots, square
    ''' brackets, whitespace and commas, so "ChallanDate, ChallanNo" passes. Nothing, or text with
    ''' any other character such as a quote, semicolon or parenthesis, gives "", and callers then
    ''' sort on ChallanId. An empty string matches the pattern and is returned as it is.
    ''' </summary>
    Private Function GetSortColumn(ByVal psSortOnColumn As String) As String
        If psSortOnColumn Is Nothing OrElse Not Regex.IsMatch(psSortOnColumn, "^[\w\.\[\]\s,]*$") Then
            Return ""
        End If
        Return psSortOnColumn
    End Function
End Class
