Imports System.Text
Imports RALNETEC.DataAccess
Imports RALNETEC.BPAMS.clsEnums
Partial Public Class B_ProjectDetails

#Region "Variables"

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Deletes the B_ProjectDetails row with the given ProposalId inside a transaction on
    ''' TCDataSource. The flag returned by BeginTrans is passed to both CommitTrans and
    ''' RollBackTrans. On failure the error is logged, the rollback runs with that flag and the
    ''' exception is rethrown. Only this table is touched here.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miPoposalId As Integer)
        Dim lboolBeginTran As Boolean = False
        Dim strSQL As String
        Try
            lboolBeginTran = BeginTrans("TCDataSource")
            ' The id is an Integer, so it goes into the SQL as a number. An id with no row deletes
            ' nothing and still commits.
            strSQL = " Delete From B_ProjectDetails where ProposalId = " & miPoposalId
            DeleteData(strSQL.ToString, "TCDataSource")
            CommitTrans(lboolBeginTran, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectDetails", "DeleteByProposalID", ex.Message)
            RollBackTrans(lboolBeginTran, "TCDataSource")
            Throw
        Finally
            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the proposal row with its B_SiteInformation fields. The left outer join keeps a
    ''' proposal that has no site information, leaving Field1 to Field7 and PinCode as DBNull. An
    ''' unknown id gives an empty table; an error is logged and yields Nothing.
    ''' </summary>
    Public Function GetDetailByProposalId(ByVal piProposalID As Integer) As DataTable
        Dim lDt As DataTable
        Dim lsbQuery As New StringBuilder
        Try
            lsbQuery.Append(" Select PD.ProposalId,DocId,Title,FormNo,Tempno,DCRVersion,FileNo,PreviouseFileNo,FolderPath,RevisionNo, ") _
                     .Append(" NoofSubmissionAllowed,ParentProposalId,CreatedOfficeId,ApplicantId,OwnerName,OwnerAddress, ") _
                     .Append(" OwnerPincode,Owner_ContactNo,Owner_EmailId,Self_Selluse,DeveloperName,DeveloperAddress,Developer_ContactNo,") _
                     .Append(" Field1, Field2, Field3, Field4, Field5, Field6, Field7, PinCode,Developer_EmailId,Developer_LicenceNo,") _
                     .Append(" CaseType,Category,ProjectType,ApplicationType,ProposalDate,PD.OwnerPincode,PD.CaseDept, PD.ApprovedOn, ") _
                     .Append(" PD.NoofSubmission, CaseTrack, DependentName,PD.SpecialProjectType,PD.ApprovedByID,PD.ApprByName,PD.DeveloperID, ") _
                     .Append(" PD.Address1,PD.Address2,PD.City,PD.LandlineNumber,PD.LocationID,PD.DwgSrcId,PD.OrgID, PD.ThreadId,PD.ConsultantID, PD.InitiatorType ") _
                     .Append(" From B_ProjectDetails PD ") _
                     .Append(" Left Outer Join B_SiteInformation SI On PD.ProposalId=SI.ProposalId ") _
                     .Append(" Where  PD.ProposalID=").Append(piProposalID) _
                     .Append(" Order By PD.ProposalID DESC ")

            ' GetData is called with its second and third arguments omitted, so their declared
            ' defaults apply. Only the first table of the DataSet is kept.
            lDt = GetData(lsbQuery.ToString, , , "TCDataSource").Tables(0)
            Return lDt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectDetails", "GetDetailById", ex.Message)
        Finally
            If lDt IsNot Nothing Then lDt.Dispose()
            lDt = Nothing
            lsbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads this object from the proposal linked to a site visit with the given ActionId and
    ''' Status 1, rather than returning data. When several proposals match, the DESC order puts the
    ''' highest ProposalID first, and only that row is passed to Ini_DevelopmentDetails.
    ''' </summary>
    Public Function GetDetailByActionId(ByVal piActionId As Integer)
        Dim lDs As DataSet
        Dim lsbQuery As New StringBuilder
        Try
            lsbQuery.Append(" Select BP.ProposalId,DocId,Title,FormNo,Tempno,DCRVersion,FileNo,PreviouseFileNo,FolderPath,RevisionNo, ") _
                     .Append(" NoofSubmissionAllowed,ParentProposalId,CreatedOfficeId,ApplicantId,OwnerName,OwnerAddress, ") _
                     .Append(" Owner_ContactNo,Owner_EmailId,Self_Selluse,DeveloperName,DeveloperAddress,Developer_ContactNo, ") _
                     .Append(" Developer_EmailId,Developer_LicenceNo,CaseType,BP.Category,ProjectType,ApplicationType,ProposalDate,") _
                     .Append(" OwnerPincode,CaseDept, NoofSubmission, ApprovedOn, CaseTrack, DependentName,SpecialProjectType,BP.ApprovedByID,BP.ApprByName,BP.DeveloperID, ") _
                     .Append(" BP.Address1,BP.Address2,BP.City,BP.LandlineNumber,BP.LocationID,BP.DwgSrcId,BP.OrgID, BP.ThreadId,BP.ConsultantID, BP.InitiatorType, BP.ProjectRiskLavel ") _
                     .Append(" ,BP.OwnerAadhar,BP.Ref_File_No,BP.CertifyingOrgID,BP.ProjofFlowVer,BP.ConsultantType,BP.ProjectID,BP.ProjectSource,BP.OwnerParentName,BP.ProjectNature,BP.UniqueProjNum,BP.DevelopmentArea,BP.SubDevelopmentArea,BP.AreaSubZone,BP.PlanScrutinyType ") _
                     .Append(" From B_ProjectDetails BP ") _
                     .Append(" Inner Join B_ProjectSiteVisits PS On PS.ProposalID=BP.ProposalId ") _
                     .Append(" Where  PS.ActionId=").Append(piActionId) _
                     .Append(" And  PS.Status=1").Append(" Order By BP.ProposalID DESC ")

            lDs = GetData(lsbQuery.ToString, , , "TCDataSource")

            If lDs.Tables(0).Rows.Count <> 0 Then
                Ini_DevelopmentDetails(lDs.Tables(0).Rows(0))
            Else
                ' When nothing matches, miProposalId is set to 0 so the object shows that no
                ' proposal was loaded. Exit Function still runs the Finally block.
                miProposalId = 0
                Exit Function
            End If
        Catch ex As Exception
            ' Errors are logged under the name GetDetailById and are not rethrown.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectDetails", "GetDetailById", ex.Message)
        Finally
            If lDs IsNot Nothing Then lDs.Dispose()
            lDs = Nothing
            lsbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists proposals whose FileNo or TempNo matches, joined to their document message, with
    ''' optional filters. The values go to the database as named parameters rather than text, except
    ''' psSortBy, which is written into ORDER BY as given. The defaults switch filters off: -1 for
    ''' the numbers and empty for the strings.
    ''' </summary>
    Public Function getListbyFileNo(ByVal psFileNo As String, Optional ByVal piCaseType As Integer = -1, Optional ByVal piRevno As Integer = -1, Optional ByVal psPropUniqueID As String = "", Optional ByVal piMsgSubType As Short = -1, Optional ByVal psSortBy As String = "Msg.MsgCreateDt", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal piApplicantId As Integer = -1, Optional ByVal psStatus As String = "", Optional ByVal pbSearchFileByLike As Boolean = False, Optional ByVal piOrgID As Integer = -1, Optional ByVal piParentProposalId As Integer = -1) As DataSet

        Dim strSQL As New System.Text.StringBuilder
        Dim d_ds As DataSet

        Dim param As New SortedList
        Try
            ' Every parameter is added whether or not the SQL uses it; only the conditions
            ' appended below refer to them.
            param.Add("@FileNo", New DBParameter("@FileNo", DbType.String, psFileNo))
            param.Add("@CaseType", New DBParameter("@CaseType", DbType.Int32, piCaseType))
            param.Add("@RevisionNo", New DBParameter("@RevisionNo", DbType.Int32, piRevno))
            param.Add("@PropUniqueID", New DBParameter("@PropUniqueID", DbType.String, psPropUniqueID))
            param.Add("@MsgSubType", New DBParameter("@MsgSubType", DbType.Int16, piMsgSubType))
            param.Add("@ApplicantId", New DBParameter("@ApplicantId", DbType.Int32, piApplicantId))
            param.Add("@Status", New DBParameter("@Status", DbType.String, psStatus))
            param.Add("@SearchFileByLike", New DBParameter("@SearchFileByLike", DbType.String, pbSearchFileByLike))
            param.Add("@OrgID", New DBParameter("@OrgID", DbType.String, piOrgID))
            param.Add("@ParentProposalId", New DBParameter("@ParentProposalId", DbType.String, piParentProposalId))
            strSQL.Append(" SELECT PROP.OrgID,PROP.ProposalId,Msg.MsgSrcId,Msg.MsgId as MsgId, Msg.State as state, Msg.ThreadId as ThreadId,Title,FormNo,Tempno,DCRVersion,FileNo,PreviouseFileNo,FolderPath,RevisionNo,PROP.NoofSubmissionAllowed, ")
            strSQL = strSQL.Append(" ParentProposalId,CreatedOfficeId,ApplicantId,OwnerName,OwnerAddress,Owner_ContactNo,Owner_EmailId,Self_Selluse, ")
            strSQL = strSQL.Append(" DeveloperName,DeveloperAddress,Developer_ContactNo,Developer_EmailId,Developer_LicenceNo,CaseType,Category,OwnerAadhar, ")
            strSQL = strSQL.Append(" ProjectType,ApplicationType,ProposalDate,OwnerPincode,CaseDept, ApprovedOn, PROP.NoofSubmission, CaseTrack,DependentName,SpecialProjectType,PROP.ApprovedByID,PROP.ApprByName,PROP.DeveloperID,PROP.DwgSrcId,PROP.ConsultantID, PROP.InitiatorType, ProjectRiskLavel ")
            strSQL = strSQL.Append(" FROM Message Msg  ")
            strSQL.Append(" INNER JOIN B_ProjectDetails PROP ON Msg.MsgID = PROP.DocId  ")
            ' Exact mode keeps rows where either column equals the number. Like mode wraps the
            ' number in % on both sides, so 12 finds FileNo 'B/120/7' and TempNo 'T12'.
            If Not pbSearchFileByLike Then
                strSQL.Append(" WHERE (PROP.FileNo= @FileNo OR PROP.TEMPNO= @FileNo)")
            Else
                strSQL.Append(" WHERE (PROP.FileNo Like '%' + @FileNo + '%' OR PROP.TEMPNO Like '%' + @FileNo + '%')")
            End If
            ' CaseType, RevisionNo, ApplicantId and OrgID are tested with > -1, so 0 is a real
            ' filter value. MsgSubType and ParentProposalId are tested with <> -1, so any other
            ' value, negative ones included, filters.
            If piCaseType > -1 Then
                strSQL.Append(" AND Prop.CaseType = @CaseType")
            End If

            If piRevno > -1 Then
                strSQL.Append(" AND Prop.RevisionNo = @RevisionNo")
            End If
            If piMsgSubType <> -1 Then strSQL.Append(" AND MsgSubTypId = @MsgSubType")
            ' Len(Trim(...)) > 0 treats a unique id made only of spaces as absent.
            If Len(Trim(psPropUniqueID)) > 0 Then strSQL.Append(" AND Prop.PropUniqueID = @PropUniqueID")
            If piApplicantId > -1 Then
                strSQL.Append(" AND Prop.ApplicantId = @ApplicantId")
            End If
            ' The status list is split on the server by FN_Split and compared with Msg.State, so
            ' several states can be passed in one string.
            If Trim(psStatus) <> "" Then
                strSQL.Append(" AND Msg.State IN (SELECT VALUE FROM FN_Split(@Status))")
            End If
            If piOrgID > -1 Then
                strSQL.Append(" AND Prop.OrgID = @OrgID")
            End If
            If piParentProposalId <> -1 Then strSQL.Append(" AND PROP.ParentProposalId = @ParentProposalId")
            ' An empty psSortBy falls back to Msg.MsgCreateDt DESC and ignores pbSortAscending.
            If psSortBy <> "" Then
                strSQL.Append(" ORDER BY ").Append(psSortBy)
                If Not pbSortAscending Then
                    strSQL.Append(" DESC ")
                End If
            Else
                strSQL.Append(" ORDER BY  Msg.MsgCreateDt  DESC ")
            End If

            d_ds = GetData(strSQL.ToString, , , "TCDataSource", param)

            Return d_ds
        Catch ex As Exception
            ' Unlike the lookups above, this method logs the error and rethrows it.
            ErrorLog(ex)
            Throw
        Finally
            strSQL = Nothing
            param = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists messages linked to proposals through BP_ProposalMessages, together with each message's
    ''' flow, flow target, status row, location and person. The flow and target joins are outer, so
    ''' a message gets one row per flow target, and a message with no flow still appears with FlowID
    ''' 0. WHERE filters on MF or MFT columns drop those flow-less rows. Numeric filters are off at
    ''' 0, dates at 1 January 1900 and strings when empty.
    ''' </summary>
    Public Function getProjectMessages(ByVal piMsgType As Short, ByVal piMsgSubType As String, Optional ByVal plProposalId As Long = 0, Optional ByVal plTargetPostId As Long = 0, Optional ByVal plMsgId As Long = 0, Optional ByVal plTargetId As Long = 0, Optional ByVal psState As String = "", Optional ByVal psResponderActive As String = "", Optional ByVal psSortBy As String = "Msg.MsgCreateDt", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal plMsgSrcPostId As Long = 0, Optional ByVal psFileNoLike As String = "", Optional ByVal pdtFromDate As DateTime = #1/1/1900#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal plCategoryId As Long = 0, Optional ByVal miCreatedOfficeId As Integer = 0, Optional ByVal miMsgSrcId As Integer = 0, Optional ByVal psSubState As clsEnums.enProposalScrutiny = clsEnums.enProposalScrutiny.None, Optional ByVal psFinalState As String = "", Optional ByVal miIsObjected As BP_Proposal_Status.enIsObjected = BP_Proposal_Status.enIsObjected.NA, Optional ByVal psPaymentSubStatus As String = "", Optional ByVal pbShowProjectTypeDesc As Boolean = True, Optional ByVal pbShowCaseTypeDesc As Boolean = True, Optional ByVal pbShowSpecialProjectTypeDesc As Boolean = True) As DataSet
        Dim strSQL As New System.Text.StringBuilder
        Dim d_ds As DataSet
        Dim psSpecialDescrip As String
        Dim param As New SortedList
        Try
            ' These are the same three description flags as in the list methods, and the
            ' Config_OrgEnumConfig joins below are added under the same tests. If all three are
            ' False, psSpecialDescrip stays Nothing and adds no text.
            If pbShowProjectTypeDesc Then psSpecialDescrip = ",ISNULL(PT.Description,'') ProjectTypeDesc"
            If pbShowCaseTypeDesc Then psSpecialDescrip &= ",IsNull(CT.Description,'') CaseTypeDesc"
            If pbShowSpecialProjectTypeDesc Then psSpecialDescrip &= ",ISNULL(ST.Description,'') SpecialProjectTypeDesc"
            ' DocId here is the id of the linked message, while MainMsgId is the proposal's own
            ' DocId, so the two differ for any message other than the proposal's document.
            strSQL.Append(" SELECT PROP.OrgID,PROP.ProposalId, Msg.MsgId as DocId, PROP.DocId as MainMsgId,Isnull(dbo.getMsgFlowMsgid(PROP.ProposalId,3,17),0) as NewMsgID, ")
            strSQL = strSQL.Append(" Isnull(dbo.getMsgFlowMsgid(PROP.ProposalId,3,18),0) as SiteMsgID, Msg.State as state, Msg.ThreadId as ThreadId,Title,FormNo, ")
            strSQL = strSQL.Append(" Tempno,PROP.DCRVersion,FileNo,PreviouseFileNo,FolderPath,RevisionNo,PROP.NoofSubmissionAllowed, ")
            strSQL = strSQL.Append(" ParentProposalId,Prop.CreatedOfficeId,ApplicantId,OwnerName,OwnerAddress,Owner_ContactNo,Owner_EmailId,Self_Selluse, ")
            strSQL = strSQL.Append(" DeveloperName,DeveloperAddress,Developer_ContactNo,Developer_EmailId,Developer_LicenceNo,CaseType,Prop.Category, ")
            strSQL = strSQL.Append(" ProjectType,ApplicationType,ProposalDate,OwnerPincode,CaseDept, ApprovedOn, PROP.NoofSubmission,CaseTrack,DependentName,PROP.ProjectRiskLavel, ")
            strSQL = strSQL.Append("  SpecialProjectType, Prop.DeveloperID, ")
            strSQL.Append(" PROP.Address1,PROP.Address2,PROP.City,PROP.LandlineNumber,PROP.LocationID,PROP.DwgSrcId, ")
            strSQL.Append(" Msg.Subject as Subject, Msg.MsgCreateDt as CreateOn,Msg.MsgSubTypId,Msg.DraftState,")
            strSQL.Append(" MF.FlowStatus,MFT.ResponderActive,BPS.OtherSubStatus,Msg.MsgCreateDt,Msg.SubmittedON,")
            strSQL.Append(" case BPS.OwnershipVerificationStatus when 0 then 'Pending' when 1 then 'Shortfall' when 2 then 'Verified' ELSE '-' END as OwnershipVerificationStatus,")
            strSQL.Append(" BPS.OwnershipVerificationStatus as OwnershipVerificationStatusFlag,BPS.IsObjected,")
            strSQL.Append(" case BPS.SiteSubStatus when 0 then 'Pending' when 1 then 'Shortfall' when 2 then 'Completed'  ELSE '-' END as SiteSubStatus, BPS.SiteSubStatus as SiteSubStatusFlag,")
            strSQL.Append(" ISNULL(MF.FLowID,0) as FlowID, isnull(Msg.CATEGORYID,0) as CATEGORYID , P.Name,P.Name as ApplicantName, P.Address,PROP.ApprovedByID,PROP.ApprByName, isnull(RL.LocationName,'') as LocationName").Append(psSpecialDescrip)
            strSQL.Append(" FROM Message Msg  ")
            strSQL.Append(" INNER JOIN BP_ProposalMessages PRMSG ON PRMSG.MessageID = Msg.MsgID  ")
            strSQL.Append(" INNER JOIN B_ProjectDetails PROP ON PRMSG.ProposalId = PROP.ProposalId  ")
            strSQL.Append(" LEFT OUTER JOIN BP_Proposal_Status BPS ON BPS.ProposalID = PROP.ProposalId ")
            strSQL.Append(" LEFT OUTER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID ")
            strSQL.Append(" LEFT OUTER JOIN Message_Flow_Target MFT ON MF.FlowId = MFT.FlowId ")
            strSQL.Append(" LEFT OUTER JOIN Record$Location RL On RL.LocationID= PROP.CreatedOfficeId ")
            strSQL.Append(" LEFT OUTER JOIN Person P ON P.PersonId = (case PROP.ConsultantID when 0 then PROP.ApplicantId else PROP.ConsultantID END) ")

            If pbShowProjectTypeDesc Then
                strSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig PT ON PT.BaseEnumValue=" & enOrgEnumConfig.ProjectType.GetHashCode & " AND PT.OrgID=PROP.OrgID AND PT.MemberValue=PROP.ProjectType ")
            End If
            If pbShowCaseTypeDesc Then
                strSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig CT ON CT.BaseEnumValue=" & enOrgEnumConfig.CaseType.GetHashCode & " AND CT.OrgID=PROP.OrgID AND CT.MemberValue=PROP.CaseType ")
            End If
            If pbShowSpecialProjectTypeDesc Then
                strSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig ST ON ST.BaseEnumValue=" & enOrgEnumConfig.SpecialProjects.GetHashCode & " AND ST.OrgID=PROP.OrgID AND ST.MemberValue=PROP.SpecialProjectType ")
            End If
            ' piMsgSubType is a string list split on the server by FN_Split, so several subtypes
            ' can be requested at once. piMsgType is a Short and goes into the SQL as a number.
            strSQL.Append(" where Msg.MsgTypId =" & piMsgType & " AND Msg.MsgSubTypId IN (SELECT VALUE FROM FN_Split(@MsgSubTypeList))")
            param.Add("@MsgSubTypeList", New DBParameter("@MsgSubTypeList", DbType.String, piMsgSubType))
            ' The proposal, target post, source post, target, message, category, office and source
            ' ids are numbers concatenated into the SQL. Each one is skipped when it is 0 or
            ' below.
            If plProposalId > 0 Then strSQL.Append(" AND PRMSG.ProposalId = " & plProposalId)
            If plTargetPostId > 0 Then strSQL.Append(" AND MFT.TargetPostId = " & plTargetPostId)
            If plMsgSrcPostId > 0 Then strSQL.Append(" AND MF.MsgFlowSrcPostId = " & plMsgSrcPostId)
            If plTargetId > 0 Then strSQL.Append(" AND MFT.TargetId = " & plTargetId)
            If psState <> "" Then
                strSQL.Append(" AND Msg.State IN (SELECT VALUE FROM FN_Split(@State)) ")
                param.Add("@State", New DBParameter("@State", DbType.String, psState))
            End If
            ' ResponderActive, and further down the drawing sub-status, are passed through
            ' GetQuoteForIn instead of FN_Split.
            If psResponderActive <> "" Then strSQL.Append(" AND MFT.ResponderActive IN (").Append(GetQuoteForIn(psResponderActive)).Append(") ")
            ' FileNo may contain the text anywhere, but TempNo must start with it; UPPER on both
            ' sides makes the match case-insensitive. With 'ab', FileNo 'X-AB-1' and TempNo 'AB12'
            ' match, but TempNo 'X-AB' does not.
            If psFileNoLike.Trim <> "" Then
                strSQL.Append(" AND ( UPPER(PROP.FileNo) Like UPPER('%' + @FileNoLike + '%') OR  UPPER(PROP.TEMPNO) Like UPPER(@FileNoLike + '%' )) ")
                param.Add("@FileNoLike", New DBParameter("@FileNoLike", DbType.String, psFileNoLike.Trim))
            End If
            If plMsgId > 0 Then strSQL.Append(" AND Msg.MsgId = " & plMsgId)
            ' GetQuote turns each date into SQL text. Both bounds are inclusive.
            If pdtFromDate <> #1/1/1900# Then strSQL.Append(" AND Msg.MsgCreateDt >= ").Append(GetQuote(pdtFromDate, False))

            If pdtToDate <> #1/1/1900# Then strSQL.Append(" AND Msg.MsgCreateDt <= ").Append(GetQuote(pdtToDate, False))

            If plCategoryId > 0 Then strSQL.Append(" AND Msg.CategoryID = " & plCategoryId)

            If miCreatedOfficeId > 0 Then strSQL.Append(" AND Prop.CreatedOfficeId = " & miCreatedOfficeId)

            If miMsgSrcId > 0 Then strSQL.Append(" AND Msg.MsgSrcId = " & miMsgSrcId)

            ' psSubState chooses which status column of BP_Proposal_Status is tested, and its own
            ' number is the value that column must hold; for example, Drawing requires
            ' BPS.DwgStatus to equal the Drawing enum number. psFinalState then narrows the
            ' matching sub-status. For OwnershipVerification only the sub-status is tested.
            If psSubState > 0 Then
                If psFinalState <> "" Then param.Add("@FinalState", New DBParameter("@FinalState", DbType.String, psFinalState))
                If psSubState = clsEnums.enProposalScrutiny.Document Then
                    strSQL.Append(" AND BPS.DocStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.DocSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.Drawing Then
                    strSQL.Append(" AND BPS.DwgStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.DwgSubStatus IN (").Append(GetQuoteForIn(psFinalState)).Append(") ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.SiteVisit Then
                    strSQL.Append(" AND BPS.SiteStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.SiteSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.Payment Then
                    strSQL.Append(" AND BPS.PaymentStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.PaymentSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.Other Then
                    strSQL.Append(" AND BPS.OtherStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.OtherSubStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.OwnershipVerification Then
                    If psFinalState <> "" Then strSQL.Append(" AND BPS.OwnershipVerificationStatus IN (SELECT VALUE FROM FN_Split(@FinalState)) ")
                End If
            End If

            ' NA leaves IsObjected unfiltered. Any other member is compared by its hash code,
            ' written into the SQL as a number.
            If miIsObjected <> BP_Proposal_Status.enIsObjected.NA Then
                strSQL.Append(" AND BPS.IsObjected = " & miIsObjected.GetHashCode)
            End If
            If Trim(psPaymentSubStatus) <> "" Then
                strSQL.Append(" AND BPS.PaymentSubStatus IN (SELECT VALUE FROM FN_Split(@PaymentSubStatus)) ")
                param.Add("@PaymentSubStatus", New DBParameter("@PaymentSubStatus", DbType.String, psPaymentSubStatus))
            End If
            ' An empty psSortBy falls back to Msg.MsgCreateDt DESC.
            If psSortBy <> "" Then
                strSQL.Append(" Order By ").Append(psSortBy)
                If Not pbSortAscending Then
                    strSQL.Append(" DESC ")
                End If
            Else
                strSQL.Append(" Order By  Msg.MsgCreateDt  DESC ")
            End If

            d_ds = GetData(strSQL.ToString, , , "TCDataSource", param)
            Return d_ds
        Catch ex As Exception
            ' Errors are logged and rethrown to the caller.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "_ProjectDetails", "getProjectMessages", ex.Message)
            Throw
        Finally
            strSQL = Nothing
        End Try
    End Function

#End Region
End Class
