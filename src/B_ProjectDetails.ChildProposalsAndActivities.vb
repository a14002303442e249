Option Explicit On
Imports System.Data
Imports System.Text
Imports RALNETEC.DataAccess
Imports Ralnetec

Partial Public Class B_ProjectDetails

#Region "PROPERTIES"
    ''' <summary>
    ''' Selects which number a search looks at; the members count up from 0, so TempFileNo is 1 and
    ''' Both is 2.
    ''' </summary>
    Public Enum enSearchBy
        FileNo = 0
        TempFileNo
        Both
    End Enum

    ''' <summary>
    ''' Tells which identifier a lookup goes by; the values are set explicitly from 1 to 4, so 0 is
    ''' not the value of any member.
    ''' </summary>
    Public Enum enGetByID
        ProposalID = 1
        DocID = 2
        TempNo = 3
        FileNo = 4
    End Enum

    ''' <summary>
    ''' Comparison kinds numbered from 1, so EqualTo is 2 and LessThen is 6; None is 1, not 0, so an
    ''' uninitialised variable of this type holds a value that matches no member.
    ''' </summary>
    Public Enum enFilterType
        None = 1
        EqualTo
        GreaterThenEqual
        GreaterThen
        LessThenEqual
        LessThen
    End Enum
#End Region

#Region "GET NO OF CHILD PROPOSAL"

#Region "GET DATA BY APPLICANT"

    ''' <summary>
    ''' Counts the child proposals of one parent whose own document message has the given type and
    ''' subtype and whose ApplicantId equals the one passed. Every argument is an Integer, so each
    ''' goes into the SQL as a plain number. A parent id of 0 or less can never match because of the
    ''' PARENTPROPOSALID &gt; 0 condition, so the count is then 0.
    ''' </summary>
    Public Function GetChildProposalCountByApplicant(ByVal PARENTPROPOSALID As Integer, ByVal MSGTYPID As Integer,
    ByVal MSGSUBTYPID As Integer, ByVal ApplicantId As Integer) As Integer
        Dim sSQL As New StringBuilder

        Dim iResult As Integer

        Try

            ' COUNT without GROUP BY always returns exactly one row, so the query yields a number
            ' even when no child matches. A child is counted once for each Message row whose MSGID
            ' equals its DOCID.
            sSQL.Append("SELECT COUNT(BPD.PARENTPROPOSALID) AS OCCCNT FROM B_PROJECTDETAILS AS BPD")
            sSQL.Append("  INNER JOIN MESSAGE AS MSG ON MSG.MSGID=BPD.DOCID")
            sSQL.Append("      WHERE BPD.PARENTPROPOSALID > 0 And MSG.MSGTYPID = " & MSGTYPID)
            sSQL.Append("         AND MSG.MSGSUBTYPID = " & MSGSUBTYPID & " And BPD.PARENTPROPOSALID = " & PARENTPROPOSALID)
            sSQL.Append("         AND BPD.ApplicantId=" & ApplicantId)

            ' The scalar from GetValue is converted with CType. There is no Catch block, so a
            ' database error reaches the caller once the Finally block has run.
            iResult = CType(clsDataAccessFunctions.GetValue(sSQL.ToString, "DataSource", Nothing), Integer)

        Finally
            sSQL = Nothing
        End Try

        Return iResult

    End Function

#End Region

#Region "GET NO OF CHILD PROPOSAL BY PARENT PROPOSAL ID AND MESSAGE TYPE AND SUBTYPE"

    ''' <summary>
    ''' Get the no of child proposal by parent proposal id and message type and sub type
    ''' </summary>
    ''' <param name="PARENTPROPOSALID">Parent proposal id of current proposal </param>
    ''' <param name="MSGTYPID">message type id</param>
    ''' <param name="MSGSUBTYPID">message sub type id</param>
    ''' <purpose>to get no of child proposal</purpose>
    Public Function GetChildProposalCount(ByVal PARENTPROPOSALID As Integer, ByVal MSGTYPID As Integer,
    ByVal MSGSUBTYPID As Integer) As Integer
        Dim sSQL As New StringBuilder

        Dim iResult As Integer

        Try

            ' Same count as the applicant overload but without the applicant condition, so the
            ' children of every applicant are included. Example: parent 40 has three children, and
            ' two of them have a document message of the given type and subtype; the result is 2.
            sSQL.Append("SELECT COUNT(BPD.PARENTPROPOSALID) AS OCCCNT FROM B_PROJECTDETAILS AS BPD")
            sSQL.Append("  INNER JOIN MESSAGE AS MSG ON MSG.MSGID=BPD.DOCID")
            sSQL.Append("      WHERE BPD.PARENTPROPOSALID > 0 And MSG.MSGTYPID = " & MSGTYPID)
            sSQL.Append("         AND MSG.MSGSUBTYPID = " & MSGSUBTYPID & " And BPD.PARENTPROPOSALID = " & PARENTPROPOSALID)

            iResult = CType(clsDataAccessFunctions.GetValue(sSQL.ToString, "DataSource", Nothing), Integer)

        Finally
            sSQL = Nothing
        End Try

        Return iResult

    End Function

    ''' <summary>
    ''' Get the no of child proposal by parent proposal id and message type and sub type
    ''' </summary>
    ''' <param name="PARENTPROPOSALID">Parent proposal id of current proposal </param>
    ''' <param name="MSGTYPID">message type id</param>
    ''' <param name="MSGSUBTYPID">message sub type id</param>
    ''' <purpose>to get no of child proposal</purpose>
    Public Function GetChildProposalCount(ByVal PARENTPROPOSALID As Integer, ByVal MSGTYPID As Integer,
    ByVal MSGSUBTYPID As Integer, ByVal APPLICATIONTYPE As Integer, Optional ByVal ApplicantId As Integer = -1) As Integer
        Dim sSQL As New StringBuilder

        Dim iResult As Integer

        Try

            ' The inner join to ELLANO_PLINTCERTIFICATE, filtered on its APPLICATIONTYPE, counts a
            ' child only when a certificate row of that application type exists. Rows are counted
            ' after the join, so a child with two such certificate rows adds 2.
            sSQL.Append("SELECT COUNT(BPD.PARENTPROPOSALID) AS OCCFULLCNT FROM B_PROJECTDETAILS AS BPD")
            sSQL.Append("  INNER JOIN MESSAGE AS MSG ON MSG.MSGID=BPD.DOCID")
            sSQL.Append("  INNER JOIN ELLANO_PLINTCERTIFICATE AS BPC ON BPC.PROPOSALID=BPD.PROPOSALID")
            sSQL.Append("      WHERE  BPD.PARENTPROPOSALID > 0 AND MSG.MSGTYPID = " & MSGTYPID)
            sSQL.Append("         AND MSG.MSGSUBTYPID = " & MSGSUBTYPID & " AND BPC.APPLICATIONTYPE=" & APPLICATIONTYPE & " And BPD.PARENTPROPOSALID = " & PARENTPROPOSALID)
            ' ApplicantId defaults to -1, which leaves the applicant out of the count; 0 or any
            ' larger value adds the condition, so passing 0 matches only children whose
            ' ApplicantId is 0.
            If ApplicantId > -1 Then
                sSQL.Append("         AND BPD.ApplicantId=" & ApplicantId)
            End If
            iResult = CType(clsDataAccessFunctions.GetValue(sSQL.ToString, "DataSource", Nothing), Integer)

        Finally
            sSQL = Nothing
        End Try

        Return iResult

    End Function

#End Region


#End Region

#Region "GET Project details for specific activity code"

    ''' <summary>
    ''' Builds one SELECT over proposals, their site information, their PM_ActivitySchedule rows and
    ''' the message each schedule row points to, then returns the DataSet from GetData on
    ''' TCDataSource. The join to the schedule is on ProjectID, so a proposal with several matching
    ''' activities appears once for each of them.
    ''' </summary>
    Public Function GetProjectActivityList1(ByVal psMsgType As Short,
                                           ByVal psMsgSubTypId As Short,
                                           Optional ByVal psActivityCode As String = "",
                                           Optional ByVal psResponderActive As String = "",
                            Optional ByVal piActType As Short = -1,
                            Optional ByVal piActSubType As Short = -1,
                            Optional ByVal piAssignedTo As Integer = -1,
                            Optional ByVal psStatus As String = "",
                            Optional ByVal psSubVersion As String = "",
                            Optional ByVal psSortBy As String = "BP.ProposalId",
                            Optional ByVal pbSortAscending As Boolean = False,
                            Optional ByVal piOrgID As Integer = -1,
                            Optional ByVal piTargetId As Integer = 0,
                            Optional ByVal piTargetPostId As Integer = 0,
                            Optional ByVal IsApplicant As Boolean = False,
                            Optional ByVal pbShowProjectTypeDesc As Boolean = True,
                            Optional ByVal pbShowCaseTypeDesc As Boolean = True,
                            Optional ByVal pbShowSpecialProjectTypeDesc As Boolean = True,
                            Optional ByVal IsWorkIntiated As clsEnums.enStageOfWork = clsEnums.enStageOfWork.NA) _
    As DataSet

        Dim sSQL As New StringBuilder
        Dim stextDesc As String
        Try
            ' The three flags choose both the extra description columns here and the
            ' Config_OrgEnumConfig joins further down. The aliases PT, CT and ST exist only when
            ' their join is added, so each pair of tests must stay in step. If all three flags are
            ' False, stextDesc stays Nothing and appending it adds no text.
            If pbShowProjectTypeDesc = True Then
                stextDesc = ",ISNULL(PT.Description,'') ProjectTypeDesc"
            End If
            If pbShowCaseTypeDesc = True Then
                stextDesc = stextDesc & ",IsNull(CT.Description,'') CaseTypeDesc"
            End If
            If pbShowSpecialProjectTypeDesc = True Then
                stextDesc = stextDesc & ",ISNULL(ST.Description,'') SpecialProjectTypeDesc"
            End If

            sSQL.Append(" SELECT BP.ProposalId, PM.MessageID,   BP.Title, BP.FormNo, BP.Tempno,  BP.FileNo, BP.PreviouseFileNo, BP.FolderPath, BP.RevisionNo, ")
            sSQL = sSQL.Append(" Msg.NoofSubmissionAllowed, BP.ParentProposalId, BP.CreatedOfficeId, BP.ApplicantId, BP.OwnerName, BP.OwnerAddress, BP.Owner_ContactNo, BP.Owner_EmailId, ")
            sSQL = sSQL.Append(" BP.Self_Selluse, BP.DeveloperName, BP.DeveloperAddress, BP.Developer_ContactNo, BP.Developer_EmailId, BP.Developer_LicenceNo, BP.CaseType, ")
            sSQL = sSQL.Append(" BP.Category, BP.ProjectType, BP.ApplicationType, BP.ProposalDate, BP.OwnerPincode, BP.CaseDept, BP.ApprovedOn, Msg.NoofSubmission, BP.CaseTrack,  ")
            sSQL = sSQL.Append(" BP.DependentName, BP.SpecialProjectType, BP.ApprovedByID, ISNULL(BP.DeveloperID, 0) AS DeveloperID, BP.Address1, BP.Address2, BP.City,   ")
            sSQL = sSQL.Append(" BP.LandlineNumber, BP.LocationID,  BP.OrgID,  CP.PlotArea, A1.Field1, A1.Field2, A1.Field5, A1.Field6, Msg.StartDate,  ")
            sSQL = sSQL.Append(" Msg.MsgId, Msg.MsgId AS MainMsgId, ISNULL(dbo.getMsgFlowMsgid(BP.ProposalId, 3, 17), 0) AS NewMsgID, ISNULL(dbo.getMsgFlowMsgid(BP.ProposalId, 3, 10),   ")
            sSQL = sSQL.Append("            0) AS SiteMsgID, Msg.DraftState, Msg.State, Msg.StartDate,  OrgP.Name,   BP.DocId,   ")
            ' FileNo falls back to TempNo only when FileNo is the empty string. Example: FileNo ''
            ' with TempNo 'T-12' gives 'T-12'. A NULL FileNo does not match WHEN '' and is
            ' returned as NULL.
            sSQL = sSQL.Append("           CASE BP.FileNo WHEN '' THEN BP.TempNo ELSE BP.FileNo END AS FileNo, Msg.MsgCreateDt,  BP.Category, Msg.StartDate AS Expr1,   ")
            sSQL = sSQL.Append("            Msg.LastModified,Msg.SubmittedON,Msg.FirstSubmitDate, Msg.Resolved, Msg.MsgSrcId, BP.CaseType, BP.OwnerName, BP.Tempno, BP.RevisionNo, ISNULL(BP.ProposalId, 0) AS ProposalId,   ")
            sSQL = sSQL.Append("      ISNULL(BP.OwnerAddress, '') AS OwnerAddress,   ")
            ' The status numbers from BP_Proposal_Status become labels: 0 is Pending, 1 is
            ' Shortfall and 2 is Verified or Completed. Any other value, or a missing status row,
            ' gives '-'. The raw number is also returned in the matching Flag column.
            sSQL = sSQL.Append("       CASE BPS.OwnershipVerificationStatus WHEN 0 THEN 'Pending' WHEN 1 THEN 'Shortfall' WHEN 2 THEN 'Verified' ELSE '-' END AS OwnershipVerificationStatus,   ")
            sSQL = sSQL.Append("        BPS.OwnershipVerificationStatus AS OwnershipVerificationStatusFlag, BPS.IsObjected,   ")
            sSQL = sSQL.Append("         CASE BPS.SiteSubStatus WHEN 0 THEN 'Pending' WHEN 1 THEN 'Shortfall' WHEN 2 THEN 'Completed' ELSE '-' END AS SiteSubStatus,   ")
            sSQL = sSQL.Append("         BPS.SiteSubStatus AS SiteSubStatusFlag, BP.OwnerPincode, BP.ProjectType, BP.ProposalDate, P.Name AS ApplicantName, P.Address, BPS.DwgSubStatus,   ")
            sSQL = sSQL.Append("        BP.NoofSubmission, BP.ApprovedOn, ISNULL(RL.LocationName, '') AS LocationName, BPS.DocReceiveDate,   BP.CaseTrack,   ")
            sSQL = sSQL.Append("   BP.FormNo, BP.DependentName, BP.SpecialProjectType,  Msg.MsgSubTypId, BP.ApprovedByID, BP.ApprByName, BP.DeveloperID, BP.Address1, ")
            sSQL = sSQL.Append("  BP.Address2, BP.City, BP.LandlineNumber, BP.LocationID, BPS.OtherSubStatus, BPS.IsPermanentReject, BPS.RejectionType, BPS.NoOfWithdrawals, ")
            sSQL = sSQL.Append("             BP.ApplicationType, BP.LocationTree, BP.NewLocationTree, BP.NewLocationID, BP.NewCreatedOfficeId, Msg.MsgSubTypId AS Expr2,   ")
            sSQL = sSQL.Append("             BP.ProjectRiskLavel,BP.ProjectRiskLavel as ProjectRiskLevel,BP.OrgId,BP.ProjectSource ,BP.ThreadId,BP.OwnerAadhar,BP.Ref_File_No,BP.OwnerParentName,BP.ProjectNature  ").Append(stextDesc)
            sSQL = sSQL.Append(" FROM B_ProjectDetails AS BP  ")
            If pbShowProjectTypeDesc = True Then
                ' BaseEnumValue is matched against the enum member's hash code, written into the
                ' SQL as a number. Because this is a left outer join, proposals without a
                ' description row still appear, with '' supplied by the ISNULL in the select list.
                sSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig PT ON PT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.ProjectType.GetHashCode & " AND PT.MemberValue=BP.ProjectType ")
            End If
            If pbShowCaseTypeDesc = True Then
                sSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig CT ON CT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.CaseType.GetHashCode & " AND CT.MemberValue=BP.CaseType ")
            End If
            If pbShowSpecialProjectTypeDesc = True Then
                sSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig ST ON ST.BaseEnumValue=" & clsEnums.enOrgEnumConfig.SpecialProjects.GetHashCode & " AND ST.MemberValue=BP.SpecialProjectType ")
            End If
            ' These are inner joins. A proposal is dropped when it has no B_SiteInformation row,
            ' no schedule row or no matching message, and each remaining schedule row gives its
            ' own result row.
            sSQL.Append(" Inner Join  B_SiteInformation AS A1 ON A1.ProposalID = BP.ProposalId  ")
            sSQL.Append(" INNER JOIN" & vbTab & "PM_ActivitySchedule PM on PM.ProjectID = BP.ProposalId  ")
            sSQL.Append(" Inner Join  Message AS Msg ON Msg.MsgId = PM.MessageID ")
            ' The conditions from here on are appended to the ON clause of the Message inner join.
            ' For an inner join they filter rows exactly as a WHERE condition would.
            If IsWorkIntiated <> clsEnums.enStageOfWork.NA Then
                sSQL.Append(" AND Msg.IsWorkIntiated=" & IsWorkIntiated.GetHashCode)
            End If
            sSQL.Append(" AND Msg.MsgTypId= ").Append(psMsgType).Append(" And Msg.MsgSubTypId= ").Append(psMsgSubTypId)
            ' With IsApplicant, the message must have piAssignedTo as its source, and the
            ' condition is written even when piAssignedTo is -1. Without IsApplicant, piAssignedTo
            ' filters PM.AssignedTo instead, and -1 leaves that filter out.
            If IsApplicant = True Then
                sSQL.Append("    AND Msg.MsgSrcId =  " & piAssignedTo)
            End If
            If Not IsApplicant Then
                If piAssignedTo <> -1 Then
                    sSQL.Append(" And PM.AssignedTo = ").Append(piAssignedTo)
                End If
            End If

            ' B_Colony_Plots is an inner join, so a proposal also needs a plot row. The joins
            ' after it are outer and only add columns.
            sSQL.Append(" INNER JOIN  B_Colony_Plots AS CP ON CP.ProposalId = BP.ProposalId   ")
            sSQL.Append(" LEFT OUTER JOIN  BP_Proposal_Status AS BPS ON BPS.ProposalID = BP.ProposalId   ")

            sSQL.Append(" LEFT OUTER JOIN OrgPerson__Info AS OrgP ON Msg.MsgSrcId = OrgP.Id AND Msg.MsgSrcClsId = OrgP.ClsId   ")
            sSQL.Append(" LEFT OUTER JOIN Record$Location AS RL ON RL.LocationID = BP.CreatedOfficeId   ")
            ' The person shown as ApplicantName is the consultant when ConsultantID is non-zero
            ' and the applicant otherwise. Example: ConsultantID 0 with ApplicantId 55 joins
            ' Person 55.
            sSQL.Append(" LEFT OUTER JOIN Person AS P ON P.PersonId = (CASE BP.ConsultantID WHEN 0 THEN BP.ApplicantId ELSE BP.ConsultantID END)   ")
            ' WHERE 1=1 lets each optional filter below begin with And, whichever of them are
            ' present.
            sSQL.Append(" WHERE 1=1 ")

            ' Single quotes in the activity code are doubled before it is wrapped in quotes, so
            ' A'1 becomes 'A''1'. psStatus and psSubVersion are put inside IN (...) unchanged, so
            ' each must already be a comma-separated SQL list such as 1,2.
            If Trim(psActivityCode) <> "" Then
                sSQL.Append(" And PM.ActivityCode = '").Append(Replace(psActivityCode, "'", "''")).Append("'")
            End If
            If piActType <> -1 Then
                sSQL.Append(" And PM.ActType = ").Append(piActType)
            End If
            If piActSubType <> -1 Then
                sSQL.Append(" And PM.ActSubType = ").Append(piActSubType)
            End If
            If Trim(psStatus) <> "" Then
                sSQL.Append(" And PM.Status IN (").Append(psStatus).Append(")")
            End If
            If piOrgID <> -1 Then
                sSQL.Append(" And BP.OrgID = ").Append(piOrgID)
            End If
            If Trim(psSubVersion) <> "" Then
                sSQL.Append(" AND PM.SubVersion IN (").Append(psSubVersion).Append(")")
            End If

            ' psSortBy is written into ORDER BY as given, and DESC is added when pbSortAscending
            ' is False, so the defaults sort by BP.ProposalId DESC. An empty psSortBy ignores
            ' pbSortAscending and also sorts by BP.ProposalId DESC.
            If psSortBy <> "" Then
                sSQL.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then sSQL.Append(" DESC ")
            Else
                sSQL.Append(" Order By  BP.ProposalId  DESC ")
            End If

            Return clsDataAccessFunctions.GetData(sSQL.ToString, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ' Errors are logged under the name GetProjectActivityList and are not rethrown. The
            ' function then ends without a Return, so the caller receives Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_ProjectDetails", "GetProjectActivityList", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the same columns as GetProjectActivityList1, plus MT.FlowID when psResponderActive
    ''' is given. Here the optional schedule and message filters sit in the ON clauses of their
    ''' joins, and the description joins also match on OrgID. Only piOrgID produces a WHERE clause.
    ''' </summary>
    Public Function GetProjectActivityList(ByVal psMsgType As Short,
                                           ByVal psMsgSubTypId As Short,
                                           Optional ByVal psActivityCode As String = "",
                                           Optional ByVal psResponderActive As String = "",
                            Optional ByVal piActType As Short = -1,
                            Optional ByVal piActSubType As Short = -1,
                            Optional ByVal piAssignedTo As Integer = -1,
                            Optional ByVal psStatus As String = "",
                            Optional ByVal psSubVersion As String = "",
                            Optional ByVal psSortBy As String = "BP.ProposalId",
                            Optional ByVal pbSortAscending As Boolean = False,
                            Optional ByVal piOrgID As Integer = -1,
                            Optional ByVal piTargetId As Integer = 0,
                            Optional ByVal piTargetPostId As Integer = 0,
                            Optional ByVal IsApplicant As Boolean = False,
                            Optional ByVal pbShowProjectTypeDesc As Boolean = True,
                            Optional ByVal pbShowCaseTypeDesc As Boolean = True,
                            Optional ByVal pbShowSpecialProjectTypeDesc As Boolean = True,
                            Optional ByVal IsWorkIntiated As clsEnums.enStageOfWork = clsEnums.enStageOfWork.NA) _
    As DataSet

        Dim sSQL As New StringBuilder
        Dim stextDesc As String
        Try
            If pbShowProjectTypeDesc = True Then
                stextDesc = ",ISNULL(PT.Description,'') ProjectTypeDesc"
            End If
            If pbShowCaseTypeDesc = True Then
                stextDesc = stextDesc & ",IsNull(CT.Description,'') CaseTypeDesc"
            End If
            If pbShowSpecialProjectTypeDesc = True Then
                stextDesc = stextDesc & ",ISNULL(ST.Description,'') SpecialProjectTypeDesc"
            End If

            sSQL.Append(" SELECT BP.ProposalId, PM.MessageID,   BP.Title, BP.FormNo, BP.Tempno,  BP.FileNo, BP.PreviouseFileNo, BP.FolderPath, BP.RevisionNo, ")
            sSQL = sSQL.Append(" Msg.NoofSubmissionAllowed, BP.ParentProposalId, BP.CreatedOfficeId, BP.ApplicantId, BP.OwnerName, BP.OwnerAddress, BP.Owner_ContactNo, BP.Owner_EmailId, ")
            sSQL = sSQL.Append(" BP.Self_Selluse, BP.DeveloperName, BP.DeveloperAddress, BP.Developer_ContactNo, BP.Developer_EmailId, BP.Developer_LicenceNo, BP.CaseType, ")
            sSQL = sSQL.Append(" BP.Category, BP.ProjectType, BP.ApplicationType, BP.ProposalDate, BP.OwnerPincode, BP.CaseDept, BP.ApprovedOn, Msg.NoofSubmission, BP.CaseTrack,  ")
            sSQL = sSQL.Append(" BP.DependentName, BP.SpecialProjectType, BP.ApprovedByID, ISNULL(BP.DeveloperID, 0) AS DeveloperID, BP.Address1, BP.Address2, BP.City,   ")
            sSQL = sSQL.Append(" BP.LandlineNumber, BP.LocationID,  BP.OrgID,  CP.PlotArea, A1.Field1, A1.Field2, A1.Field5, A1.Field6, Msg.StartDate,  ")
            sSQL = sSQL.Append(" Msg.MsgId, Msg.MsgId AS MainMsgId, ISNULL(dbo.getMsgFlowMsgid(BP.ProposalId, 3, 17), 0) AS NewMsgID, ISNULL(dbo.getMsgFlowMsgid(BP.ProposalId, 3, 10),   ")
            sSQL = sSQL.Append("            0) AS SiteMsgID, Msg.DraftState, Msg.State, Msg.StartDate,  OrgP.Name,   BP.DocId,   ")
            sSQL = sSQL.Append("           CASE BP.FileNo WHEN '' THEN BP.TempNo ELSE BP.FileNo END AS FileNo, Msg.MsgCreateDt,  BP.Category, Msg.StartDate AS Expr1,   ")
            sSQL = sSQL.Append("            Msg.LastModified, Msg.SubmittedON,Msg.FirstSubmitDate,Msg.Resolved, Msg.MsgSrcId, BP.CaseType, BP.OwnerName, BP.Tempno, BP.RevisionNo, ISNULL(BP.ProposalId, 0) AS ProposalId,   ")
            sSQL = sSQL.Append("      ISNULL(BP.OwnerAddress, '') AS OwnerAddress,   ")
            sSQL = sSQL.Append("       CASE BPS.OwnershipVerificationStatus WHEN 0 THEN 'Pending' WHEN 1 THEN 'Shortfall' WHEN 2 THEN 'Verified' ELSE '-' END AS OwnershipVerificationStatus,   ")
            sSQL = sSQL.Append("        BPS.OwnershipVerificationStatus AS OwnershipVerificationStatusFlag, BPS.IsObjected,   ")
            sSQL = sSQL.Append("         CASE BPS.SiteSubStatus WHEN 0 THEN 'Pending' WHEN 1 THEN 'Shortfall' WHEN 2 THEN 'Completed' ELSE '-' END AS SiteSubStatus,   ")
            sSQL = sSQL.Append("         BPS.SiteSubStatus AS SiteSubStatusFlag, BP.OwnerPincode, BP.ProjectType, BP.ProposalDate, P.Name AS ApplicantName, P.Address, BPS.DwgSubStatus,   ")
            sSQL = sSQL.Append("        BP.NoofSubmission, BP.ApprovedOn, ISNULL(RL.LocationName, '') AS LocationName, BPS.DocReceiveDate,   BP.CaseTrack,   ")
            sSQL = sSQL.Append("   BP.FormNo, BP.DependentName, BP.SpecialProjectType,  Msg.MsgSubTypId, BP.ApprovedByID, BP.ApprByName, BP.DeveloperID, BP.Address1, ")
            sSQL = sSQL.Append("  BP.Address2, BP.City, BP.LandlineNumber, BP.LocationID, BPS.OtherSubStatus, BPS.IsPermanentReject, BPS.RejectionType, BPS.NoOfWithdrawals, ")
            sSQL = sSQL.Append("             BP.ApplicationType, BP.LocationTree, BP.NewLocationTree, BP.NewLocationID, BP.NewCreatedOfficeId, Msg.MsgSubTypId AS Expr2,   ")
            sSQL = sSQL.Append("             BP.ProjectRiskLavel,BP.ProjectRiskLavel ProjectRiskLavel,BP.OrgId,BP.ProjectSource ,BP.ThreadId,BP.OwnerAadhar,BP.Ref_File_No,BP.OwnerParentName,BP.ProjectNature  ").Append(stextDesc)
            ' MT exists only when the Message_Flow joins below are added, and they are added under
            ' this same psResponderActive test.
            If Trim(psResponderActive) <> "" Then
                sSQL = sSQL.Append(",MT.FlowID")
            End If

            sSQL = sSQL.Append(" FROM B_ProjectDetails AS BP  ")
            If pbShowProjectTypeDesc = True Then
                ' Matching on OrgID as well picks the description configured for the proposal's
                ' own organisation.
                sSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig PT ON PT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.ProjectType.GetHashCode & " AND PT.MemberValue=BP.ProjectType AND PT.OrgID=BP.OrgID")
            End If
            If pbShowCaseTypeDesc = True Then
                sSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig CT ON CT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.CaseType.GetHashCode & " AND CT.MemberValue=BP.CaseType  AND CT.OrgID=BP.OrgID")
            End If
            If pbShowSpecialProjectTypeDesc = True Then
                sSQL.Append(" LEFT OUTER JOIN Config_OrgEnumConfig ST ON ST.BaseEnumValue=" & clsEnums.enOrgEnumConfig.SpecialProjects.GetHashCode & " AND ST.MemberValue=BP.SpecialProjectType  AND ST.OrgID=BP.OrgID")
            End If
            sSQL.Append(" Inner Join B_SiteInformation AS A1 ON A1.ProposalID = BP.ProposalId  ")
            ' The schedule filters are appended straight after this join, so they become part of
            ' its ON clause. For an inner join this limits rows exactly as WHERE would. The
            ' quoting and list rules are the same as in GetProjectActivityList1.
            sSQL.Append(" INNER JOIN PM_ActivitySchedule PM on PM.ProjectID = BP.ProposalId  ")

            If Trim(psActivityCode) <> "" Then
                sSQL.Append(" And PM.ActivityCode = '").Append(Replace(psActivityCode, "'", "''")).Append("'")
            End If
            If piActType <> -1 Then
                sSQL.Append(" And PM.ActType = ").Append(piActType)
            End If
            If piActSubType <> -1 Then
                sSQL.Append(" And PM.ActSubType = ").Append(piActSubType)
            End If
            If Trim(psStatus) <> "" Then
                sSQL.Append(" And PM.Status IN (").Append(psStatus).Append(")")
            End If
            If Trim(psSubVersion) <> "" Then
                sSQL.Append(" AND PM.SubVersion IN (").Append(psSubVersion).Append(")")
            End If
            ' Message type and subtype are always required. An IsWorkIntiated value of NA leaves
            ' the stage of work unfiltered.
            sSQL.Append(" INNER JOIN Message AS Msg ON Msg.MsgId = PM.MessageID ")
            If IsWorkIntiated <> clsEnums.enStageOfWork.NA Then
                sSQL.Append(" AND Msg.IsWorkIntiated=" & IsWorkIntiated.GetHashCode)
            End If

            ' Here the applicant source filter needs piAssignedTo to be other than -1. In this
            ' method piAssignedTo never filters PM.AssignedTo.
            If IsApplicant = True And piAssignedTo <> -1 Then
                sSQL.Append("    AND Msg.MsgSrcId =  " & piAssignedTo)
            End If
            sSQL.Append(" AND Msg.MsgTypId= ").Append(psMsgType).Append(" And Msg.MsgSubTypId= ").Append(psMsgSubTypId)

            ' A non-empty psResponderActive joins the message's flows and flow targets, keeping
            ' targets whose ResponderActive is in that list, so each matching target gives one
            ' row. A piTargetId above 0 further keeps only targets with that id.
            If Trim(psResponderActive) <> "" Then
                sSQL.Append(" INNER JOIN  Message_Flow MF On MF.Msgid= Msg.MsgId")
                sSQL.Append(" INNER JOIN  Message_Flow_Target MT On MT.FlowID= MF.FLowID  ")
                sSQL.Append(" And MT.ResponderActive IN (").Append(psResponderActive).Append(")")
                If piTargetId > 0 Then sSQL.Append(" And  MT.TargetId = ").Append(piTargetId)
            End If
            sSQL.Append(" INNER JOIN  B_Colony_Plots AS CP ON CP.ProposalId = BP.ProposalId")
            sSQL.Append(" LEFT OUTER JOIN BP_Proposal_Status AS BPS ON BPS.ProposalID = BP.ProposalId")

            sSQL.Append(" LEFT OUTER JOIN OrgPerson__Info AS OrgP ON Msg.MsgSrcId = OrgP.Id AND Msg.MsgSrcClsId = OrgP.ClsId   ")
            sSQL.Append(" LEFT OUTER JOIN Record$Location AS RL ON RL.LocationID = BP.CreatedOfficeId   ")
            sSQL.Append(" LEFT OUTER JOIN Person AS P ON P.PersonId = (CASE BP.ConsultantID WHEN 0 THEN BP.ApplicantId ELSE BP.ConsultantID END)   ")
            ' Without an organisation id no WHERE clause is written, and ORDER BY follows the
            ' joins directly. The sort rules match GetProjectActivityList1.
            If piOrgID <> -1 Then
                sSQL.Append(" WHERE BP.OrgID = ").Append(piOrgID)
            End If
            If psSortBy <> "" Then
                sSQL.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then sSQL.Append(" DESC ")
            Else
                sSQL.Append(" Order By  BP.ProposalId  DESC ")
            End If

            Return clsDataAccessFunctions.GetData(sSQL.ToString, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ' Failure handling is the same as in the other list method: the error is logged,
            ' nothing is rethrown, and the result is Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_ProjectDetails", "GetProjectActivityList", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

#End Region

#Region "GET ALL DETAILS OF PROPOSAL BY FILE NO"

    Public Function GetAllProposalDetails(ByVal FileNo As String, Optional ByVal psProjectType As String = "") As DataSet
        Dim sSQL As New StringBuilder
        ' Quotes are doubled because the number is embedded as a string literal; A'1 becomes
        ' 'A''1'.
        Dim sFileNo As String = Replace(FileNo, "'", "''")

        Try

            sSQL.Append("DECLARE @PID INT").Append(vbCrLf)
            sSQL.Append("  SET @PID =(SELECT TOP 1 ProjectID FROM B_ProjectDetails WHERE (FileNo = '" & sFileNo & "' or PreviouseFileNo='" & sFileNo & "')").Append(vbCrLf)

            ' The project-type list is inserted unchanged inside IN (...). It is joined with AND
            ' to the condition before it, whose OR is already bracketed, so the type filter
            ' applies to both the FileNo and the PreviouseFileNo match.
            If psProjectType <> "" Then
                sSQL.Append("    AND ProjectType In (" & psProjectType & ")").Append(vbCrLf)
            End If
            sSQL.Append("      ORDER BY ProposalDate)").Append(vbCrLf)

            sSQL.Append("SELECT PD.ProposalId, PD.ProjectId,PD.FileNo,PD.PreviouseFileNo,M.State FROM B_ProjectDetails PD").Append(vbCrLf)

            ' There is no Catch block, so errors reach the caller. DECLARE and SET return no rows,
            ' so the result set comes from the final SELECT.
            sSQL.Append("  INNER JOIN Message M ON M.MsgId = PD.DocId WHERE PD.ProjectID = (@PID) AND M.State <> 3")

            Return clsDataAccessFunctions.GetData(sSQL.ToString, "", Nothing, "TCDataSource", Nothing)

        Finally
            sSQL = Nothing
        End Try

    End Function

#End Region

End Class
