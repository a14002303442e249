Option Strict On
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.VO
Imports RALNETEC.Verification
Imports System.Data.SqlClient
Imports RALNETEC.DataAccess
Imports SETUP_DCR = RALNETEC.BPAMS.Global_ServiceIDs
Imports RALNETEC.BPAMS.HTML
Imports SE.Common.clsDCR

Partial Public Class B_ProjectDetails

#Region " Class Variables"
#End Region

#Region " Get Distinct Project Messages"
    ''' <summary>
    '''   This methode will return Distinct Proposals set for the given Filter 
    ''' </summary>
    Public Function getDistinctProjectMessages(ByVal piMsgType As Short,
        ByVal piMsgSubType As String, Optional ByVal plProposalId As Long = 0,
        Optional ByVal plTargetPostId As Long = 0, Optional ByVal plMsgId As Long = 0,
        Optional ByVal plTargetId As Long = 0, Optional ByVal psState As String = "",
        Optional ByVal psResponderActive As String = "", Optional ByVal psSortBy As String = "Msg.MsgCreateDt",
        Optional ByVal pbSortAscending As Boolean = False, Optional ByVal plMsgSrcPostId As Long = 0,
        Optional ByVal psFileNoLike As String = "", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal plCategoryId As Long = 0, Optional ByVal miCreatedOfficeId As Integer = 0, Optional ByVal miMsgSrcId As Integer = 0, Optional ByVal psSubState As clsEnums.enProposalScrutiny = clsEnums.enProposalScrutiny.None, Optional ByVal psFinalState As String = "", Optional ByVal miIsObjected As BP_Proposal_Status.enIsObjected = BP_Proposal_Status.enIsObjected.NA, Optional ByVal psPaymentSubStatus As String = "", Optional ByVal psDraftState As String = "", Optional ByVal IsMoved As Integer = -1) As DataSet
        ' Builds one SELECT that joins messages to their proposals, adds an AND condition for each
        ' filter argument that differs from its default, appends the sort, and runs it. Every
        ' value is written straight into the SQL text, so list arguments must already be in SQL
        ' list form.
        Dim sbSQL As New StringBuilder()
        Try
            sbSQL.Append(" SELECT Distinct PROP.ProposalId, Msg.MsgId as DocId,0 as NewMsgID,0 as SiteMsgID,0 as FlowID, Msg.StartDate, PROP.DocId as MainMsgId, Msg.State as state, Msg.DraftState,Msg.ThreadId as ThreadId,Title,FormNo,Tempno,PROP.DCRVersion,FileNo,PreviouseFileNo,FolderPath,RevisionNo,PROP.NoofSubmissionAllowed, ")
            sbSQL = sbSQL.Append(" ParentProposalId,Prop.CreatedOfficeId,ApplicantId,OwnerName,OwnerAddress,Owner_ContactNo,Owner_EmailId,Self_Selluse, ")
            sbSQL = sbSQL.Append(" DeveloperName,DeveloperAddress,Developer_ContactNo,Developer_EmailId,Developer_LicenceNo,CaseType,Prop.Category, ")
            ' Person resolves to the consultant when ConsultantID is nonzero and to the applicant
            ' otherwise, so ApplicantName holds the consultant's name whenever one is set. The
            ' CASE columns turn 0, 1 and 2 into text and any other value, NULL included, into '-',
            ' while the matching Flag column keeps the raw number. piMsgSubType goes inside IN
            ' (...) as given, so it must hold at least one item, such as "1,2".
            sbSQL = sbSQL.Append(" ProjectType,ApplicationType,ProposalDate,OwnerPincode,CaseDept, ApprovedOn, PROP.NoofSubmission,CaseTrack,DependentName,SpecialProjectType, Prop.DeveloperID, ") _
            .Append(" PROP.Address1,PROP.Address2,PROP.City,PROP.LandlineNumber,PROP.LocationID, ") _
            .Append(" Msg.Subject as Subject, Msg.MsgCreateDt as CreateOn,Msg.MsgCreateDt,Msg.MsgSubTypId,") _
            .Append(" MFT.ResponderActive,BPS.OtherSubStatus,BPS.IsMoved,") _
            .Append(" case BPS.OwnershipVerificationStatus when 0 then 'Pending' when 1 then 'Shortfall' when 2 then 'Verified'  ELSE '-' END as OwnershipVerificationStatus,") _
            .Append(" BPS.OwnershipVerificationStatus as OwnershipVerificationStatusFlag,BPS.IsObjected,") _
            .Append(" case BPS.SiteSubStatus when 0 then 'Pending' when 1 then 'Shortfall' when 2 then 'Completed'  ELSE '-' END as SiteSubStatus, BPS.SiteSubStatus as SiteSubStatusFlag,") _
            .Append(" isnull(Msg.CATEGORYID,0) as CATEGORYID , P.Name,P.Name as ApplicantName, P.Address,PROP.ApprovedByID,PROP.ApprByName, isnull(RL.LocationName,'') as LocationName FROM Message Msg  ") _
            .Append(" INNER JOIN BP_ProposalMessages PRMSG ON PRMSG.MessageID = Msg.MsgID  ") _
            .Append(" INNER JOIN B_ProjectDetails PROP ON PRMSG.ProposalId = PROP.ProposalId  ") _
            .Append(" LEFT OUTER JOIN BP_Proposal_Status BPS ON BPS.ProposalID = PROP.ProposalId ") _
            .Append(" LEFT OUTER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID ") _
            .Append(" LEFT OUTER JOIN Message_Flow_Target MFT ON MF.FlowId = MFT.FlowId ") _
            .Append(" LEFT OUTER JOIN Record$Location RL On RL.LocationID= PROP.CreatedOfficeId ") _
            .Append(" LEFT OUTER JOIN Person P ON P.PersonId = (case PROP.ConsultantID when 0 then PROP.ApplicantId else PROP.ConsultantID END) ") _
            .Append(" where Msg.MsgTypId =" & piMsgType & " AND Msg.MsgSubTypId IN (" & piMsgSubType & ")")

            ' Numeric ids here filter only when above zero, so 0 and negative values both mean no
            ' filter.
            If plProposalId > 0 Then
                sbSQL.Append(" AND PRMSG.ProposalId = " & plProposalId)
            End If

            ' MFT comes from a LEFT OUTER JOIN, but a condition on it in WHERE drops every message
            ' that has no matching flow target row.
            If plTargetPostId > 0 Then
                sbSQL.Append(" AND MFT.TargetPostId = " & plTargetPostId)
            End If

            ' In the same way, filtering on MF drops messages that have no Message_Flow row.
            If plMsgSrcPostId > 0 Then
                sbSQL.Append(" AND MF.MsgFlowSrcPostId = " & plMsgSrcPostId)
            End If


            If plTargetId > 0 Then
                sbSQL.Append(" AND MFT.TargetId = " & plTargetId)
            End If

            ' psState and psDraftState are placed inside IN (...) unchanged, so each must already
            ' be a comma-separated list of SQL values.
            If psState <> "" Then
                sbSQL.Append(" AND Msg.State IN (").Append(psState).Append(") ")
            End If


            If psDraftState <> "" Then
                sbSQL.Append(" AND Msg.DraftState IN (").Append(psDraftState).Append(") ")
            End If

            If psResponderActive <> "" Then
                ' Unlike psState, this list is passed through GetQuoteForIn before it is placed in
                ' the IN list.
                sbSQL.Append(" AND MFT.ResponderActive IN (").Append(RALNETEC.DataAccess.clsFunctions.GetQuoteForIn(psResponderActive)).Append(") ")
            End If

            If psFileNoLike.Trim() <> "" Then
                ' FileNo may match anywhere in the text, but TempNo only as a prefix. Both sides
                ' are upper-cased, so case is ignored. Single quotes are doubled so they stay
                ' inside the literal. For example, "AB" matches FileNo "X-AB-1" but only a TempNo
                ' that starts with "AB".
                sbSQL.Append(" AND ( UPPER(PROP.FileNo) Like UPPER('%" & psFileNoLike.Trim().Replace("'", "''") & _
                "%') OR  UPPER(PROP.TEMPNO) Like UPPER('" & psFileNoLike.Trim().Replace("'", "''") & "%' )) ")
            End If


            If plMsgId > 0 Then
                sbSQL.Append(" AND Msg.MsgId = " & plMsgId)
            End If

            ' #1/1/1900# marks an unset bound, so that exact date cannot be used as a real one.
            ' Both bounds are inclusive. A to-date at midnight leaves out messages created later
            ' that same day.
            If pdtFromDate <> #1/1/1900# Then
                sbSQL.Append(" AND Msg.MsgCreateDt >= ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(pdtFromDate, False))
            End If

            If pdtToDate <> #1/1/1900# Then
                sbSQL.Append(" AND Msg.MsgCreateDt <= ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(pdtToDate, False))
            End If
            If plCategoryId > 0 Then
                sbSQL.Append(" AND Msg.CategoryID = " & plCategoryId)
            End If

            If miCreatedOfficeId > 0 Then
                sbSQL.Append(" AND Prop.CreatedOfficeId = " & miCreatedOfficeId)
            End If

            If miMsgSrcId > 0 Then
                sbSQL.Append(" AND Msg.MsgSrcId = " & miMsgSrcId)
            End If

            ' The stage value itself is the single item in each status IN list. psFinalState then
            ' narrows the matching sub-status column. Only the Drawing branch passes psFinalState
            ' through GetQuoteForIn. OwnershipVerification adds a clause only when psFinalState is
            ' set. Any other stage above zero adds no condition at all.
            If psSubState > 0 Then
                If psSubState = clsEnums.enProposalScrutiny.Document Then
                    sbSQL.Append(" AND BPS.DocStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        sbSQL.Append(" AND BPS.DocSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.Drawing Then
                    sbSQL.Append(" AND BPS.DwgStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        sbSQL.Append(" AND BPS.DwgSubStatus IN (").Append(RALNETEC.DataAccess.clsFunctions.GetQuoteForIn(psFinalState)).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.SiteVisit Then
                    sbSQL.Append(" AND BPS.SiteStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        sbSQL.Append(" AND BPS.SiteSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.Payment Then
                    sbSQL.Append(" AND BPS.PaymentStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        sbSQL.Append(" AND BPS.PaymentSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.Other Then
                    sbSQL.Append(" AND BPS.OtherStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        sbSQL.Append(" AND BPS.OtherSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.OwnershipVerification Then
                    If psFinalState <> "" Then
                        sbSQL.Append(" AND BPS.OwnershipVerificationStatus IN (").Append(psFinalState).Append(") ")
                    End If
                End If
            End If

            ' NA leaves the filter out. Any other member is written into the SQL through
            ' GetHashCode.
            If miIsObjected <> BP_Proposal_Status.enIsObjected.NA Then
                sbSQL.Append(" AND BPS.IsObjected = " & miIsObjected.GetHashCode())
            End If

            ' The default of -1 adds nothing. A value of 0 or more must match BPS.IsMoved exactly.
            If IsMoved > -1 Then
                sbSQL.Append(" AND BPS.IsMoved = " & IsMoved)
            End If

            ' This applies whether or not the Payment stage was chosen. With both set,
            ' PaymentSubStatus is constrained twice and a row must satisfy both lists.
            If Trim(psPaymentSubStatus) <> "" Then
                sbSQL.Append(" AND BPS.PaymentSubStatus IN (").Append(psPaymentSubStatus).Append(") ")
            End If

            'Sort Condition
            If psSortBy <> "" Then
                ' psSortBy is written as given, so it may name several columns. DESC attaches only
                ' to the last one: with "PROP.ProposalDate, Msg.MsgId", only MsgId sorts
                ' descending. When ascending, no direction is written and SQL's default ascending
                ' order applies.
                sbSQL.Append(" Order By ").Append(psSortBy)

                'Enable Sorting
                If pbSortAscending = False Then
                    sbSQL.Append(" DESC ")
                End If
            Else
                ' This is reached only when the caller passes an empty psSortBy, and it lists the
                ' newest messages first.
                sbSQL.Append(" Order By  Msg.MsgCreateDt  DESC ")
            End If

            ' The query runs on the "TCDataSource" connection with no parameter list, and the
            ' whole DataSet is returned.
            Return clsDataAccessFunctions.GetData(sbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)

        Catch ex As Exception
            ' The failure is logged under this method's name and then rethrown with Throw, which
            ' keeps the original stack trace. Callers receive the exception, not Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectDetails", "getDistinctProjectMessages", ex.Message)
            Throw
        Finally
            sbSQL = Nothing
        End Try
    End Function
#End Region

#Region " Get Project Messages with cc for given DevCons"
    ''' <summary>
    '''   This methode will return  Proposals set for the given Filter 
    ''' </summary>
    Public Function getProposalListWithCC(Optional ByVal psBcpno As String = "", Optional ByVal piMsgId As Long = 0,
                                          Optional ByVal psSortBy As String = "Proj.ProposalID",
                                          Optional ByVal pbSortAscending As Boolean = False, Optional ByVal psCertificateType As String = "",
                                          Optional ByVal piParentProposalId As String = "0", Optional ByVal piMsgSubTypId As Integer = -1, Optional ByVal plSrcId As Integer = -1, Optional ByVal psState As String = "") As DataSet
        ' Each project is joined to its own message through DocId. The sanction and plinth
        ' certificate tables are LEFT OUTER JOINs, so proposals without them still appear with
        ' ISNULL defaults. A proposal with several rows in either table appears once per
        ' combination.
        Dim sbSQL As New StringBuilder()
        Try
            ' The INNER JOIN to Record$Location drops any proposal whose CreatedOfficeId has no
            ' location row. The other queries in this class use a LEFT OUTER JOIN there.
            sbSQL.Append("  SELECT Msg.MsgId as MsgId,Msg.ThreadId as ThreadId,Proj.ProposalID,Msg.State as state,Proj.FileNo as FileNo,Proj.TempNo as tempno,Proj.DCRVersion,") _
            .Append(" Proj.CaseType as CaseType, Proj.RevisionNo as RevNo,RL.LocationName as PethName,Proj.ApplicantId as ApplicantId,") _
            .Append(" ISNULL(BSD.CCNo,'') as CCNO, ISNULL(BSD.CCDate,'')  as CCDate,ISNULL(Proj.ProposalDate,'')  as ProposalInwardDate,") _
            .Append(" ISNULL(BSD.ValidUpto,'') as ValidUpto,ISNULL(BSD.CertificateID,0) as CertificateID,ISNULL(CC_Pemit_Flag,0) as CC_Pemit_Flag,Plc.ApplicationDate,") _
            .Append(" Proj.ParentProposalId,Proj.SpecialProjectType,Proj.ApprovedByID,Proj.ApprByName,Proj.DeveloperID,Proj.OrgID,Proj.ConsultantID, Proj.InitiatorType FROM Message Msg  ") _
            .Append(" INNER JOIN B_ProjectDetails Proj ON Msg.MsgID = Proj.DocId ") _
            .Append(" INNER JOIN Record$Location RL ON RL.LocationId = Proj.CreatedOfficeId ") _
            .Append(" LEFT OUTER JOIN BP_SanctionDetails BSD ON Proj.ProposalID = BSD.ProposalID ") _
            .Append("  LEFT OUTER JOIN ELLANO_PlintCertificate Plc ON PLC.ProposalID = Proj.ProposalID ") _
            .Append(" where 1=1")
            ' "where 1=1" lets every optional filter begin with AND. Here -1 means no filter, and
            ' 0 is treated as a real source id.
            If plSrcId <> -1 Then
                sbSQL.Append(" AND Msg.MsgSrcId = ").Append(plSrcId)
            End If

            ' This is a prefix match on FileNo only, after trimming and doubling quotes. There is
            ' no UPPER, so case sensitivity follows the database collation.
            If psBcpno <> "" Then
                sbSQL.Append(" AND Proj.FileNo Like '" & psBcpno.Trim().Replace("'", "''") & "%'")
            End If

            If piMsgId > 0 Then
                sbSQL.Append(" AND Msg.MsgId = ").Append(piMsgId)
            End If

            ' The parent ids arrive as a list string. Both "" and "0" skip the filter, and "12,15"
            ' becomes ParentProposalId IN (12,15).
            If Trim(piParentProposalId) <> "" AndAlso piParentProposalId <> "0" Then
                sbSQL.Append(" AND Proj.ParentProposalId  IN (").Append(piParentProposalId).Append(")")
            End If

            If piMsgSubTypId <> -1 Then
                sbSQL.Append(" AND Msg.MsgSubTypId = ").Append(piMsgSubTypId)
            End If


            ' CC_Pemit_Flag is compared raw here, though the SELECT shows NULL as 0 through
            ' ISNULL. Rows with no sanction row therefore drop out under this filter.
            If psCertificateType <> "" Then
                sbSQL.Append(" AND CC_Pemit_Flag IN ( ").Append(psCertificateType).Append(" ) ")
            End If

            If Trim(psState) <> "" Then
                sbSQL.Append(" AND Msg.State In (").Append(psState).Append(")")
            End If

            'Sort Condition
            If psSortBy <> "" Then
                sbSQL.Append(" Order By ").Append(psSortBy)

                'Enable Sorting
                If pbSortAscending = False Then
                    ' Unlike getDistinctProjectMessages, an explicit direction is always written.
                    ' It still applies only to the last column listed in psSortBy.
                    sbSQL.Append(" DESC ")
                Else
                    sbSQL.Append(" ASC ")
                End If
            Else
                sbSQL.Append(" Order By  Proj.ProposalID  DESC ")
            End If

            ' The whole DataSet from "TCDataSource" is returned, and any failure is rethrown
            ' below.
            Return clsDataAccessFunctions.GetData(sbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectDetails", "getProposalListWithCC", ex.Message)
            Throw
        Finally
            sbSQL = Nothing
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Returns the movement history of project messages: one row per flow step and target, with the
    ''' sending person's name and the days the step lasted. The INNER JOINs drop steps that have no
    ''' target row or no matching sender in Person.
    ''' </summary>
    Public Function GetFlowDetailsByDate(Optional ByVal plProposalId As Long = 0,
        Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortBy As String = "MF.FlowId", Optional ByVal iPersonId As String = "0", Optional iMsgFlowSrcPostId As Integer = -1, Optional iMsgFlowSrcPostIdIN As Integer = -1) As DataSet

        Dim sbSQL As New StringBuilder()
        Try

            ' CONVERT style 103 gives dd/mm/yyyy. An OutwardDate of 1900-01-01 marks a step still
            ' open, so its days are counted to today. Otherwise, an inward date on day 1 and
            ' outward on day 5 gives 4. A NULL OutwardDate falls to ELSE and yields NULL.
            ' DelayForAlert always counts to today.
            sbSQL.Append(" SELECT MFT.TargetPostId,MF.InwardDate,MF.OutwardDate,MF.Remarks,P.Name, ").Append(
            "(CASE WHEN (CONVERT(VARCHAR(10),MF.OutwardDate, 103) = '01/01/1900')").Append("  THEN datediff(DAY, MF.InwardDate,GETDATE()) ELSE datediff(DAY, MF.InwardDate,MF.OutwardDate)  END) AS NoDelayDays, ").Append(
            "  datediff(DAY, MF.InwardDate,GETDATE()) as DelayForAlert,P.PersonSubClsID,Proj.ApprovedByID,Proj.ApprByName,Proj.OrgID ").Append(
            " FROM Message Msg  ").Append(
            " INNER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID ").Append(
            " INNER JOIN  Message_Flow_Target MFT ON MF.FlowId = MFT.FlowId ").Append(
            " INNER JOIN  Person P ON P.PersonId = MF.Msgflowsrcid ").Append(
            " INNER JOIN  B_ProjectDetails Proj ON Proj.DocId  = Msg.MsgId ").Append(
            " where 1=1")

            ' Only ids above zero filter. This matches the proposal's own message through
            ' Proj.DocId.
            If plProposalId > 0 Then
                sbSQL.Append(" AND Proj.ProposalId = " & plProposalId)
            End If
            ' iMsgFlowSrcPostId excludes steps sent from that post, while iMsgFlowSrcPostIdIN
            ' keeps only steps from that post. Both may be set together. -1 skips either one, and
            ' 0 is a real post id.
            If iMsgFlowSrcPostId > -1 Then
                sbSQL.Append(" AND MF.MsgFlowSrcPostId   <> " & iMsgFlowSrcPostId)
            End If
            If iMsgFlowSrcPostIdIN > -1 Then
                sbSQL.Append(" AND MF.MsgFlowSrcPostId   = " & iMsgFlowSrcPostIdIN)
            End If

            ' The date range applies to the message's creation date, not to the inward or outward
            ' dates of the flow steps.
            If pdtFromDate <> #1/1/1900# Then
                sbSQL.Append(" AND Msg.MsgCreateDt >= ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(pdtFromDate, False))
            End If

            If pdtToDate <> #1/1/1900# Then
                sbSQL.Append(" AND Msg.MsgCreateDt <= ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(pdtToDate, False))
            End If

            'Sort Condition
            If psSortBy <> "" Then
                ' ASC is always written, and there is no descending option. With several columns,
                ' ASC attaches only to the last, which already sorts ascending by default.
                sbSQL.Append(" Order By ").Append(psSortBy)
                sbSQL.Append(" ASC")
            Else
                ' This is reached only when the caller passes an empty psSortBy. The order then
                ' becomes newest message first.
                sbSQL.Append(" Order By  Msg.MsgCreateDt  DESC ")
            End If

            ' Like the other queries here, this runs on "TCDataSource" with values inlined.
            ' Failures are logged and rethrown.
            Return clsDataAccessFunctions.GetData(sbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectDetails", "GetFlowDetailsByDate", ex.Message)
            Throw
        Finally
            sbSQL = Nothing
        End Try
    End Function

End Class
