Option Strict On

Imports System.Text
Imports RALNETEC.DataAccess
Imports RALNETEC.CommVers.clsCommVers
Imports RALNETEC.Utility.clsWeb
Imports RALNETEC.DNGIS
Imports System.Web


Partial Public Class B_ProjectDetails

    ''' <summary>
    ''' Builds one SQL SELECT over Message, its document row and the joined proposal and status
    ''' tables, runs it, and returns the first result table, or Nothing if anything throws. Every
    ''' optional parameter left at its default (-1, "", None, False or 1/1/1900) adds no filter;
    ''' each other value appends one AND clause to the fixed base condition. The three pbShow flags
    ''' control both the extra description columns and their matching Config_OrgEnumConfig joins.
    ''' List-type strings such as psState are placed inside IN (...) exactly as given, so callers
    ''' pass ready-formed comma-separated values.
    ''' </summary>
    Public Shared Function GetProposalListBySorceId(Optional ByVal piMsgTypId As Integer = -1, Optional ByVal piMsgSubTypId As Integer = -1, _
                Optional ByVal plSrcId As Integer = -1, Optional ByVal psState As String = "", _
                Optional ByVal psSubState As clsEnums.enProposalScrutiny = clsEnums.enProposalScrutiny.None, Optional ByVal psFinalState As String = "", Optional ByVal psResponderActive As String = "", Optional ByVal psSortBy As String = "ProposalId", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal pdtStartFromDate As Date = #1/1/1900#, Optional ByVal pdtStartToDate As Date = #1/1/1900#, Optional ByVal psFileNo As String = "", Optional ByVal psTEMPNo As String = "", Optional ByVal piMsgFlowSrcId As Integer = -1, Optional ByVal pdtProposalFromDate As Date = #1/1/1900#, Optional ByVal pdtProposalToDate As Date = #1/1/1900#, Optional ByVal psOwnerName As String = "", Optional ByVal psApplicantName As String = "", Optional ByVal piMessageMode As Integer = -1, Optional ByVal psCaseTrack As String = "", Optional ByVal piProposalId As Integer = -1, Optional ByVal piParentProposalId As Integer = -1, Optional ByVal psFormNo As String = "", Optional ByVal psCaseDept As String = "", Optional ByVal psRejectionType As String = "", Optional ByVal enNoofSubmissionFilter As enFilterType = enFilterType.None, Optional ByVal piNoOfSubmission As Integer = -1, Optional ByVal enApprovedByIdFilter As enFilterType = enFilterType.None, Optional ByVal piApprovedById As Integer = -1, Optional ByVal piCreatedOfficeId As Integer = -1, Optional ByVal psOfficeCode As String = "", Optional ByVal psColonyPlotName As String = "", Optional ByVal psPlotVerified As String = "", Optional ByVal psIsVerifyByDCRCell As String = "", Optional ByVal pbIsPermanentReject As Boolean = False, Optional ByVal pblistByThreadID As Boolean = False, Optional ByVal piOrgID As Integer = -1, Optional ByVal psIsCertificateSigned As String = "", Optional ByVal psPaymentSubStatus As String = "", Optional ByVal miIsWithdrawn As Int16 = -1, Optional ByVal pbShowProjectTypeDesc As Boolean = True, Optional ByVal pbShowCaseTypeDesc As Boolean = True, Optional ByVal pbShowSpecialProjectTypeDesc As Boolean = True) As DataTable
        '(1/0)*This function will return require dproposal list.
        '1 line: Accept Optional Parameter piMsgTypId, piMsgSubTypId, plSrcId, psState, psSubState, psResponderActive, psSortBy, pbSortAscending, pdtStartFromDate, pdtStartToDate, psFileNo and psTEMPNo.
        'Newly added parameter : piMessageMode for filtering on Message.MessageMode default parameter =-1
        '3 lines: Build Query. The table used is "message".
        Dim lsQuery As New StringBuilder(250)
        ' Collects the optional description columns. If all three pbShow flags are False it stays
        ' Nothing, and appending Nothing to the StringBuilder adds no text.
        Dim lsTypeDesc As String
        Dim ldtProjectList As DataTable
        Try
            ' Each fragment starts with a comma because it is appended after the last fixed
            ' column. The aliases PT, CT and ST exist only when the same flag also adds the
            ' matching join further down, so a flag must gate both places.
            If pbShowProjectTypeDesc Then
                lsTypeDesc = ",ISNULL(PT.Description,'') ProjectTypeDesc"
            End If
            If pbShowCaseTypeDesc Then
                lsTypeDesc &= ",IsNull(CT.Description,'') CaseTypeDesc"
            End If
            If pbShowSpecialProjectTypeDesc Then
                lsTypeDesc &= ",ISNULL(ST.Description,'') SpecialProjectTypeDesc"
            End If

            lsQuery.Append("SELECT Msg.MsgId,Msg.State,Msg.StartDate,OrgP.Name, BP.DocId,Msg.LastAccessed,Msg.SubmittedON,Msg.FirstSubmitDate")
            ' A proposal with an empty FileNo shows its TempNo in the FileNo column. For example,
            ' FileNo '' and TempNo 'T-12' gives 'T-12'. A NULL FileNo does not equal '' and so
            ' stays NULL.
            lsQuery.Append(",CASE BP.FileNo  WHEN '' THEN BP.TempNo  ELSE BP.FileNo END " & _
                            " AS FileNo,Msg.MsgCreateDt,MsgDocument.Remarks, BP.Category ")
            lsQuery.Append(",Msg.StartDate, Msg.LastModified, Msg.FirstSubmitDate,Msg.Resolved, Msg.MsgSrcId,BP.CaseType, BP.OwnerName,BP.TempNo,BP.DCRVersion")
            lsQuery.Append(",BP.RevisionNo,isNull(BP.ProposalId,0) as ProposalId ,isnull(BP.OwnerAddress,'') as OwnerAddress")
            lsQuery.Append(", BP.OwnerPincode,BP.ProjectType,BP.ProposalDate,P.Name as ApplicantName,P.Address,BPS.DwgSubStatus,BP.NoofSubmission, BP.ApprovedOn, ")
            lsQuery.Append(" isnull(RL.LocationName,'') as LocationName,BPS.DocReceiveDate, BP.CaseTrack as  CaseTrack, OwnerAadhar,Ref_File_No,CertifyingOrgID,ProjofFlowVer,ConsultantType,ProjectID,ProjectSource,OwnerParentName,ProjectNature,")
            lsQuery.Append(" BP.Title, BP.DependentName,BP.SpecialProjectType,Msg.MsgSubTypId,BP.ApprovedByID,BP.ApprByName,BP.DeveloperID, ")
            lsQuery.Append(" BP.Address1,BP.Address2,BP.City,BP.LandlineNumber,BP.LocationID,BP.DwgSrcId, BPS.OtherSubStatus,BPS.PaymentSubStatus,")
            ' FlowId is a constant 0 on every row.
            lsQuery.Append(" BPS.RejectionType, BP.ApplicationType,BP.OrgID, BP.ThreadId, BPS.ScrutinyReceivedDate, BPS.ScrutinyMode, 0 as FlowId, ")
            lsQuery.Append(" IsCertificateSigned,BP.ProjectRiskLavel ")
            lsQuery.Append(lsTypeDesc)
            lsQuery.Append(" FROM Message Msg  ")
            lsQuery.Append(" INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId  ")
            lsQuery.Append(" LEFT OUTER JOIN OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id ")
            lsQuery.Append(" And Msg.MsgSrcClsId = OrgP.ClsId ")

            ' With the default False, each message joins only the project row whose DocId is that
            ' message. With True, the join is on ThreadID, so a message can return several rows,
            ' one for each project in the same thread.
            If pblistByThreadID = False Then
                lsQuery.Append(" INNER JOIN B_ProjectDetails BP ON Msg.MsgID = BP.DocId ")
            Else
                lsQuery.Append(" INNER JOIN B_ProjectDetails BP ON Msg.ThreadID = BP.ThreadID ")
            End If

            lsQuery.Append(" LEFT OUTER JOIN Person P ON P.PersonId = BP.ApplicantId ")
            lsQuery.Append(" LEFT OUTER JOIN BP_Proposal_Status BPS ON BPS.ProposalID = BP.ProposalId ")
            lsQuery.Append(" LEFT OUTER JOIN B_Colony_Plots CP ON CP.PlotId = BP.LocationId ")
            ' The office location is taken from the proposal's creating office. LocationName falls
            ' back to '' when there is no match, and psOfficeCode filters on this join.
            lsQuery.Append(" LEFT OUTER JOIN Record$Location RL On RL.LocationID= BP.CreatedOfficeId ")

            If pbShowProjectTypeDesc Then
                ' BaseEnumValue is the enum member's GetHashCode, which for an Integer-based enum
                ' is its numeric value. The join also matches on OrgID, so each organisation's own
                ' description for the project type is returned.
                lsQuery.Append(" LEFT OUTER JOIN Config_OrgEnumConfig PT ON PT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.ProjectType.GetHashCode & " AND PT.OrgID=BP.OrgID AND PT.MemberValue=BP.ProjectType ")
            End If
            If pbShowCaseTypeDesc Then
                lsQuery.Append(" LEFT OUTER JOIN Config_OrgEnumConfig CT ON CT.BaseEnumValue=" & clsEnums.enOrgEnumConfig.CaseType.GetHashCode & " AND CT.OrgID=BP.OrgID AND CT.MemberValue=BP.CaseType ")
            End If
            If pbShowSpecialProjectTypeDesc Then
                lsQuery.Append(" LEFT OUTER JOIN Config_OrgEnumConfig ST ON ST.BaseEnumValue=" & clsEnums.enOrgEnumConfig.SpecialProjects.GetHashCode & " AND ST.OrgID=BP.OrgID AND ST.MemberValue=BP.SpecialProjectType ")
            End If

            ' All later filters are ANDed onto this fixed class and subclass condition, so rows
            ' outside it are never returned.
            lsQuery.Append(" WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")   ' MsgClsId = 6 AND -- For Proposal
            ' Only positive org ids filter. Zero and negative values list every organisation. The
            ' id filters below use <> -1 instead, so passing 0 to them is a real filter.
            If piOrgID > 0 Then
                lsQuery.Append(" AND BP.OrgID  = " & piOrgID)
            End If

            ' The value is inserted verbatim, for example "2,5" gives IN (2,5). It is trimmed only
            ' for the emptiness test.
            If Trim(psPaymentSubStatus) <> "" Then
                lsQuery.Append(" AND BPS.PaymentSubStatus IN (").Append(psPaymentSubStatus).Append(") ")
            End If

            ' The default -1 means no filter, and any value of 0 or more is matched exactly.
            If miIsWithdrawn > -1 Then
                lsQuery.Append(" AND BPS.IsWithdrawn=").Append(miIsWithdrawn)
            End If
            If psCaseDept <> "" Then
                ' This compares with = against the GetQuoteForIn output. FormNo below puts the
                ' same helper's output inside IN (...).
                lsQuery.Append(" AND BP.CaseDept  = ").Append(clsFunctions.GetQuoteForIn(psCaseDept))
            End If

            If psFormNo <> "" Then
                lsQuery.Append(" AND BP.FormNo  IN (").Append(clsFunctions.GetQuoteForIn(psFormNo)).Append(") ")
            End If

            If piMessageMode <> -1 Then
                lsQuery.Append(" AND Msg.MessageMode = ").Append(piMessageMode)
            End If
            If psOwnerName <> "" Then
                ' The name is trimmed, single quotes are doubled and the value is wrapped in % for
                ' a substring match. For example, O'Neil becomes LIKE '%O''Neil%'.
                lsQuery.Append(" AND ( BP.OwnerName Like '%" & psOwnerName.Trim.Replace("'", "''") & "%' ) ")
            End If
            If psApplicantName <> "" Then
                ' Stored person names have each $ replaced by a space before matching, so
                ' searching "Ram Kumar" finds a stored "Ram$Kumar".
                lsQuery.Append(" AND (replace(P.Name,'$',' ')  Like '%" & psApplicantName.Trim.Replace("'", "''") & "%' ) ")
            End If
            If piMsgTypId <> -1 Then
                lsQuery.Append(" AND Msg.MsgTypId = ").Append(piMsgTypId)
            End If
            If piMsgSubTypId <> -1 Then
                lsQuery.Append(" AND Msg.MsgSubTypId = ").Append(piMsgSubTypId)
            End If
            If plSrcId <> -1 Then
                lsQuery.Append(" AND Msg.MsgSrcId = ").Append(plSrcId)
            End If
            ' The message state list is inserted as given, so numeric states are passed like
            ' "1,3".
            If psState <> "" Then
                lsQuery.Append(" AND Msg.State IN (").Append(psState).Append(") ")
            End If

            If piCreatedOfficeId > 0 Then
                lsQuery.Append(" AND BP.CreatedOfficeId = ").Append(piCreatedOfficeId)
            End If

            ' The outer test does not trim psTEMPNo. A whitespace-only TEMPNo with an empty FileNo
            ' therefore enters the block, but the inner trimmed checks then append nothing. When
            ' both values are given, either number may match, because the two are joined with OR.
            If Not psFileNo.Trim = "" Or Not psTEMPNo = "" Then
                If psFileNo.Trim <> "" Then
                    If psTEMPNo.Trim <> "" Then
                        lsQuery.Append(" AND ( BP.FileNo Like '%" & psFileNo.Trim().Replace("'", "''") & "%' OR  BP.TEMPNO Like '%" & psTEMPNo.Trim.Replace("'", "''") & "%' ) ")
                    Else
                        lsQuery.Append(" AND ( BP.FileNo Like '%" & psFileNo.Trim().Replace("'", "''") & "%' ) ")
                    End If
                Else
                    If psTEMPNo.Trim <> "" Then
                        lsQuery.Append(" AND ( BP.TEMPNO  Like '%" & psTEMPNo.Trim().Replace("'", "''") & "%' ) ")
                    End If
                End If
            End If

            ' Only stage values above zero add a scrutiny filter. Most branches match the stage
            ' column against the stage's own numeric value and then narrow by psFinalState when it
            ' is given.
            If CInt(psSubState) > 0 Then
                If psSubState = clsEnums.enProposalScrutiny.Document Then
                    lsQuery.Append(" AND BPS.DocStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then
                        lsQuery.Append(" AND BPS.DocSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.Drawing Then
                    lsQuery.Append(" AND BPS.DwgStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then
                        ' Drawing is the only stage whose sub-status list goes through
                        ' GetQuoteForIn. The other stages insert psFinalState verbatim.
                        lsQuery.Append(" AND BPS.DwgSubStatus IN (").Append(clsFunctions.GetQuoteForIn(psFinalState)).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.SiteVisit Then
                    lsQuery.Append(" AND BPS.SiteStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then
                        lsQuery.Append(" AND BPS.SiteSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.Payment Then
                    lsQuery.Append(" AND BPS.PaymentStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then
                        lsQuery.Append(" AND BPS.PaymentSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.Other Then
                    lsQuery.Append(" AND BPS.OtherStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then
                        lsQuery.Append(" AND BPS.OtherSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.ConstructionPeriod Then
                    ' ConstructionPeriod, and OwnershipVerification below, filter only on
                    ' psFinalState and never on the stage number itself.
                    lsQuery.Append(" AND BPS.ConstructionPeriodStatus IN (").Append(psFinalState).Append(") ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.CourtCases Then
                    ' For court cases, a given final-state list replaces the stage-number match
                    ' instead of being added to it.
                    If psFinalState <> "" Then
                        lsQuery.Append(" AND BPS.CourtCasesStatus IN (").Append(psFinalState).Append(") ")
                    Else
                        lsQuery.Append(" AND BPS.CourtCasesStatus IN (").Append(CInt(psSubState)).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.OwnershipVerification Then
                    lsQuery.Append(" AND BPS.OwnershipVerificationStatus IN (").Append(psFinalState).Append(") ")
                ElseIf psSubState = clsEnums.enProposalScrutiny.MiscRejection Then
                    lsQuery.Append(" AND BPS.MiscRejectionStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then
                        lsQuery.Append(" AND BPS.MiscRejectionSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                End If
            End If
            If psResponderActive <> "" Then
                ' This keeps messages that have at least one flow target whose ResponderActive
                ' value is in the list.
                lsQuery.Append(" AND Msg.MsgID IN (SELECT MT.MsgID FROM Message_Flow_Target MT WHERE MT.ResponderActive IN (").Append(clsFunctions.GetQuoteForIn((psResponderActive))).Append(")) ")
            End If

            ' 1/1/1900 is the "not set" marker. From-dates are sent as midnight and to-dates as
            ' 23:59:59.000, so both end days are included. For example, a to-date of 5 March 2020
            ' becomes '03-05-2020 23:59:59.000', with the month first.
            If pdtStartFromDate <> #1/1/1900# Then
                lsQuery.Append(" AND Msg.StartDate >= ").Append(clsFunctions.GetQuote(pdtStartFromDate.ToString("MM-dd-yyyy 00:00:00.000"), False))
            End If

            If pdtStartToDate <> #1/1/1900# Then
                lsQuery.Append(" AND Msg.StartDate <= ").Append(clsFunctions.GetQuote(pdtStartToDate.ToString("MM-dd-yyyy 23:59:59.000"), False))
            End If

            ' This is the same day-boundary rule, applied to the proposal's own date instead of
            ' the message start date.
            If pdtProposalFromDate <> #1/1/1900# Then
                lsQuery.Append(" AND BP.ProposalDate >= ").Append(clsFunctions.GetQuote(pdtProposalFromDate.ToString("MM-dd-yyyy 00:00:00.000"), False))
            End If
            If pdtProposalToDate <> #1/1/1900# Then
                lsQuery.Append(" AND BP.ProposalDate <= ").Append(clsFunctions.GetQuote(pdtProposalToDate.ToString("MM-dd-yyyy 23:59:59.000"), False))

            End If
            If Trim(psCaseTrack) <> "" Then
                lsQuery.Append(" AND BP.CaseTrack In (").Append(clsFunctions.GetQuoteForIn(psCaseTrack)).Append(" ) ")
            End If

            If piProposalId <> -1 Then
                lsQuery.Append(" AND BP.ProposalId = ").Append(piProposalId)
            End If

            If piParentProposalId <> -1 Then
                lsQuery.Append(" AND BP.ParentProposalId = ").Append(piParentProposalId)
            End If

            If Trim(psRejectionType) <> "" Then
                ' Rejection types are inserted verbatim into IN.
                lsQuery.Append(" AND BPS.RejectionType In (").Append(psRejectionType).Append(" ) ")
            End If
            ' The operator is chosen from the filter type. For example, GreaterThen with
            ' piNoOfSubmission 2 appends NoofSubmission > 2. Any enum value not listed here adds
            ' nothing.
            If enNoofSubmissionFilter <> enFilterType.None Then
                If enNoofSubmissionFilter = enFilterType.EqualTo Then
                    lsQuery.Append(" AND BP.NoofSubmission=").Append(piNoOfSubmission)
                ElseIf enNoofSubmissionFilter = enFilterType.GreaterThen Then
                    lsQuery.Append(" AND BP.NoofSubmission > ").Append(piNoOfSubmission)
                ElseIf enNoofSubmissionFilter = enFilterType.GreaterThenEqual Then
                    lsQuery.Append(" AND BP.NoofSubmission >= ").Append(piNoOfSubmission)
                ElseIf enNoofSubmissionFilter = enFilterType.LessThen Then
                    lsQuery.Append(" AND BP.NoofSubmission < ").Append(piNoOfSubmission)
                ElseIf enNoofSubmissionFilter = enFilterType.LessThenEqual Then
                    lsQuery.Append(" AND BP.NoofSubmission <= ").Append(piNoOfSubmission)
                End If

            End If
            ' This uses the same operator choice as the submission-count filter, applied to the
            ' approving user's id.
            If enApprovedByIdFilter <> enFilterType.None Then
                If enApprovedByIdFilter = enFilterType.EqualTo Then
                    lsQuery.Append(" AND BP.ApprovedByID=").Append(piApprovedById)
                ElseIf enApprovedByIdFilter = enFilterType.GreaterThen Then
                    lsQuery.Append(" AND BP.ApprovedByID > ").Append(piApprovedById)
                ElseIf enApprovedByIdFilter = enFilterType.GreaterThenEqual Then
                    lsQuery.Append(" AND BP.ApprovedByID >= ").Append(piApprovedById)
                ElseIf enApprovedByIdFilter = enFilterType.LessThen Then
                    lsQuery.Append(" AND BP.ApprovedByID < ").Append(piApprovedById)
                ElseIf enApprovedByIdFilter = enFilterType.LessThenEqual Then
                    lsQuery.Append(" AND BP.ApprovedByID <= ").Append(piApprovedById)
                End If

            End If
            If psOfficeCode <> "" Then
                ' The code goes through GetQuote as one value, so the IN list holds a single
                ' office code.
                lsQuery.Append(" AND RL.OfficeCode  IN (").Append(clsFunctions.GetQuote(psOfficeCode, False)).Append(")")
            End If
            If psColonyPlotName <> "" Then
                ' The plot name is not trimmed here, unlike the owner and applicant names, but its
                ' quotes are doubled.
                lsQuery.Append(" AND CP.PlotName   Like '%").Append(psColonyPlotName.Replace("'", "''")).Append("%' ")
            End If
            If psPlotVerified <> "" Then
                lsQuery.Append(" AND BPS.IsPlotVerified IN (").Append(psPlotVerified).Append(") ")
            End If

            If psIsVerifyByDCRCell <> "" Then
                lsQuery.Append(" AND BPS.IsVerifyByDCRCell IN (").Append(psIsVerifyByDCRCell).Append(") ")
            End If

            ' This clause is always added, either =1 or =0. Because it tests a column from the
            ' left-joined status table, proposals with no BP_Proposal_Status row never appear.
            If pbIsPermanentReject = True Then
                lsQuery.Append(" AND BPS.IsPermanentReject=1")
            Else
                lsQuery.Append(" AND BPS.IsPermanentReject=0")
            End If

            If Trim(psIsCertificateSigned) <> "" Then
                lsQuery.Append(" AND BPS.IsCertificateSigned  IN (").Append(clsFunctions.GetQuoteForIn(psIsCertificateSigned)).Append(") ")
            End If

            ' The sort text is appended as given. The defaults, "ProposalId" with pbSortAscending
            ' False, give newest ids first. An empty psSortBy leaves the order up to the database.
            If psSortBy <> "" Then
                lsQuery.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    lsQuery.Append(" DESC ")
                End If
            End If

            '4 lines: Execute Query.
            ldtProjectList = clsDataAccessFunctions.GetData(lsQuery.ToString, "", Nothing, "DataSource", Nothing).Tables(0)

        Catch ex As Exception
            ' On failure only the message is logged, under the name "GetProposalList".
            ' ldtProjectList is never assigned in that case, so the function returns Nothing and
            ' callers must check for it before reading rows.
            clsFunctions.ErrorLog(Today, "Message", "B_ProjectDetails", "GetProposalList", ex.Message)
        End Try

        '5 lines: Return result table.
        Return ldtProjectList
    End Function

End Class
