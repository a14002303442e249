' Builds and runs one parameterized SELECT that lists proposal messages joined with their project
' details, flow targets, applicant or consultant, status row, plot and office, and returns the
' first result table. Every filter argument is bound as a named parameter up front, but a WHERE
' clause is appended only when its argument differs from its "off" value. The off values are an
' empty string, -1, a 1900-01-01 date, or a None or NA enum member. Three Boolean switches add
' description columns together with their matching lookup joins. An optional sort clause is
' appended last, before the query is sent to the named data source.
Imports System.Data
Imports RALNETEC.DataAccess
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class B_ProjectDetails

#Region "GetList"
    ''' <summary>
    ''' Returns Nothing instead of a table when any step throws, because the Catch block only logs.
    ''' Off values differ by argument: piOrgID, piLocationId and piCreatedOfficeId filter only when
    ''' above zero, so 0 also turns them off. piIsMoved filters when above -1, so 0 is a real filter
    ''' value. The 1900-01-01 dates and psSortBy "ProposalId" with a descending order are the
    ''' defaults. psDataSource names the connection handed to the data-access layer.
    ''' </summary>
    Public Shared Function GetDistinctProposalList(Optional ByVal piMsgTypId As Integer = -1, _
                                        Optional ByVal piMsgSubTypId As Integer = -1, _
                                        Optional ByVal plSrcId As Integer = -1, _
                                        Optional ByVal plTargetId As Integer = -1, _
                                        Optional ByVal psTargetPostID As String = "", _
                                        Optional ByVal psState As String = "", _
                                        Optional ByVal psSubState As clsEnums.enProposalScrutiny = clsEnums.enProposalScrutiny.None, _
                                        Optional ByVal psFinalState As String = "", _
                                        Optional ByVal psResponderActive As String = "", _
                                        Optional ByVal psSortBy As String = "ProposalId", _
                                        Optional ByVal pbSortAscending As Boolean = False, _
                                        Optional ByVal pdtStartFromDate As Date = #1/1/1900#, _
                                        Optional ByVal pdtStartToDate As Date = #1/1/1900#, _
                                        Optional ByVal psFileNo As String = "", _
                                        Optional ByVal psTEMPNo As String = "", _
                                        Optional ByVal piMsgFlowSrcId As Integer = -1, _
                                        Optional ByVal pdtProposalFromDate As Date = #1/1/1900#, _
                                        Optional ByVal pdtProposalToDate As Date = #1/1/1900#, _
                                        Optional ByVal psOwnerName As String = "", _
                                        Optional ByVal psApplicantName As String = "", _
                                        Optional ByVal piMessageMode As Integer = -1, _
                                        Optional ByVal psCaseTrack As String = "", _
                                        Optional ByVal piProposalId As Integer = -1, _
                                        Optional ByVal piParentProposalId As Integer = -1, _
                                        Optional ByVal psFormNo As String = "", _
                                        Optional ByVal psCaseDept As String = "", _
                                        Optional ByVal psRejectionType As String = "", _
                                        Optional ByVal enNoofSubmissionFilter As enFilterType = enFilterType.None, _
                                        Optional ByVal piNoOfSubmission As Integer = -1, _
                                        Optional ByVal enApprovedByIdFilter As enFilterType = enFilterType.None, _
                                        Optional ByVal piApprovedById As Integer = -1, _
                                        Optional ByVal piCreatedOfficeId As Integer = -1, _
                                        Optional ByVal psOfficeCode As String = "", _
                                        Optional ByVal psColonyPlotName As String = "", _
                                        Optional ByVal psPlotVerified As String = "", _
                                        Optional ByVal psIsVerifyByDCRCell As String = "", _
                                        Optional ByVal pbIsPermanentReject As Boolean = False, _
                                        Optional ByVal psIsDrawingSigned As String = "", _
                                        Optional ByVal psIsCertificateSigned As String = "", _
                                        Optional ByVal psProjectType As String = "", _
                                        Optional ByVal miIsObjected As BP_Proposal_Status.enIsObjected = BP_Proposal_Status.enIsObjected.NA, _
                                        Optional ByVal psPaymentSubStatus As String = "", _
                                        Optional ByVal psDraftState As String = "", _
                                        Optional ByVal piOrgID As Integer = -1, _
                                        Optional ByVal pbShowProjectTypeDesc As Boolean = True, _
                                        Optional ByVal pbShowCaseTypeDesc As Boolean = True, _
                                        Optional ByVal pbShowSpecialProjectTypeDesc As Boolean = True, _
                                        Optional ByVal piLocationId As Integer = -1, _
                                        Optional ByVal piIsMoved As Integer = -1, _
                                        Optional ByVal pdtFirstSubmitDateFromDate As Date = #1/1/1900#, _
                                        Optional ByVal pdtFirstSubmitDateToDate As Date = #1/1/1900#, _
                                        Optional ByVal psDataSource As String = "TCDataSource") As DataTable
        ' The initial capacity of 250 is only a starting size; the builder grows as the long
        ' column list and filters are appended.
        Dim strSQL As New StringBuilder(250)
        Dim strProjectTypeDescSql As String
        ' Keyed by parameter name, so adding two parameters with the same name makes
        ' SortedList.Add throw an ArgumentException and the method returns Nothing. Any new
        ' parameter needs a unique key.
        Dim objSQLParams As System.Collections.SortedList = New System.Collections.SortedList

        Try

            ' Every parameter is bound whether or not its filter is used. The SQL text built below
            ' refers only to those whose conditions were appended.
            objSQLParams.Add("@MsgTypId", New DBParameter("@MsgTypId", DbType.Int32, piMsgTypId))
            objSQLParams.Add("@MsgSubTypId", New DBParameter("@MsgSubTypId", DbType.Int32, piMsgSubTypId))
            objSQLParams.Add("@SrcId", New DBParameter("@SrcId", DbType.Int32, plSrcId))
            objSQLParams.Add("@TargetId", New DBParameter("@TargetId", DbType.Int32, plTargetId))
            objSQLParams.Add("@TargetPostID", New DBParameter("@TargetPostID", DbType.String, psTargetPostID))
            objSQLParams.Add("@State", New DBParameter("@State", DbType.String, psState))
            ' GetHashCode on an Integer-based enum yields its numeric value, so @SubState carries
            ' the scrutiny kind's number. The branches below compare that number against a status
            ' column.
            objSQLParams.Add("@SubState", New DBParameter("@SubState", DbType.Int32, psSubState.GetHashCode))
            objSQLParams.Add("@FinalState", New DBParameter("@FinalState", DbType.String, psFinalState))
            objSQLParams.Add("@ResponderActive", New DBParameter("@ResponderActive", DbType.String, psResponderActive))
            objSQLParams.Add("@SortBy", New DBParameter("@SortBy", DbType.String, psSortBy))
            objSQLParams.Add("@StartFromDate", New DBParameter("@StartFromDate", DbType.DateTime, pdtStartFromDate))
            objSQLParams.Add("@StartToDate", New DBParameter("@StartToDate", DbType.DateTime, pdtStartToDate))
            objSQLParams.Add("@FileNo", New DBParameter("@FileNo", DbType.String, psFileNo))
            objSQLParams.Add("@TEMPNo", New DBParameter("@TEMPNo", DbType.String, psTEMPNo))
            objSQLParams.Add("@MsgFlowSrcId", New DBParameter("@MsgFlowSrcId", DbType.Int32, piMsgFlowSrcId))
            objSQLParams.Add("@ProposalFromDate", New DBParameter("@ProposalFromDate", DbType.DateTime, pdtProposalFromDate))
            objSQLParams.Add("@ProposalToDate", New DBParameter("@ProposalToDate", DbType.DateTime, pdtProposalToDate))
            objSQLParams.Add("@FirstSubmitDateFromDate", New DBParameter("@FirstSubmitDateFromDate", DbType.DateTime, pdtFirstSubmitDateFromDate))
            objSQLParams.Add("@FirstSubmitDateToDate", New DBParameter("@FirstSubmitDateToDate", DbType.DateTime, pdtFirstSubmitDateToDate))
            objSQLParams.Add("@OwnerName", New DBParameter("@OwnerName", DbType.String, psOwnerName))
            objSQLParams.Add("@ApplicantName", New DBParameter("@ApplicantName", DbType.String, psApplicantName))
            objSQLParams.Add("@MessageMode", New DBParameter("@MessageMode", DbType.Int32, piMessageMode))
            objSQLParams.Add("@CaseTrack", New DBParameter("@CaseTrack", DbType.String, psCaseTrack))
            objSQLParams.Add("@ProposalId", New DBParameter("@ProposalId", DbType.Int32, piProposalId))
            objSQLParams.Add("@ParentProposalId", New DBParameter("@ParentProposalId", DbType.Int32, piParentProposalId))
            objSQLParams.Add("@FormNo", New DBParameter("@FormNo", DbType.String, psFormNo))
            objSQLParams.Add("@CaseDept", New DBParameter("@CaseDept", DbType.String, psCaseDept))
            objSQLParams.Add("@RejectionType", New DBParameter("@RejectionType", DbType.String, psRejectionType))
            ' Both comparison-kind enums are passed as numbers too, although the SQL only uses
            ' them to choose which operator text to append.
            objSQLParams.Add("@NoofSubmissionFilter", New DBParameter("@NoofSubmissionFilter", DbType.Int32, enNoofSubmissionFilter.GetHashCode))
            objSQLParams.Add("@NoOfSubmission", New DBParameter("@NoOfSubmission", DbType.Int32, piNoOfSubmission))
            objSQLParams.Add("@ApprovedByIdFilter", New DBParameter("@ApprovedByIdFilter", DbType.Int32, enApprovedByIdFilter.GetHashCode))
            objSQLParams.Add("@ApprovedById", New DBParameter("@ApprovedById", DbType.Int32, piApprovedById))
            objSQLParams.Add("@CreatedOfficeId", New DBParameter("@CreatedOfficeId", DbType.Int32, piCreatedOfficeId))
            objSQLParams.Add("@OfficeCode", New DBParameter("@OfficeCode", DbType.String, psOfficeCode))
            objSQLParams.Add("@ColonyPlotName", New DBParameter("@ColonyPlotName", DbType.String, psColonyPlotName))
            objSQLParams.Add("@PlotVerified", New DBParameter("@PlotVerified", DbType.String, psPlotVerified))
            objSQLParams.Add("@IsVerifyByDCRCell", New DBParameter("@IsVerifyByDCRCell", DbType.String, psIsVerifyByDCRCell))
            objSQLParams.Add("@OrgID", New DBParameter("@OrgID", DbType.Int32, piOrgID))
            objSQLParams.Add("@IsDrawingSigned", New DBParameter("@IsDrawingSigned", DbType.String, psIsDrawingSigned))
            objSQLParams.Add("@IsCertificateSigned", New DBParameter("@IsCertificateSigned", DbType.String, psIsCertificateSigned))
            objSQLParams.Add("@ProjectType", New DBParameter("@ProjectType", DbType.String, psProjectType))
            objSQLParams.Add("@IsObjected", New DBParameter("@IsObjected", DbType.Int32, miIsObjected.GetHashCode))
            objSQLParams.Add("@PaymentSubStatus", New DBParameter("@PaymentSubStatus", DbType.String, psPaymentSubStatus))
            objSQLParams.Add("@DraftState", New DBParameter("@DraftState", DbType.String, psDraftState))
            ' Boolean.GetHashCode gives 1 for True and 0 for False, so these three switches travel
            ' as 0 or 1 integers.
            objSQLParams.Add("@ShowProjectTypeDesc", New DBParameter("@ShowProjectTypeDesc", DbType.Int32, pbShowProjectTypeDesc.GetHashCode))
            objSQLParams.Add("@ShowCaseTypeDesc", New DBParameter("@ShowCaseTypeDesc", DbType.Int32, pbShowCaseTypeDesc.GetHashCode))
            objSQLParams.Add("@ShowSpecialProjectTypeDesc", New DBParameter("@ShowSpecialProjectTypeDesc", DbType.Int32, pbShowSpecialProjectTypeDesc.GetHashCode))
            objSQLParams.Add("@LocationId", New DBParameter("@LocationId", DbType.Int32, piLocationId))
            objSQLParams.Add("@IsMoved", New DBParameter("@IsMoved", DbType.Int32, piIsMoved))


            ' Each description column refers to alias PT, CT or ST, which is joined only under the
            ' same flag further down. A column and its join must be enabled or dropped together,
            ' or the query references an unknown alias.
            If pbShowProjectTypeDesc Then
                strProjectTypeDescSql = ",ISNULL(PT.Description,'') ProjectTypeDesc"
            End If
            If pbShowCaseTypeDesc Then
                ' If the first flag was False the string is still Nothing here, and VB's &= treats
                ' Nothing as an empty string. For example, only pbShowCaseTypeDesc True yields
                ' ",IsNull(CT.Description,'') CaseTypeDesc".
                strProjectTypeDescSql &= ",IsNull(CT.Description,'') CaseTypeDesc"
            End If
            If pbShowSpecialProjectTypeDesc Then
                strProjectTypeDescSql &= ",ISNULL(ST.Description,'') SpecialProjectTypeDesc"
            End If

            ' The lookup function's results are wrapped in Isnull so NewMsgID and SiteMsgID are 0
            ' rather than NULL when it finds nothing. DISTINCT collapses rows repeated by the flow
            ' and target joins, but rows that differ in any selected target column stay separate.
            strSQL.Append("SELECT Distinct Msg.MsgId,Msg.MsgId as MainMsgId,Isnull(dbo.getMsgFlowMsgid(BP.ProposalId,3,17),0) as NewMsgID,")
            strSQL.Append(" Isnull(dbo.getMsgFlowMsgid(BP.ProposalId,3,18),0) as SiteMsgID,Msg.State,Msg.DraftState,Msg.StartDate,MT.ResponderActive,OrgP.Name, 0 as FlowStatus,BP.DocId")
            ' Returns TempNo in the FileNo column when FileNo is an empty string. A NULL FileNo
            ' does not match WHEN '' and is returned as NULL.
            strSQL.Append(",CASE BP.FileNo  WHEN '' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo,Msg.MsgCreateDt,MsgDocument.Remarks, BP.Category ")
            strSQL.Append(",Msg.StartDate, Msg.LastModified,Msg.FirstSubmitDate,Msg.SubmittedON, Msg.Resolved, Msg.MsgSrcId,BP.CaseType, BP.OwnerName,BP.TempNo,BP.DCRVersion")
            strSQL.Append(",BP.RevisionNo,isNull(BP.ProposalId,0) as ProposalId ,isnull(BP.OwnerAddress,'') as OwnerAddress")
            ' Status codes 0, 1 and 2 become readable text, and any other value, including NULL
            ' from a missing status row, becomes '-'. The raw code is also returned as a separate
            ' Flag column so callers can test the number.
            strSQL.Append(",case BPS.OwnershipVerificationStatus when 0 then 'Pending' when 1 then 'Shortfall' when 2 then 'Verified'  ELSE '-' END as OwnershipVerificationStatus").Append(", BPS.OwnershipVerificationStatus as OwnershipVerificationStatusFlag, BPS.IsObjected,BPS.IsPermanentReject")
            strSQL.Append(", case BPS.SiteSubStatus when 0 then 'Pending' when 1 then 'Shortfall' when 2 then 'Completed'  ELSE '-' END as SiteSubStatus, BPS.SiteSubStatus as SiteSubStatusFlag")
            strSQL.Append(", BP.OwnerPincode,BP.ProjectType,BP.ProposalDate,P.Name as ApplicantName,P.Address,BPS.DwgSubStatus,BP.NoofSubmission, BP.ApprovedOn, ")
            strSQL.Append(" isnull(RL.LocationName,'') as LocationName,BPS.DocReceiveDate, BP.CaseTrack as  CaseTrack, OwnerAadhar,Ref_File_No,CertifyingOrgID,ProjofFlowVer,ConsultantType,ProjectID,ProjectSource,OwnerParentName,ProjectNature,")
            strSQL.Append(" BP.DependentName,BP.SpecialProjectType,MT.TargetId,Msg.MsgSubTypId,BP.ApprovedByID,BP.ApprByName,BP.DeveloperID, ")
            strSQL.Append(" BP.Address1,BP.Address2,BP.City,BP.LandlineNumber,BP.LocationID, BPS.OtherSubStatus, BPS.RejectionType, BP.ApplicationType,BP.OrgID,BPS.ScrutinyReceivedDate,BPS.IsDrawingSigned, ")
            ' Picks the highest FlowId among this message's flow targets whose ResponderActive is
            ' '4', or 0 when there is none. This is independent of the MT row joined in the main
            ' query.
            strSQL.Append("  IsNull((select Top 1 MFTTemp.FlowID from Message_Flow_Target MFTTemp Where MFTTemp.MsgId =Msg.MsgID and MFTTemp.ResponderActive IN ('4') order By FlowId DESC),0) as FlowID ")

            ' Appends nothing when all three description flags are False, because
            ' StringBuilder.Append ignores a Nothing string.
            strSQL.Append(strProjectTypeDescSql)

            strSQL.Append(" FROM Message Msg  ")
            ' Inner joins mean a message appears only if it has both a Message$Document row and a
            ' B_ProjectDetails row keyed by the same id.
            strSQL.Append(" INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId  ")
            strSQL.Append(" LEFT OUTER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID  ")
            strSQL.Append(" LEFT OUTER JOIN OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id ")
            ' The source person is matched on both id and class id, so OrgP.Name is filled only
            ' when both agree.
            strSQL.Append(" And Msg.MsgSrcClsId = OrgP.ClsId ")
            strSQL.Append(" INNER JOIN B_ProjectDetails BP ON Msg.MsgID = BP.DocId ")

            If pbShowProjectTypeDesc Then
                ' The enum member's number is concatenated into the SQL text as a literal, not
                ' passed as a parameter. The description lookup is scoped to the proposal's own
                ' OrgID.
                strSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig PT ON PT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.ProjectType.GetHashCode & " AND PT.OrgID=BP.OrgID AND PT.MemberValue=BP.ProjectType ")
            End If

            If pbShowCaseTypeDesc Then
                strSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig CT ON CT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.CaseType.GetHashCode & " AND CT.OrgID=BP.OrgID AND CT.MemberValue=BP.CaseType ")
            End If
            If pbShowSpecialProjectTypeDesc Then
                strSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig ST ON ST.BaseEnumValue=" & clsEnums.enOrgEnumConfig.SpecialProjects.GetHashCode & " AND ST.OrgID=BP.OrgID AND ST.MemberValue=BP.SpecialProjectType ")
            End If

            ' The target row must belong both to the message and to the joined flow row. Each flow
            ' of a message therefore contributes its own targets, which can multiply result rows.
            strSQL.Append(" LEFT OUTER JOIN Message_Flow_Target MT ON Msg.MsgID = MT.MsgID ")
            strSQL.Append(" AND MF.FlowId = MT.FlowId ")
            ' Uses ConsultantID when it is non-zero and ApplicantId when it is 0. For example,
            ' ConsultantID 0 and ApplicantId 55 joins person 55, whose name is returned as
            ' ApplicantName.
            strSQL.Append(" LEFT OUTER JOIN Person P ON P.PersonId = (case BP.ConsultantID when 0 then BP.ApplicantId else BP.ConsultantID END) ")
            strSQL.Append(" LEFT OUTER JOIN BP_Proposal_Status BPS ON BPS.ProposalID = BP.ProposalId ")
            ' The plot and office joins exist for the ColonyPlotName and OfficeCode filters and
            ' the LocationName column. Plots are matched through BP.LocationId and offices through
            ' BP.CreatedOfficeId.
            strSQL.Append(" LEFT OUTER JOIN B_Colony_Plots CP ON CP.PlotId = BP.LocationId ")
            strSQL.Append(" LEFT OUTER JOIN Record$Location RL On RL.LocationID= BP.CreatedOfficeId ")
            ' The WHERE clause starts with fixed class conditions, so every optional filter below
            ' can begin with " AND".
            strSQL.Append(" WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")

            If psCaseDept <> "" Then strSQL.Append(" AND BP.CaseDept = @CaseDept")

            If piOrgID > 0 Then strSQL.Append(" AND BP.OrgID = @OrgID")

            ' Each multi-value filter sends the whole string as one parameter and lets FN_Split
            ' expand it into the IN list on the server.
            If psFormNo <> "" Then strSQL.Append(" AND BP.FormNo IN (SELECT VALUE FROM FN_Split(@FormNo)) ")

            If piMessageMode <> -1 Then strSQL.Append(" AND Msg.MessageMode = @MessageMode")

            ' The wildcards are added around the parameter on the server, so this is a
            ' contains-match. Any % or _ inside the supplied value also act as wildcards.
            If psOwnerName <> "" Then strSQL.Append(" AND ( BP.OwnerName Like '%' + @OwnerName + '%' ) ")

            ' '$' characters in the stored person name are turned into spaces before matching, so
            ' a search text containing a space can match a '$'-joined name.
            If psApplicantName <> "" Then strSQL.Append(" AND (replace(P.Name,'$',' ')  Like '%' + @ApplicantName + '%' ) ")

            If piMsgTypId <> -1 Then strSQL.Append(" AND Msg.MsgTypId = @MsgTypId")
            If piMsgSubTypId <> -1 Then strSQL.Append(" AND Msg.MsgSubTypId = @MsgSubTypId")

            If plSrcId <> -1 Then strSQL.Append(" AND Msg.MsgSrcId = @SrcId")

            If psDraftState <> "" Then strSQL.Append(" AND Msg.DraftState IN (SELECT VALUE FROM FN_Split(@DraftState)) ")

            If psState <> "" Then strSQL.Append(" AND Msg.State IN (SELECT VALUE FROM FN_Split(@State)) ")

            ' Because MT is outer-joined, setting a target id also drops messages that have no
            ' flow target row.
            If plTargetId <> -1 Then strSQL.Append(" AND MT.TargetId = @TargetId")

            If piLocationId > 0 Then strSQL.Append(" AND BP.LocationId = @LocationId")
            If piCreatedOfficeId > 0 Then strSQL.Append(" AND BP.CreatedOfficeId = @CreatedOfficeId")
            If piIsMoved > -1 Then strSQL.Append(" AND BPS.IsMoved = @IsMoved")

            ' The outer test does not trim psTEMPNo, but the inner tests do, so a whitespace-only
            ' TEMPNo reaches this block and still adds no condition. When both numbers are given,
            ' the match is an OR: either column containing its text is enough.
            If Not psFileNo.Trim() = "" Or Not psTEMPNo = "" Then
                If psFileNo.Trim() <> "" Then
                    If psTEMPNo.Trim() <> "" Then
                        strSQL.Append(" AND ( BP.FileNo Like '%' + @FileNo + '%' OR  BP.TEMPNO Like '%' + @TEMPNo + '%' ) ")
                    Else
                        strSQL.Append(" AND ( BP.FileNo Like '%' + @FileNo + '%' ) ")
                    End If
                Else
                    If psTEMPNo.Trim() <> "" Then strSQL.Append(" AND ( BP.TEMPNO  Like '%' + @TEMPNo + '%' ) ")
                End If
            End If


            ' Only scrutiny kinds above zero add a filter. Each kind checks its own status column
            ' against @SubState and, for most kinds, its sub-status column against @FinalState
            ' when psFinalState is not empty.
            If psSubState > 0 Then
                If psSubState = clsEnums.enProposalScrutiny.Document Then
                    strSQL.Append(" AND BPS.DocStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.DocSubStatus IN (SELECT VALUE FROM fn_split(@FinalState)) ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.Drawing Then
                    strSQL.Append(" AND BPS.DwgStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.DwgSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.SiteVisit Then
                    strSQL.Append(" AND BPS.SiteStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.SiteSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.Payment Then
                    strSQL.Append(" AND BPS.PaymentStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.PaymentSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.Other Then
                    strSQL.Append(" AND BPS.OtherStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.OtherSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")

                ElseIf psSubState = clsEnums.enProposalScrutiny.ConstructionPeriod Then
                    ' ConstructionPeriod filters only on the status column; psFinalState is not
                    ' used for this kind.
                    strSQL.Append(" AND BPS.ConstructionPeriodStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.CourtCases Then
                    ' CourtCases uses a single column. It is matched against @FinalState when that
                    ' is given and against the @SubState number otherwise.
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.CourtCasesStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ") Else strSQL.Append(" AND BPS.CourtCasesStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.OwnershipVerification Then
                    ' OwnershipVerification matches its status column against @FinalState alone,
                    ' whatever psFinalState holds, and does not compare @SubState.
                    strSQL.Append(" AND BPS.OwnershipVerificationStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.MiscRejection Then
                    strSQL.Append(" AND BPS.MiscRejectionStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.MiscRejectionSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                End If
            End If

            If psResponderActive <> "" Then strSQL.Append(" AND MT.ResponderActive IN (SELECT VALUE FROM FN_Split(@ResponderActive)) ")

            ' The default 1900-01-01 means no bound, and each bound is inclusive. For example, a
            ' StartFromDate of 2/1 with the default StartToDate returns every message with
            ' StartDate on or after 2/1 at midnight.
            If pdtStartFromDate <> CDate("1900-01-01") Then strSQL.Append(" AND Msg.StartDate >= @StartFromDate")
            If pdtStartToDate <> CDate("1900-01-01") Then strSQL.Append(" AND Msg.StartDate <= @StartToDate")

            If pdtProposalFromDate <> CDate("1900-01-01") Then strSQL.Append(" AND BP.ProposalDate >= @ProposalFromDate")
            If pdtProposalToDate <> CDate("1900-01-01") Then strSQL.Append(" AND BP.ProposalDate <= @ProposalToDate")


            If pdtFirstSubmitDateFromDate <> CDate("1900-01-01") Then strSQL.Append(" AND Msg.FirstSubmitDate >= @FirstSubmitDateFromDate")
            If pdtFirstSubmitDateToDate <> CDate("1900-01-01") Then strSQL.Append(" AND Msg.FirstSubmitDate <= @FirstSubmitDateToDate")


            ' TargetPostID is trimmed before testing, so a whitespace-only value adds no filter.
            If psTargetPostID.Trim() <> "" Then strSQL.Append(" AND MT.TARGETPOSTID IN (SELECT VALUE FROM FN_Split(@TargetPostID)) ")

            If piMsgFlowSrcId <> -1 Then strSQL.Append(" AND MF.MsgFlowSrcId = @MsgFlowSrcId")

            If Trim(psCaseTrack) <> "" Then strSQL.Append(" AND BP.CaseTrack In (SELECT VALUE FROM FN_Split(@CaseTrack)) ")

            If piProposalId <> -1 Then strSQL.Append(" AND BP.ProposalId = @ProposalId")

            If piParentProposalId <> -1 Then strSQL.Append(" AND BP.ParentProposalId = @ParentProposalId")

            If Trim(psRejectionType) <> "" Then strSQL.Append(" AND BPS.RejectionType In (SELECT VALUE FROM FN_Split(@RejectionType)) ")

            ' The enum selects which operator is written before @NoOfSubmission. For example,
            ' GreaterThen with piNoOfSubmission 2 appends "BP.NoofSubmission > 2" semantically.
            ' None, or an enum value not listed, adds nothing.
            If enNoofSubmissionFilter <> enFilterType.None Then
                If enNoofSubmissionFilter = enFilterType.EqualTo Then
                    strSQL.Append(" AND BP.NoofSubmission=@NoOfSubmission")
                ElseIf enNoofSubmissionFilter = enFilterType.GreaterThen Then
                    strSQL.Append(" AND BP.NoofSubmission > @NoOfSubmission")
                ElseIf enNoofSubmissionFilter = enFilterType.GreaterThenEqual Then
                    strSQL.Append(" AND BP.NoofSubmission >= @NoOfSubmission")
                ElseIf enNoofSubmissionFilter = enFilterType.LessThen Then
                    strSQL.Append(" AND BP.NoofSubmission < @NoOfSubmission")
                ElseIf enNoofSubmissionFilter = enFilterType.LessThenEqual Then
                    strSQL.Append(" AND BP.NoofSubmission <= @NoOfSubmission")
                End If
            End If

            ' Uses the same operator mapping as the submission count, applied to BP.ApprovedByID
            ' with @ApprovedById.
            If enApprovedByIdFilter <> enFilterType.None Then
                If enApprovedByIdFilter = enFilterType.EqualTo Then
                    strSQL.Append(" AND BP.ApprovedByID=@ApprovedById")
                ElseIf enApprovedByIdFilter = enFilterType.GreaterThen Then
                    strSQL.Append(" AND BP.ApprovedByID > @ApprovedById")
                ElseIf enApprovedByIdFilter = enFilterType.GreaterThenEqual Then
                    strSQL.Append(" AND BP.ApprovedByID >= @ApprovedById")
                ElseIf enApprovedByIdFilter = enFilterType.LessThen Then
                    strSQL.Append(" AND BP.ApprovedByID < @ApprovedById")
                ElseIf enApprovedByIdFilter = enFilterType.LessThenEqual Then
                    strSQL.Append(" AND BP.ApprovedByID <= @ApprovedById")
                End If
            End If


            ' Filters on the office joined through CreatedOfficeId; proposals whose office row is
            ' missing are excluded when this is set.
            If psOfficeCode <> "" Then strSQL.Append(" AND RL.OfficeCode  IN (SELECT VALUE FROM FN_Split(@OfficeCode))")

            If psColonyPlotName <> "" Then strSQL.Append(" AND CP.PlotName   Like '%' + @ColonyPlotName + '%' ")

            If psPlotVerified <> "" Then strSQL.Append(" AND BPS.IsPlotVerified IN (SELECT VALUE FROM FN_Split(@PlotVerified)) ")

            If psIsVerifyByDCRCell <> "" Then strSQL.Append(" AND BPS.IsVerifyByDCRCell IN (SELECT VALUE FROM FN_Split(@IsVerifyByDCRCell)) ")


            ' One of the two conditions is always appended. As a result, only proposals with a
            ' BP_Proposal_Status row are returned, since a NULL from the outer join equals neither
            ' 1 nor 0.
            If pbIsPermanentReject Then strSQL.Append(" AND BPS.IsPermanentReject=1") Else strSQL.Append(" AND BPS.IsPermanentReject=0")

            If psIsDrawingSigned <> "" Then strSQL.Append(" AND BPS.IsDrawingSigned IN (SELECT VALUE FROM FN_Split(@IsDrawingSigned)) ")

            If psIsCertificateSigned <> "" Then strSQL.Append(" AND BPS.IsCertificateSigned IN (SELECT VALUE FROM FN_Split(@IsCertificateSigned)) ")

            If psIsDrawingSigned <> "" Then strSQL.Append(" AND BPS.IsDrawingSigned IN (SELECT VALUE FROM FN_Split(@IsDrawingSigned)) ")
            If psProjectType <> "" Then strSQL.Append(" AND BP.ProjectType IN (SELECT VALUE FROM FN_Split(@ProjectType)) ")

            ' NA means no filter. Any other member is compared by its numeric value passed in
            ' @IsObjected.
            If miIsObjected <> BP_Proposal_Status.enIsObjected.NA Then strSQL.Append(" AND BPS.IsObjected=@IsObjected")

            If Trim(psPaymentSubStatus) <> "" Then strSQL.Append(" AND BPS.PaymentSubStatus IN (SELECT VALUE FROM FN_Split(@PaymentSubStatus)) ")

            ' The sort text is appended as raw SQL only if it consists solely of word characters,
            ' dots, commas, whitespace and square brackets. Otherwise no ORDER BY is written at
            ' all and row order is unspecified.
            If psSortBy <> "" AndAlso Regex.IsMatch(psSortBy, "^[\w\.\,\s\[\]]+$") Then
                strSQL.Append(" Order By ").Append(psSortBy)
                ' DESC is added only for a descending request whose text does not already end in
                ' ASC or DESC. For example, "Msg.StartDate" becomes "Order By Msg.StartDate DESC",
                ' while "Msg.StartDate ASC" is left unchanged. An ascending request adds nothing
                ' and relies on the default ascending order.
                If pbSortAscending = False AndAlso Not Regex.IsMatch(psSortBy, "\s(ASC|DESC)\s*$", RegexOptions.IgnoreCase) Then strSQL.Append(" DESC ")
            End If

            ' Sends the SQL text and the parameter list to the data-access layer for the named
            ' data source and keeps only the first table of the returned set.
            GetDistinctProposalList = clsDataAccessFunctions.GetData(strSQL.ToString, "", Nothing, psDataSource, objSQLParams).Tables(0)

        Catch ex As Exception

            ' After logging, the function result is never assigned, so callers receive Nothing and
            ' must check for it before reading rows.
            clsFunctions.ErrorLog(ex)

        End Try

    End Function
#End Region

End Class
