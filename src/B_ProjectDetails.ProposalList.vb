' Builds one filtered query over proposal messages and their project details, runs it against the
' configured data source, and returns the first result table. Most filter arguments default to a
' value meaning "no filter": -1 for integers, an empty string for text, the 1900 date for dates,
' and None or NA for the enums. Every parameter is registered first. Then the SELECT and JOIN text
' is chosen by data-source type and by whether rows are matched by message or by thread. Last, an
' AND clause is appended for each filter the caller set. Any exception is logged, and Nothing is
' returned instead of a table.
Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess
Imports com.Mireto.Utility

Partial Public Class B_ProjectDetails

#Region "Public Functions"

    ''' <summary>
    ''' Proposal List 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetProposalList(Optional ByVal piMsgTypId As Integer = -1, _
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
                                           Optional ByVal enNoofSubmissionFilter As B_ProjectDetails.enFilterType = B_ProjectDetails.enFilterType.None, _
                                           Optional ByVal piNoOfSubmission As Integer = -1, _
                                           Optional ByVal enApprovedByIdFilter As B_ProjectDetails.enFilterType = B_ProjectDetails.enFilterType.None, _
                                           Optional ByVal piApprovedById As Integer = -1, _
                                           Optional ByVal piCreatedOfficeId As Integer = -1, _
                                           Optional ByVal psOfficeCode As String = "", _
                                           Optional ByVal psColonyPlotName As String = "", _
                                           Optional ByVal psPlotVerified As String = "", _
                                           Optional ByVal psIsVerifyByDCRCell As String = "", _
                                           Optional ByVal pbIsPermanentReject As Boolean = False, _
                                           Optional ByVal pblistByThreadID As Boolean = False, _
                                           Optional ByVal piOrgID As Integer = -1, _
                                           Optional ByVal psIsDrawingSigned As String = "", _
                                           Optional ByVal psIsCertificateSigned As String = "", _
                                           Optional ByVal psProjectType As String = "", _
                                           Optional ByVal miIsObjected As BP_Proposal_Status.enIsObjected = BP_Proposal_Status.enIsObjected.NA, _
                                           Optional ByVal psPaymentSubStatus As String = "", _
                                           Optional ByVal psDraftState As String = "", _
                                           Optional ByVal miIsWithdrawn As Short = -1, _
                                           Optional ByVal miIsPassThroughBC As Short = -1, _
                                           Optional ByVal IsMoved As Integer = -1, _
                                           Optional ByVal pbShowProjectTypeDesc As Boolean = True, _
                                           Optional ByVal pbShowCaseTypeDesc As Boolean = True, _
                                           Optional ByVal pbShowSpecialProjectTypeDesc As Boolean = True, _
                                           Optional ByVal piIsAssign As Integer = 0, _
                                           Optional ByVal piProjofFlowVer As Integer = -1) As DataTable

        ' 250 is only the starting capacity. The builder grows as the select list, joins and
        ' conditions are appended, and these normally run well past that size.
        Dim lsSQL As New StringBuilder(250)
        ' Entries are keyed by parameter name, so each name can be added only once. A second Add
        ' with the same key throws, the Catch below handles it, and the method returns Nothing.
        ' The whole list is handed to GetData, including parameters whose clause is never
        ' appended.
        Dim loParams As New SortedList
        ' Stays Nothing when all three show-description flags are False. Appending Nothing to the
        ' builder adds no text, so the select list then ends at its fixed columns.
        Dim lsDescFields As String
        ' Never assigned if anything in the Try fails, which is why the method returns Nothing
        ' after an error.
        Dim loDataTable As DataTable

        Try

            ' Values travel as bound parameters rather than being pasted into the SQL text, so
            ' text filters such as owner names or file numbers may contain quotes. The WHERE text
            ' built further down refers only to the parameters whose arguments differ from their
            ' unset values.
            loParams.Add("@MsgTypId", New DBParameter("@MsgTypId", DbType.Int32, piMsgTypId))
            loParams.Add("@MsgSubTypId", New DBParameter("@MsgSubTypId", DbType.Int32, piMsgSubTypId))
            loParams.Add("@SrcId", New DBParameter("@SrcId", DbType.Int32, plSrcId))
            loParams.Add("@TargetId", New DBParameter("@TargetId", DbType.Int32, plTargetId))
            loParams.Add("@TargetPostID", New DBParameter("@TargetPostID", DbType.String, psTargetPostID))
            loParams.Add("@State", New DBParameter("@State", DbType.String, psState))
            ' The scrutiny enum is sent as its hash code, which for an Int32-backed enum equals
            ' its numeric value. The sub-state block below matches status columns against this
            ' number.
            loParams.Add("@SubState", New DBParameter("@SubState", DbType.Int32, psSubState.GetHashCode))
            loParams.Add("@FinalState", New DBParameter("@FinalState", DbType.String, psFinalState))
            loParams.Add("@ResponderActive", New DBParameter("@ResponderActive", DbType.String, psResponderActive))
            loParams.Add("@SortBy", New DBParameter("@SortBy", DbType.String, psSortBy))
            loParams.Add("@StartFromDate", New DBParameter("@StartFromDate", DbType.DateTime, pdtStartFromDate))
            loParams.Add("@StartToDate", New DBParameter("@StartToDate", DbType.DateTime, pdtStartToDate))
            loParams.Add("@FileNo", New DBParameter("@FileNo", DbType.String, psFileNo))
            loParams.Add("@TEMPNo", New DBParameter("@TEMPNo", DbType.String, psTEMPNo))
            loParams.Add("@MsgFlowSrcId", New DBParameter("@MsgFlowSrcId", DbType.Int32, piMsgFlowSrcId))
            loParams.Add("@ProposalFromDate", New DBParameter("@ProposalFromDate", DbType.DateTime, pdtProposalFromDate))
            loParams.Add("@ProposalToDate", New DBParameter("@ProposalToDate", DbType.DateTime, pdtProposalToDate))
            loParams.Add("@OwnerName", New DBParameter("@OwnerName", DbType.String, psOwnerName))
            loParams.Add("@ApplicantName", New DBParameter("@ApplicantName", DbType.String, psApplicantName))
            loParams.Add("@MessageMode", New DBParameter("@MessageMode", DbType.Int32, piMessageMode))
            loParams.Add("@CaseTrack", New DBParameter("@CaseTrack", DbType.String, psCaseTrack))
            loParams.Add("@ProposalId", New DBParameter("@ProposalId", DbType.Int32, piProposalId))
            loParams.Add("@ParentProposalId", New DBParameter("@ParentProposalId", DbType.Int32, piParentProposalId))
            loParams.Add("@FormNo", New DBParameter("@FormNo", DbType.String, psFormNo))
            loParams.Add("@CaseDept", New DBParameter("@CaseDept", DbType.String, psCaseDept))
            loParams.Add("@RejectionType", New DBParameter("@RejectionType", DbType.String, psRejectionType))
            ' The comparison-mode enums are also sent as numbers. The actual operator for the
            ' submission-count and approver filters is chosen in code further down.
            loParams.Add("@NoofSubmissionFilter", New DBParameter("@NoofSubmissionFilter", DbType.Int32, enNoofSubmissionFilter.GetHashCode))
            loParams.Add("@NoOfSubmission", New DBParameter("@NoOfSubmission", DbType.Int32, piNoOfSubmission))
            loParams.Add("@ApprovedByIdFilter", New DBParameter("@ApprovedByIdFilter", DbType.Int32, enApprovedByIdFilter.GetHashCode))
            loParams.Add("@ApprovedById", New DBParameter("@ApprovedById", DbType.Int32, piApprovedById))
            loParams.Add("@CreatedOfficeId", New DBParameter("@CreatedOfficeId", DbType.Int32, piCreatedOfficeId))
            loParams.Add("@OfficeCode", New DBParameter("@OfficeCode", DbType.String, psOfficeCode))
            loParams.Add("@ColonyPlotName", New DBParameter("@ColonyPlotName", DbType.String, psColonyPlotName))
            loParams.Add("@PlotVerified", New DBParameter("@PlotVerified", DbType.String, psPlotVerified))
            loParams.Add("@IsVerifyByDCRCell", New DBParameter("@IsVerifyByDCRCell", DbType.String, psIsVerifyByDCRCell))
            ' Boolean.GetHashCode gives 1 for True and 0 for False, so this flag and the three
            ' Show flags below reach the database as 0/1 integers.
            loParams.Add("@listByThreadID", New DBParameter("@listByThreadID", DbType.Int32, pblistByThreadID.GetHashCode))
            loParams.Add("@OrgID", New DBParameter("@OrgID", DbType.Int32, piOrgID))
            loParams.Add("@IsDrawingSigned", New DBParameter("@IsDrawingSigned", DbType.String, psIsDrawingSigned))
            loParams.Add("@IsCertificateSigned", New DBParameter("@IsCertificateSigned", DbType.String, psIsCertificateSigned))
            loParams.Add("@ProjectType", New DBParameter("@ProjectType", DbType.String, psProjectType))
            loParams.Add("@IsObjected", New DBParameter("@IsObjected", DbType.Int32, miIsObjected.GetHashCode))
            loParams.Add("@PaymentSubStatus", New DBParameter("@PaymentSubStatus", DbType.String, psPaymentSubStatus))
            loParams.Add("@DraftState", New DBParameter("@DraftState", DbType.String, psDraftState))
            loParams.Add("@IsWithdrawn", New DBParameter("@IsWithdrawn", DbType.Int32, miIsWithdrawn))
            loParams.Add("@IsPassThroughBC", New DBParameter("@IsPassThroughBC", DbType.Int32, miIsPassThroughBC))
            loParams.Add("@IsMoved", New DBParameter("@IsMoved", DbType.Int32, IsMoved))

            ' The same flags also decide, further down, whether each description column and its
            ' Config_OrgEnumConfig join are added to the SQL text.
            loParams.Add("@ShowProjectTypeDesc", New DBParameter("@ShowProjectTypeDesc", DbType.Int32, pbShowProjectTypeDesc.GetHashCode))
            loParams.Add("@ShowCaseTypeDesc", New DBParameter("@ShowCaseTypeDesc", DbType.Int32, pbShowCaseTypeDesc.GetHashCode))
            loParams.Add("@ShowSpecialProjectTypeDesc", New DBParameter("@ShowSpecialProjectTypeDesc", DbType.Int32, pbShowSpecialProjectTypeDesc.GetHashCode))
            ' piIsAssign defaults to 0, not -1. Unless a caller passes -1, the query keeps only
            ' messages whose IsAssign is 0.
            loParams.Add("@IsAssign", New DBParameter("@IsAssign", DbType.Int32, piIsAssign))

            ' Registered only under the same > 0 test that appends the ProjofFlowVer condition. If
            ' the two tests drifted apart, the SQL could name a parameter that was never
            ' registered. Zero and negative values both mean no version filter.
            If piProjofFlowVer > 0 Then
                loParams.Add("@ProjofFlowVer", New DBParameter("@ProjofFlowVer", DbType.Int32, piProjofFlowVer))
            End If
            ' Each fragment starts with a comma because it is appended directly after the last
            ' fixed column. Each one uses alias PT, CT or ST, and that alias exists only when the
            ' same flag adds its join further down, so a column flag and its join must change
            ' together. ISNULL turns a missing lookup row into an empty string. For example,
            ' CaseType off with the other two on gives the ProjectTypeDesc and
            ' SpecialProjectTypeDesc columns only.
            If pbShowProjectTypeDesc Then
                lsDescFields = ",ISNULL(PT.Description,'') ProjectTypeDesc"
            End If
            If pbShowCaseTypeDesc Then
                lsDescFields += ",IsNull(CT.Description,'') CaseTypeDesc"
            End If
            If pbShowSpecialProjectTypeDesc Then
                lsDescFields += ",ISNULL(ST.Description,'') SpecialProjectTypeDesc"
            End If


            ' The data-source name is upper-cased, so the match ignores case. "ORACLE" and "SQL"
            ' each get their own select list, and any other name falls through to Case Else. Every
            ' branch then builds the same join chain in one of two shapes.
            Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
                Case "ORACLE"
                    ' FileNo falls back to TempNo when the stored file number is an empty string,
                    ' so a proposal without a file number still shows an identifier. Columns
                    ' written without an alias prefix are resolved by the database from whichever
                    ' joined table holds them.
                    lsSQL.Append("SELECT Msg.MsgId,Msg.State,Msg.DraftState,Msg.StartDate,MT.ResponderActive,MF.FlowId,Msg.SubmittedON,Msg.FirstSubmitDate,OrgP.Name, MF.FlowStatus,BP.DocId,Msg.LastAccessed") _
                                    .Append(",CASE BP.FileNo  WHEN '' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo,Msg.MsgCreateDt,MsgDocument.Remarks, BP.Category ") _
                                    .Append(",Msg.StartDate, Msg.LastModified, Msg.FirstSubmitDate, Msg.Resolved, Msg.MsgSrcId,Msg.MsgSubTypId,BP.CaseType, BP.OwnerName,BP.TempNo,BP.DCRVersion") _
                                    .Append(",BP.RevisionNo,isNull(BP.ProposalId,0) as ProposalId ,isnull(BP.OwnerAddress,'') as OwnerAddress") _
                                    .Append(",BP.OwnerPincode,BP.ProjectType,BP.ProposalDate,P.Name as ApplicantName,P.Address,BPS.DwgSubStatus,BP.NoofSubmission, BP.ApprovedOn, ") _
                                    .Append(" isnull(RL.LocationName,'') as LocationName,BPS.DocReceiveDate,MT.SentDate, BP.CaseTrack as  CaseTrack, OwnerAadhar, Ref_File_No,CertifyingOrgID,ProjofFlowVer,ConsultantType,ProjectID,ProjectSource,OwnerParentName,ProjectNature,") _
                                    .Append(" BP.Title, BP.DependentName,BP.SpecialProjectType,MT.TargetId,Msg.MsgSubTypId,BP.ApprovedByID,BP.DeveloperID, ") _
                                    .Append(" BP.Address1,BP.Address2,BP.City,BP.LandlineNumber,BP.LocationID,BP.DwgSrcId, BPS.OtherSubStatus, BPS.RejectionType, BP.ApplicationType,BP.OrgID, BP.ThreadId, BPS.ScrutinyReceivedDate,BPS.ScrutinyMode, BPS.IsMoved,BPS.IsPermanentReject,BPS.IsDrawingSigned,BP.ProjectRiskLavel,BP.ProjectRiskLavel as ProjectRiskLevel,BP.OrgID, ") _
                                    .Append(" field1, field2, field3, field1, field4, field5, field6, field7, field8, field9, field10, field11, field12, field13 ") _
                                    .Append(lsDescFields) _
                                    .Append(" FROM Message Msg  ") _
                                    .Append(" INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId  ") _
                                    .Append(" LEFT OUTER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID  ") _
                                    .Append(" LEFT OUTER JOIN OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id ") _
                                    .Append(" And Msg.MsgSrcClsId = OrgP.ClsId ")

                    ' The thread flag decides how a project row is paired with messages. Either
                    ' the message id equals the project's DocId, or the message shares the
                    ' project's ThreadID. In the thread case, every message in that thread pairs
                    ' with the project, so one project can appear on several rows.
                    If Not pblistByThreadID Then
                        ' This is an inner join, so messages without a matching project-details
                        ' row never reach the list.
                        lsSQL.Append(" INNER JOIN B_ProjectDetails BP ON Msg.MsgID = BP.DocId ")
                        If pbShowProjectTypeDesc Then
                            ' Each lookup join matches on the category number from
                            ' enOrgEnumConfig, the project's OrgID and the project's stored value,
                            ' so descriptions are looked up per organisation. A left join keeps
                            ' the proposal even when no description row exists.
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig PT ON PT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.ProjectType.GetHashCode() & " AND PT.OrgID=BP.OrgID AND PT.MemberValue=BP.ProjectType ")
                        End If
                        If pbShowCaseTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig CT ON CT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.CaseType.GetHashCode() & " AND CT.OrgID=BP.OrgID AND CT.MemberValue=BP.CaseType ")
                        End If
                        If pbShowSpecialProjectTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig ST ON ST.BaseEnumValue=" & clsEnums.enOrgEnumConfig.SpecialProjects.GetHashCode() & " AND ST.OrgID=BP.OrgID AND ST.MemberValue=BP.SpecialProjectType ")
                        End If

                        ' Flow targets must match both the message and the flow chosen through MF,
                        ' so a target from another flow of the same message does not attach. The
                        ' applicant person is the consultant when ConsultantID is non-zero,
                        ' otherwise the applicant. For example, ConsultantID 0 with ApplicantId 57
                        ' joins person 57, while ConsultantID 12 joins person 12. The WHERE opens
                        ' here with fixed class values, which lets every later clause begin with "
                        ' AND".
                        lsSQL.Append(" LEFT OUTER JOIN Message_Flow_Target MT ON Msg.MsgID = MT.MsgID ") _
                                    .Append(" AND MF.FlowId = MT.FlowId ") _
                                    .Append(" LEFT OUTER JOIN Person P ON P.PersonId = (case BP.ConsultantID when 0 then BP.ApplicantId else BP.ConsultantID END) ") _
                                    .Append(" LEFT OUTER JOIN BP_Proposal_Status BPS ON BPS.ProposalID = BP.ProposalId ") _
                                    .Append(" LEFT OUTER JOIN B_Colony_Plots CP ON CP.PlotId = BP.LocationId ") _
                                    .Append(" LEFT OUTER JOIN Record$Location RL On RL.LocationID= BP.CreatedOfficeId ") _
                                    .Append(" LEFT OUTER JOIN B_SiteInformation SI On SI.ProposalId= BP.ProposalId ") _
                                    .Append(" WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")
                    Else
                        ' The thread-based shape differs from the message-based one only in this
                        ' join key. The lookup joins, the remaining left joins and the fixed WHERE
                        ' are repeated unchanged, so an edit to one shape has to be copied into
                        ' the other, in all three data-source branches.
                        lsSQL.Append(" INNER JOIN B_ProjectDetails BP ON Msg.ThreadID = BP.ThreadID ")
                        If pbShowProjectTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig PT ON PT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.ProjectType.GetHashCode() & " AND PT.OrgID=BP.OrgID AND PT.MemberValue=BP.ProjectType ")
                        End If
                        If pbShowCaseTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig CT ON CT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.CaseType.GetHashCode() & " AND CT.OrgID=BP.OrgID AND CT.MemberValue=BP.CaseType ")
                        End If
                        If pbShowSpecialProjectTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig ST ON ST.BaseEnumValue=" & clsEnums.enOrgEnumConfig.SpecialProjects.GetHashCode() & " AND ST.OrgID=BP.OrgID AND ST.MemberValue=BP.SpecialProjectType ")
                        End If

                        ' In this shape, BPS, CP, RL and SI describe the thread's project, while
                        ' MT is still matched to each individual message in that thread.
                        lsSQL.Append(" LEFT OUTER JOIN Message_Flow_Target MT ON Msg.MsgID = MT.MsgID ") _
                                    .Append(" AND MF.FlowId = MT.FlowId ") _
                                    .Append(" LEFT OUTER JOIN Person P ON P.PersonId = (case BP.ConsultantID when 0 then BP.ApplicantId else BP.ConsultantID END) ") _
                                    .Append(" LEFT OUTER JOIN BP_Proposal_Status BPS ON BPS.ProposalID = BP.ProposalId ") _
                                    .Append(" LEFT OUTER JOIN B_Colony_Plots CP ON CP.PlotId = BP.LocationId ") _
                                    .Append(" LEFT OUTER JOIN Record$Location RL On RL.LocationID= BP.CreatedOfficeId ") _
                                    .Append(" LEFT OUTER JOIN B_SiteInformation SI On SI.ProposalId= BP.ProposalId ") _
                                    .Append(" WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")
                    End If
                ' The SQL Server list turns OwnershipVerificationStatus and SiteSubStatus codes
                ' into words and also returns the raw codes as ...Flag columns. It is also the
                ' only list with BP.ApprByName and BPS.IsObjected.
                Case "SQL"
                    ' Mapping example: OwnershipVerificationStatus 1 shows as 'Shortfall' with
                    ' OwnershipVerificationStatusFlag 1. A value outside 0 to 2, or NULL from a
                    ' missing status row, shows as '-'.
                    lsSQL.Append("SELECT Msg.MsgId,Msg.State,Msg.DraftState,Msg.StartDate,MT.ResponderActive,MF.FlowId,OrgP.Name,Msg.SubmittedON,Msg.FirstSubmitDate, MF.FlowStatus,BP.DocId,Msg.LastAccessed") _
                                    .Append(",CASE BP.FileNo  WHEN '' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo,BP.DCRVersion,Msg.MsgCreateDt,MsgDocument.Remarks, BP.Category ") _
                                    .Append(",Msg.StartDate, Msg.LastModified,Msg.FirstSubmitDate, Msg.Resolved, Msg.MsgSrcId,BP.CaseType, BP.OwnerName,BP.TempNo") _
                                    .Append(",BP.RevisionNo,isNull(BP.ProposalId,0) as ProposalId ,isnull(BP.OwnerAddress,'') as OwnerAddress") _
                                    .Append(",case BPS.OwnershipVerificationStatus when 0 then 'Pending' when 1 then 'Shortfall' when 2 then 'Verified'  ELSE '-' END as OwnershipVerificationStatus") _
                                    .Append(", BPS.OwnershipVerificationStatus as OwnershipVerificationStatusFlag, BPS.IsObjected") _
                                    .Append(", case BPS.SiteSubStatus when 0 then 'Pending' when 1 then 'Shortfall' when 2 then 'Completed'  ELSE '-' END as SiteSubStatus, BPS.SiteSubStatus as SiteSubStatusFlag,BPS.IsPermanentReject,BPS.IsDrawingSigned") _
                                    .Append(", BP.OwnerPincode,BP.ProjectType,BP.ProposalDate,P.Name as ApplicantName,P.Address,BPS.DwgSubStatus,BP.NoofSubmission, BP.ApprovedOn, ") _
                                    .Append(" isnull(RL.LocationName,'') as LocationName,BPS.DocReceiveDate,MT.SentDate, BP.CaseTrack as  CaseTrack, OwnerAadhar, Ref_File_No,CertifyingOrgID,ProjofFlowVer,ConsultantType,ProjectID,ProjectSource,OwnerParentName,ProjectNature,") _
                                    .Append(" BP.Title, BP.DependentName,BP.SpecialProjectType,MT.TargetId,Msg.MsgSubTypId,BP.ApprovedByID,BP.ApprByName,BP.DeveloperID, ") _
                                    .Append(" BP.Address1,BP.Address2,BP.City,BP.LandlineNumber,BP.LocationID,BP.DwgSrcId, BPS.OtherSubStatus, BPS.RejectionType, BP.ApplicationType,BP.OrgID, BP.ThreadId, BPS.ScrutinyReceivedDate,BPS.ScrutinyMode, BPS.IsMoved,BP.ProjectRiskLavel,BP.ProjectRiskLavel as ProjectRiskLevel,BP.OrgID, ") _
                                    .Append(" field1, field2, field3, field1, field4, field5, field6, field7, field8, field9, field10, field11, field12, field13 ") _
                                    .Append(lsDescFields) _
                                    .Append(" FROM Message Msg  ") _
                                    .Append(" INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId  ") _
                                    .Append(" LEFT OUTER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID  ") _
                                    .Append(" LEFT OUTER JOIN OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id ") _
                                    .Append(" And Msg.MsgSrcClsId = OrgP.ClsId ")

                    ' The join shapes here match the Oracle branch exactly; only the select list
                    ' above differs between data sources.
                    If Not pblistByThreadID Then
                        lsSQL.Append(" INNER JOIN B_ProjectDetails BP ON Msg.MsgID = BP.DocId ")
                        If pbShowProjectTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig PT ON PT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.ProjectType.GetHashCode() & " AND PT.OrgID=BP.OrgID AND PT.MemberValue=BP.ProjectType ")
                        End If
                        If pbShowCaseTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig CT ON CT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.CaseType.GetHashCode() & " AND CT.OrgID=BP.OrgID AND CT.MemberValue=BP.CaseType ")
                        End If
                        If pbShowSpecialProjectTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig ST ON ST.BaseEnumValue=" & clsEnums.enOrgEnumConfig.SpecialProjects.GetHashCode() & " AND ST.OrgID=BP.OrgID AND ST.MemberValue=BP.SpecialProjectType ")
                        End If

                        lsSQL.Append(" LEFT OUTER JOIN Message_Flow_Target MT ON Msg.MsgID = MT.MsgID ") _
                                        .Append(" AND MF.FlowId = MT.FlowId ") _
                                        .Append(" LEFT OUTER JOIN Person P ON P.PersonId = (case BP.ConsultantID when 0 then BP.ApplicantId else BP.ConsultantID END) ") _
                                        .Append(" LEFT OUTER JOIN BP_Proposal_Status BPS ON BPS.ProposalID = BP.ProposalId ") _
                                        .Append(" LEFT OUTER JOIN B_Colony_Plots CP ON CP.PlotId = BP.LocationId ") _
                                        .Append(" LEFT OUTER JOIN Record$Location RL On RL.LocationID= BP.CreatedOfficeId ") _
                                        .Append(" LEFT OUTER JOIN B_SiteInformation SI On SI.ProposalId= BP.ProposalId ") _
                                        .Append(" WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")
                    Else
                        lsSQL.Append(" INNER JOIN B_ProjectDetails BP ON Msg.ThreadID = BP.ThreadID ")

                        If pbShowProjectTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig PT ON PT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.ProjectType.GetHashCode() & " AND PT.OrgID=BP.OrgID AND PT.MemberValue=BP.ProjectType ")
                        End If
                        If pbShowCaseTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig CT ON CT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.CaseType.GetHashCode() & " AND CT.OrgID=BP.OrgID AND CT.MemberValue=BP.CaseType ")
                        End If
                        If pbShowSpecialProjectTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig ST ON ST.BaseEnumValue=" & clsEnums.enOrgEnumConfig.SpecialProjects.GetHashCode() & " AND ST.OrgID=BP.OrgID AND ST.MemberValue=BP.SpecialProjectType ")
                        End If

                        lsSQL.Append(" LEFT OUTER JOIN Message_Flow_Target MT ON Msg.MsgID = MT.MsgID ") _
                                        .Append(" AND MF.FlowId = MT.FlowId ") _
                                        .Append(" LEFT OUTER JOIN Person P ON P.PersonId = (case BP.ConsultantID when 0 then BP.ApplicantId else BP.ConsultantID END) ") _
                                        .Append(" LEFT OUTER JOIN BP_Proposal_Status BPS ON BPS.ProposalID = BP.ProposalId ") _
                                        .Append(" LEFT OUTER JOIN B_Colony_Plots CP ON CP.PlotId = BP.LocationId ") _
                                        .Append(" LEFT OUTER JOIN Record$Location RL On RL.LocationID= BP.CreatedOfficeId ") _
                                        .Append(" LEFT OUTER JOIN B_SiteInformation SI On SI.ProposalId= BP.ProposalId ") _
                                        .Append(" WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")
                    End If

                ' The fallback list is shorter. It has no Msg.LastAccessed, OwnerAadhar,
                ' Ref_File_No, ProjofFlowVer or risk-level columns, and it returns SentDate
                ' through getDateFormat instead of the raw column. Callers reading those columns
                ' get them only from the ORACLE and SQL branches.
                Case Else
                    lsSQL.Append("SELECT Msg.MsgId,Msg.State,Msg.DraftState,Msg.StartDate,MT.ResponderActive,MF.FlowId,OrgP.Name,Msg.SubmittedON,Msg.FirstSubmitDate, MF.FlowStatus,BP.DocId") _
                                    .Append(",CASE BP.FileNo  WHEN '' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo,Msg.MsgCreateDt,MsgDocument.Remarks, BP.Category ") _
                                    .Append(",Msg.StartDate, Msg.LastModified, Msg.FirstSubmitDate,Msg.Resolved, Msg.MsgSrcId,BP.CaseType, BP.OwnerName,BP.TempNo,BP.DCRVersion") _
                                    .Append(",BP.RevisionNo,isNull(BP.ProposalId,0) as ProposalId ,isnull(BP.OwnerAddress,'') as OwnerAddress") _
                                    .Append(",BP.OwnerPincode,BP.ProjectType,BP.ProposalDate,P.Name as ApplicantName,P.Address,BPS.DwgSubStatus,BP.NoofSubmission, BP.ApprovedOn, ") _
                                    .Append(" isnull(RL.LocationName,'') as LocationName,BPS.DocReceiveDate,getDateFormat(MT.SentDate) as SentDate, BP.CaseTrack as  CaseTrack, ") _
                                    .Append(" BP.Title, BP.DependentName,BP.SpecialProjectType,MT.TargetId,Msg.MsgSubTypId,BP.ApprovedByID,BP.DeveloperID, ") _
                                    .Append(" BP.Address1,BP.Address2,BP.City,BP.LandlineNumber,BP.LocationID,BP.DwgSrcId, BPS.OtherSubStatus, BPS.RejectionType, BP.ApplicationType,BP.OrgID, BP.ThreadId, BPS.ScrutinyReceivedDate,BPS.ScrutinyMode,BPS.IsMoved,BPS.IsPermanentReject,BPS.IsDrawingSigned, ") _
                                    .Append(" field1, field2, field3, field1, field4, field5, field6, field7, field8, field9, field10, field11, field12, field13 ") _
                                    .Append(lsDescFields) _
                                    .Append(" FROM Message Msg  ") _
                                    .Append(" INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId  ") _
                                    .Append(" LEFT OUTER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID  ") _
                                    .Append(" LEFT OUTER JOIN OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id ") _
                                    .Append(" And Msg.MsgSrcClsId = OrgP.ClsId ")

                    If Not pblistByThreadID Then
                        lsSQL.Append(" INNER JOIN B_ProjectDetails BP ON Msg.MsgID = BP.DocId ")
                        If pbShowProjectTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig PT ON PT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.ProjectType.GetHashCode() & " AND PT.OrgID=BP.OrgID AND PT.MemberValue=BP.ProjectType ")
                        End If
                        If pbShowCaseTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig CT ON CT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.CaseType.GetHashCode() & " AND CT.OrgID=BP.OrgID AND CT.MemberValue=BP.CaseType ")
                        End If
                        If pbShowSpecialProjectTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig ST ON ST.BaseEnumValue=" & clsEnums.enOrgEnumConfig.SpecialProjects.GetHashCode() & " AND ST.OrgID=BP.OrgID AND ST.MemberValue=BP.SpecialProjectType ")
                        End If

                        lsSQL.Append(" LEFT OUTER JOIN Message_Flow_Target MT ON Msg.MsgID = MT.MsgID ") _
                                        .Append(" AND MF.FlowId = MT.FlowId ") _
                                        .Append(" LEFT OUTER JOIN Person P ON P.PersonId = (case BP.ConsultantID when 0 then BP.ApplicantId else BP.ConsultantID END) ") _
                                        .Append(" LEFT OUTER JOIN BP_Proposal_Status BPS ON BPS.ProposalID = BP.ProposalId ") _
                                        .Append(" LEFT OUTER JOIN B_Colony_Plots CP ON CP.PlotId = BP.LocationId ") _
                                        .Append(" LEFT OUTER JOIN Record$Location RL On RL.LocationID= BP.CreatedOfficeId ") _
                                        .Append(" LEFT OUTER JOIN B_SiteInformation SI On SI.ProposalId= BP.ProposalId ") _
                                        .Append(" WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")
                    Else
                        lsSQL.Append(" INNER JOIN B_ProjectDetails BP ON Msg.ThreadID = BP.ThreadID ")

                        If pbShowProjectTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig PT ON PT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.ProjectType.GetHashCode() & " AND PT.OrgID=BP.OrgID AND PT.MemberValue=BP.ProjectType ")
                        End If
                        If pbShowCaseTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig CT ON CT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.CaseType.GetHashCode() & " AND CT.OrgID=BP.OrgID AND CT.MemberValue=BP.CaseType ")
                        End If
                        If pbShowSpecialProjectTypeDesc Then
                            lsSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig ST ON ST.BaseEnumValue=" & clsEnums.enOrgEnumConfig.SpecialProjects.GetHashCode() & " AND ST.OrgID=BP.OrgID AND ST.MemberValue=BP.SpecialProjectType ")
                        End If

                        lsSQL.Append(" LEFT OUTER JOIN Message_Flow_Target MT ON Msg.MsgID = MT.MsgID ") _
                                        .Append(" AND MF.FlowId = MT.FlowId ") _
                                        .Append(" LEFT OUTER JOIN Person P ON P.PersonId = (case BP.ConsultantID when 0 then BP.ApplicantId else BP.ConsultantID END) ") _
                                        .Append(" LEFT OUTER JOIN BP_Proposal_Status BPS ON BPS.ProposalID = BP.ProposalId ") _
                                        .Append(" LEFT OUTER JOIN B_Colony_Plots CP ON CP.PlotId = BP.LocationId ") _
                                        .Append(" LEFT OUTER JOIN Record$Location RL On RL.LocationID= BP.CreatedOfficeId ") _
                                        .Append(" LEFT OUTER JOIN B_SiteInformation SI On SI.ProposalId= BP.ProposalId ") _
                                        .Append(" WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")
                    End If
            End Select

            ' Ids tested with > 0 (OrgID, CreatedOfficeId, ProjofFlowVer) treat 0 as unset as well
            ' as -1. Most other ids below test <> -1, where 0 is a real value to match.
            If piOrgID > 0 Then
                lsSQL.Append(" AND BP.OrgID = @OrgID")
            End If

            ' A plain empty-string test: a value of spaces counts as set and is matched literally.
            ' Some later tests trim first: target post, case track, rejection type, project type
            ' and payment sub-status.
            If psCaseDept <> "" Then
                lsSQL.Append(" AND BP.CaseDept  = @CaseDept")
            End If

            If psFormNo <> "" Then
                ' List filters send the whole string as one parameter and keep rows whose column
                ' equals any VALUE row that FN_Split returns for it. How many values are accepted
                ' therefore depends on FN_Split, not on the SQL text.
                lsSQL.Append(" AND BP.FormNo IN (SELECT VALUE FROM FN_Split(@FormNo)) ")
            End If

            ' Only -1 means unset here, so MessageMode 0 is a real filter value.
            If piMessageMode <> -1 Then
                lsSQL.Append(" AND Msg.MessageMode = @MessageMode")
            End If

            If psOwnerName <> "" Then
                ' Substring match: the wildcards are joined around the bound value inside SQL, so
                ' "ABC" matches any owner name containing ABC. A % or _ inside the search text
                ' still acts as a wildcard.
                lsSQL.Append(" AND ( BP.OwnerName Like '%' + @OwnerName + '%') ")
            End If

            If psApplicantName <> "" Then
                ' A '$' in stored person names is turned into a space before comparing. A stored
                ' "FIRST$LAST" therefore matches a search for "FIRST LAST" or "ST LA".
                lsSQL.Append(" AND (replace(P.Name,'$',' ')  Like '%'+ @ApplicantName + '%' ) ")
            End If

            If psDraftState <> "" Then
                lsSQL.Append(" AND Msg.DraftState IN (SELECT VALUE FROM FN_Split(@DraftState)) ")
            End If

            If piMsgTypId <> -1 Then
                lsSQL.Append(" AND Msg.MsgTypId = @MsgTypId")
            End If

            If piMsgSubTypId <> -1 Then
                lsSQL.Append(" AND Msg.MsgSubTypId = @MsgSubTypId")
            End If

            If plSrcId <> -1 Then
                lsSQL.Append(" AND Msg.MsgSrcId = @SrcId")
            End If

            If psState <> "" Then
                lsSQL.Append(" AND Msg.State IN (SELECT VALUE FROM FN_Split(@State)) ")
            End If

            If plTargetId <> -1 Then
                ' MT is a left join, but once a target id is set, messages with no flow-target row
                ' drop out, because their NULL TargetId never equals @TargetId.
                lsSQL.Append(" AND MT.TargetId = @TargetId")
            End If

            If piCreatedOfficeId > 0 Then
                lsSQL.Append(" AND BP.CreatedOfficeId = @CreatedOfficeId")
            End If
            If piIsAssign <> -1 Then
                lsSQL.Append(" AND Msg.IsAssign = @IsAssign")
            End If
            If piProjofFlowVer > 0 Then
                lsSQL.Append(" AND BP.ProjofFlowVer = @ProjofFlowVer")
            End If


            ' Only psFileNo is trimmed in the outer test, so a TEMPNo of spaces enters the block,
            ' but the inner trimmed tests then add nothing. When both are given, a row matches if
            ' either column contains its text; when only one is given, only that column is
            ' searched. Example: psFileNo "" and psTEMPNo "T12" adds only the TEMPNO condition. A
            ' Nothing psFileNo makes .Trim throw, and the Catch turns that into a Nothing result.
            If psFileNo.Trim <> "" Or psTEMPNo <> "" Then
                If psFileNo.Trim <> "" Then
                    If psTEMPNo.Trim <> "" Then
                        lsSQL.Append(" AND ( BP.FileNo Like '%' + @FileNo + '%' OR  BP.TEMPNO Like '%' + @TEMPNO + '%' ) ")
                    Else
                        lsSQL.Append(" AND ( BP.FileNo Like '%' + @FileNo + '%' ) ")
                    End If
                Else
                    If psTEMPNo.Trim <> "" Then
                        lsSQL.Append(" AND ( BP.TEMPNO  Like '%' + @TEMPNO + '%' ) ")
                    End If
                End If
            End If

            ' -1 leaves withdrawal state unfiltered; 0 or any higher value must equal
            ' BPS.IsWithdrawn.
            If miIsWithdrawn > -1 Then
                lsSQL.Append(" AND BPS.IsWithdrawn=@IsWithdrawn")
            End If

            ' Only scrutiny values above zero add a filter. The chosen stage decides which status
            ' column is tested against @SubState, the enum's own number. When psFinalState is
            ' given, it narrows the matching sub-status column. Example: Drawing with a non-empty
            ' psFinalState adds both a DwgStatus and a DwgSubStatus condition. A positive value
            ' not listed in this ElseIf chain adds nothing.
            If psSubState > 0 Then
                If psSubState = clsEnums.enProposalScrutiny.Document Then
                    lsSQL.Append(" AND BPS.DocStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")

                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.DocSubStatus IN (SELECT VALUE FROM fn_split(@FinalState)) ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.Drawing Then
                    lsSQL.Append(" AND BPS.DwgStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")

                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.DwgSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.SiteVisit Then
                    lsSQL.Append(" AND BPS.SiteStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")

                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.SiteSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.Payment Then
                    lsSQL.Append(" AND BPS.PaymentStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")

                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.PaymentSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.Other Then
                    lsSQL.Append(" AND BPS.OtherStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")

                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.OtherSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                    End If

                ElseIf psSubState = clsEnums.enProposalScrutiny.ConstructionPeriod Then
                    ' ConstructionPeriod has no sub-status condition, so psFinalState is ignored
                    ' for it.
                    lsSQL.Append(" AND BPS.ConstructionPeriodStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")

                ElseIf psSubState = clsEnums.enProposalScrutiny.CourtCases Then
                    ' CourtCases tests a single column. psFinalState replaces @SubState when
                    ' given, rather than narrowing it.
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.CourtCasesStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                    Else
                        lsSQL.Append(" AND BPS.CourtCasesStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")
                    End If

                ElseIf psSubState = clsEnums.enProposalScrutiny.OwnershipVerification Then
                    ' OwnershipVerification tests only @FinalState, and the clause is appended
                    ' even when psFinalState is empty.
                    lsSQL.Append(" AND BPS.OwnershipVerificationStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")

                ElseIf psSubState = clsEnums.enProposalScrutiny.MiscRejection Then
                    lsSQL.Append(" AND BPS.MiscRejectionStatus IN (SELECT VALUE FROM FN_Split(@SubState)) ")

                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.MiscRejectionSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                    End If
                End If
            End If


            If IsMoved > -1 Then
                ' -1 skips this filter; 0 and above must equal BPS.IsMoved.
                lsSQL.Append(" AND BPS.IsMoved = @IsMoved")
            End If

            If psResponderActive <> "" Then
                lsSQL.Append(" AND MT.ResponderActive IN (SELECT VALUE FROM FN_Split(@ResponderActive)) ")
            End If

            ' Both date ends are inclusive and each is optional. The 1900 value marks "unset", so
            ' that exact date cannot serve as a real bound. A to-date with no time part stops at
            ' midnight, so rows later that same day fall outside the range.
            If pdtStartFromDate <> #1/1/1900# Then
                lsSQL.Append(" AND Msg.StartDate >= @StartFromDate")
            End If

            If pdtStartToDate <> #1/1/1900# Then
                lsSQL.Append(" AND Msg.StartDate <= @StartToDate")
            End If

            ' Proposal-date bounds work the same way, but test BP.ProposalDate instead of the
            ' message start date.
            If pdtProposalFromDate <> #1/1/1900# Then
                lsSQL.Append(" AND BP.ProposalDate >= @ProposalFromDate")
            End If

            If pdtProposalToDate <> #1/1/1900# Then
                lsSQL.Append(" AND BP.ProposalDate <= @ProposalToDate")
            End If

            ' The text is trimmed only for this test, so spaces alone do not filter; the untrimmed
            ' string is what gets bound.
            If psTargetPostID.Trim <> "" Then
                lsSQL.Append(" AND MT.TARGETPOSTID IN (SELECT VALUE FROM FN_Split(@TargetPostID)) ")
            End If

            If piMsgFlowSrcId <> -1 Then
                ' MF is a left join, so a set MsgFlowSrcId keeps only messages that have a flow
                ' row.
                lsSQL.Append(" AND MF.MsgFlowSrcId = @MsgFlowSrcId")
            End If

            If Trim(psCaseTrack) <> "" Then
                lsSQL.Append(" AND BP.CaseTrack In (SELECT VALUE FROM FN_Split(@CaseTrack)) ")
            End If


            If piProposalId <> -1 Then
                lsSQL.Append(" AND BP.ProposalId = @ProposalId")
            End If

            If piParentProposalId <> -1 Then
                lsSQL.Append(" AND BP.ParentProposalId = @ParentProposalId")
            End If
            If Trim(psRejectionType) <> "" Then
                lsSQL.Append(" AND BPS.RejectionType In (SELECT VALUE FROM FN_Split(@RejectionType)) ")
            End If

            ' The operator comes from the enum, and the value always comes from @NoOfSubmission.
            ' Example: GreaterThenEqual with piNoOfSubmission 2 keeps proposals with two or more
            ' submissions. The count itself is never checked against -1, so choosing a mode
            ' without a count compares with -1. An enum value other than the five listed adds
            ' nothing.
            If enNoofSubmissionFilter <> enFilterType.None Then
                If enNoofSubmissionFilter = enFilterType.EqualTo Then
                    lsSQL.Append(" AND BP.NoofSubmission=@NoOfSubmission")
                ElseIf enNoofSubmissionFilter = enFilterType.GreaterThen Then
                    lsSQL.Append(" AND BP.NoofSubmission > @NoOfSubmission")
                ElseIf enNoofSubmissionFilter = enFilterType.GreaterThenEqual Then
                    lsSQL.Append(" AND BP.NoofSubmission >= @NoOfSubmission")
                ElseIf enNoofSubmissionFilter = enFilterType.LessThen Then
                    lsSQL.Append(" AND BP.NoofSubmission < @NoOfSubmission")
                ElseIf enNoofSubmissionFilter = enFilterType.LessThenEqual Then
                    lsSQL.Append(" AND BP.NoofSubmission <= @NoOfSubmission")
                End If
            End If

            ' The approver filter uses the same scheme with @ApprovedById. Example: EqualTo with
            ' piApprovedById 40 keeps only proposals whose ApprovedByID is 40.
            If enApprovedByIdFilter <> enFilterType.None Then
                If enApprovedByIdFilter = enFilterType.EqualTo Then
                    lsSQL.Append(" AND BP.ApprovedByID=@ApprovedById")
                ElseIf enApprovedByIdFilter = enFilterType.GreaterThen Then
                    lsSQL.Append(" AND BP.ApprovedByID > @ApprovedById")
                ElseIf enApprovedByIdFilter = enFilterType.GreaterThenEqual Then
                    lsSQL.Append(" AND BP.ApprovedByID >= @ApprovedById")
                ElseIf enApprovedByIdFilter = enFilterType.LessThen Then
                    lsSQL.Append(" AND BP.ApprovedByID < @ApprovedById")
                ElseIf enApprovedByIdFilter = enFilterType.LessThenEqual Then
                    lsSQL.Append(" AND BP.ApprovedByID <= @ApprovedById")
                End If
            End If

            If psOfficeCode <> "" Then
                ' Office codes come from RL, which is joined on BP.CreatedOfficeId, so this
                ' filters by the creating office. Proposals with no location row drop out once a
                ' code is given.
                lsSQL.Append(" AND RL.OfficeCode  IN (SELECT VALUE FROM FN_Split(@OfficeCode))")
            End If

            If psColonyPlotName <> "" Then
                ' The plot name comes from CP, which is joined on BP.LocationId, and uses the same
                ' substring matching as the owner name.
                lsSQL.Append(" AND CP.PlotName Like '%' + @ColonyPlotName + '%' ")
            End If

            If psPlotVerified <> "" Then
                lsSQL.Append(" AND BPS.IsPlotVerified IN (SELECT VALUE FROM FN_Split(@PlotVerified)) ")
            End If

            If psIsVerifyByDCRCell <> "" Then
                lsSQL.Append(" AND BPS.IsVerifyByDCRCell IN (SELECT VALUE FROM FN_Split(@IsVerifyByDCRCell)) ")
            End If

            ' Unlike the optional filters, this one always applies. The default False keeps rows
            ' whose IsPermanentReject is 0, and True keeps rows where it is 1. Because BPS is a
            ' left join, a proposal with no status row has NULL here and is excluded either way.
            If pbIsPermanentReject Then
                lsSQL.Append(" AND BPS.IsPermanentReject=1")
            Else
                lsSQL.Append(" AND BPS.IsPermanentReject=0")
            End If

            If psIsDrawingSigned <> "" Then
                lsSQL.Append(" AND BPS.IsDrawingSigned IN (SELECT VALUE FROM FN_Split(@IsDrawingSigned))")
            End If

            If psIsCertificateSigned <> "" Then
                lsSQL.Append(" AND BPS.IsCertificateSigned IN (SELECT VALUE FROM FN_Split(@IsCertificateSigned))")
            End If

            If Trim(psProjectType) <> "" Then
                lsSQL.Append(" AND BP.ProjectType in (SELECT VALUE FROM FN_Split(@ProjectType))")
            End If

            If miIsObjected <> BP_Proposal_Status.enIsObjected.NA Then
                ' NA is the unset value for the objection filter. Any other member is compared
                ' through the numeric hash code registered above.
                lsSQL.Append(" AND BPS.IsObjected=@IsObjected")
            End If

            If Trim(psPaymentSubStatus) <> "" Then
                lsSQL.Append(" AND BPS.PaymentSubStatus in (SELECT VALUE FROM FN_Split(@PaymentSubStatus))")
            End If

            If miIsPassThroughBC >= 0 Then
                ' This excludes rather than includes: a proposal is dropped if any of its annexure
                ' A1 rows has IsPassThroughBC equal to the argument. Example: 1 removes proposals
                ' with at least one such row and keeps those with none, or with only 0 rows. The
                ' default -1 skips the check.
                lsSQL.Append(" AND BP.ProposalId NOT IN (SELECT DISTINCT ProposalId FROM B_Project_AnnexureA1 WHERE IsPassThroughBC = @IsPassThroughBC)")
            End If

            ' ORDER BY cannot take a bound parameter, so the sort text is concatenated into the
            ' SQL. The pattern admits only word characters, dots, whitespace, commas and square
            ' brackets. Any other text, or an empty string, leaves the query without an ORDER BY
            ' instead of failing.
            If psSortBy <> "" AndAlso RegularExpressions.Regex.IsMatch(psSortBy, "^[\w\.\s,\[\]]+$") Then
                lsSQL.Append(" Order By " & psSortBy)
                ' DESC is added only when descending order is wanted and the text does not already
                ' end in ASC or DESC, ignoring case. Example: "ProposalId" with the default False
                ' gives "Order By ProposalId DESC", while "ProposalDate asc" is left as it is.
                ' With several columns, the added DESC applies only to the last one.
                If Not pbSortAscending AndAlso Not RegularExpressions.Regex.IsMatch(psSortBy, "\s(ASC|DESC)\s*$", RegularExpressions.RegexOptions.IgnoreCase) Then
                    lsSQL.Append(" DESC ")
                End If
            End If

            ' GetData receives the finished SQL text, the full parameter list and the "DataSource"
            ' name. Only the first table of what it returns is kept.
            loDataTable = clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "DataSource", loParams).Tables(0)
        Catch ex As Exception
            ' Errors are logged through clsFunctions.ErrorLog and not rethrown. Callers receive
            ' Nothing instead of an exception and must test for it.
            clsFunctions.ErrorLog(ex)
        End Try

        ' This is either the query's table or Nothing after a logged error.
        Return loDataTable

    End Function

#End Region

End Class
