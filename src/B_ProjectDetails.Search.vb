' Builds and runs search queries over building-proposal records by joining project details with
' workflow messages, proposal status, site information, challans and persons. Each query method
' assembles SQL text in a StringBuilder or string and passes it to clsDataAccessFunctions.GetData
' with a named data source. Several IN lists go through GetInList, which accepts only numbers or
' single-quoted strings, and free text has its single quotes doubled before it is placed in LIKE
' or = comparisons. Query methods log failures through clsFunctions.ErrorLog and swallow them, so
' callers get Nothing instead of an exception.
Imports System.Text
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess
Imports RALNETEC.BPMS.Implementation
Imports RALNETEC.Verification
Imports RALNETEC.Utility
Partial Public Class B_ProjectDetails
#Region "Property"


#End Region
#Region "Methods"

    ''' <summary>
    ''' Searches proposal messages with any mix of optional filters. A filter applies only when its
    ''' parameter differs from its default: -1 for integers, an empty string for text, None for the
    ''' scrutiny stage, and #1/1/1900# for dates. Because of this, a search for that exact date
    ''' cannot be expressed. The query runs on the "DataSource" connection, and the project, status
    ''' and site tables are reached through the database name resolved for "TCDataSource" plus
    ''' DBUser.
    ''' </summary>
    Public Shared Function GetProposalForCitizenSeach(Optional ByVal piMsgTypId As Integer = -1, Optional ByVal piMsgSubTypId As Integer = -1, _
                                        Optional ByVal psState As String = "", _
                                        Optional ByVal psSubState As clsEnums.enProposalScrutiny = clsEnums.enProposalScrutiny.None, _
                                        Optional ByVal psFinalState As String = "", _
                                        Optional ByVal psSortBy As String = "ProposalId", _
                                        Optional ByVal pbSortAscending As Boolean = False, _
                                        Optional ByVal pdtStartFromDate As Date = #1/1/1900#, _
                                        Optional ByVal pdtStartToDate As Date = #1/1/1900#, _
                                        Optional ByVal psFileNo As String = "", Optional ByVal psTEMPNo As String = "", _
                                        Optional ByVal pdtApprovedFromDate As Date = #1/1/1900#, _
                                        Optional ByVal pdtApprovedToDate As Date = #1/1/1900#, Optional ByVal psOwnerName As String = "", Optional ByVal psApplicantName As String = "", Optional ByVal piMessageMode As Integer = -1, Optional ByVal psCaseTrack As String = "", Optional ByVal psFormNo As String = "", Optional ByVal psCaseDept As String = "", Optional ByVal psField1 As String = "", Optional ByVal psField2 As String = "", Optional ByVal psField3 As String = "", Optional ByVal psField4 As String = "", Optional ByVal psField5 As String = "", Optional ByVal psField6 As String = "", Optional ByVal psField7 As String = "", Optional ByVal psCreatedOfficeId As String = "") As DataTable
        Dim oSqlBuilder As New StringBuilder(250)
        Try
            ' The CASE shows TempNo when FileNo is an empty string. For example, FileNo '' and
            ' TempNo 'T12' give a FileNo column of 'T12'. A NULL FileNo does not match WHEN '', so
            ' it stays NULL.
            oSqlBuilder.Append("SELECT Msg.MsgId,Msg.State,Msg.StartDate,BP.DocId") _
            .Append(",CASE BP.FileNo " & _
                                " WHEN '' THEN BP.TempNo " & _
                                " ELSE BP.FileNo" & _
                             " END " & _
                         " AS FileNo" & _
                    ",Msg.MsgCreateDt,MsgDocument.Remarks" & _
                    ",Msg.StartDate, Msg.LastModified,Msg.SubmittedON,Msg.FirstSubmitDate,Msg.Resolved, Msg.MsgSrcId") _
                  .Append(",BP.CaseType, BP.OwnerName,BP.TempNo,BP.DCRVersion") _
                 .Append(",BP.RevisionNo,isNull(BP.ProposalId,0) as ProposalId ,isnull(BP.OwnerAddress,'') as OwnerAddress") _
                .Append(", BP.OwnerPincode,BP.ProjectType,BP.ProposalDate,P.Name,P.Address,BPS.DwgSubStatus,BP.NoofSubmission, BP.ApprovedOn, ") _
                .Append(" isnull(RL.LocationName,'') as LocationName,BPS.DocReceiveDate,BP.CaseTrack as  CaseTrack, ") _
                .Append(" BP.DependentName,BP.SpecialProjectType,Msg.MsgSubTypId,BP.ApprovedByID,BP.ApprByName, BP.DeveloperID,BP.DwgSrcId,") _
               .Append(" SI.Field1, SI.Field2, SI.Field3, SI.Field4, SI.Field5, SI.Field6, SI.Field7,BP.OrgID ") _
               .Append(" FROM Message Msg  ") _
              .Append(" INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId  ") _
              .Append(" INNER JOIN " + clsFunctions.GetDatabaseName("TCDataSource") + "." & clsDataAccessFunctions.DBUser & "B_ProjectDetails BP ON Msg.MsgID = BP.DocId ") _
              .Append(" LEFT OUTER JOIN Person P ON P.PersonId = (case BP.ConsultantID when 0 then BP.ApplicantId else BP.ConsultantID END) ") _
              .Append(" LEFT OUTER JOIN " + clsFunctions.GetDatabaseName("TCDataSource") + "." & clsDataAccessFunctions.DBUser & "BP_Proposal_Status BPS ON BPS.ProposalID = BP.ProposalId ") _
              .Append(" LEFT OUTER JOIN " + clsFunctions.GetDatabaseName("TCDataSource") + "." & clsDataAccessFunctions.DBUser & "B_SiteInformation SI ON SI.ProposalID = BP.ProposalId ") _
              .Append(" LEFT OUTER JOIN Record$Location RL On RL.LocationID= BP.CreatedOfficeId ") _
              .Append(" WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")
            If psCaseDept <> "" Then
                oSqlBuilder.Append(" AND BP.CaseDept  = ").Append(clsFunctions.GetQuoteForIn(psCaseDept))
            End If
            If psFormNo <> "" Then
                oSqlBuilder.Append(" AND BP.FormNo  IN (").Append(clsFunctions.GetQuoteForIn(psFormNo)).Append(") ")
            End If
            If piMessageMode <> -1 Then
                oSqlBuilder.Append(" AND Msg.MessageMode = ").Append(piMessageMode)
            End If
            ' Owner and applicant names are contains-matches, with % on both sides, and are
            ' trimmed before matching.
            If psOwnerName <> "" Then
                oSqlBuilder.Append(" AND ( BP.OwnerName Like '%" & psOwnerName.Trim.Replace("'", "''") & "%' ) ")
            End If
            If psApplicantName <> "" Then
                ' '$' in the stored person name is compared as a space, so typing "A B" finds a
                ' stored "A$B".
                oSqlBuilder.Append(" AND (replace(P.Name,'$',' ')  Like '%" & psApplicantName.Trim.Replace("'", "''") & "%' ) ")
            End If
            If piMsgTypId <> -1 Then
                oSqlBuilder.Append(" AND Msg.MsgTypId = ").Append(piMsgTypId)
            End If
            If piMsgSubTypId <> -1 Then
                oSqlBuilder.Append(" AND Msg.MsgSubTypId = ").Append(piMsgSubTypId)
            End If
            If psState <> "" Then
                oSqlBuilder.Append(" AND Msg.State IN (").Append(GetInList(psState)).Append(") ")
            End If
            ' The outer test checks psTEMPNo untrimmed and the inner tests check it trimmed. A
            ' whitespace-only TEMPNo with an empty FileNo therefore enters this block but adds no
            ' clause. When both numbers are given, they are ORed, so a row matching either one is
            ' returned.
            If psFileNo.Trim <> "" Or psTEMPNo <> "" Then
                If psFileNo.Trim <> "" Then
                    If psTEMPNo.Trim <> "" Then
                        oSqlBuilder.Append(" AND ( BP.FileNo Like '%" & psFileNo.Trim.Replace("'", "''") & "%' OR  BP.TEMPNO Like '%" & psTEMPNo.Trim.Replace("'", "''") & "%' ) ")
                    Else
                        oSqlBuilder.Append(" AND ( BP.FileNo Like '%" & psFileNo.Trim.Replace("'", "''") & "%' ) ")
                    End If
                ElseIf psTEMPNo.Trim <> "" Then
                    oSqlBuilder.Append(" AND ( BP.TEMPNO  Like '%" & psTEMPNo.Trim.Replace("'", "''") & "%' ) ")
                End If
            End If
            ' Only one scrutiny stage can be filtered per call. The stage value itself goes into
            ' the stage's status column, and psFinalState narrows that stage's sub-status. Any
            ' other positive value adds nothing.
            If psSubState > 0 Then
                If psSubState = clsEnums.enProposalScrutiny.Document Then
                    oSqlBuilder.Append(" AND BPS.DocStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        oSqlBuilder.Append(" AND BPS.DocSubStatus IN (").Append(GetInList(psFinalState)).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.Drawing Then
                    oSqlBuilder.Append(" AND BPS.DwgStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        ' Drawing sub-statuses go through clsFunctions.GetQuoteForIn, while the
                        ' other stages validate psFinalState with GetInList.
                        oSqlBuilder.Append(" AND BPS.DwgSubStatus IN (").Append(clsFunctions.GetQuoteForIn(psFinalState)).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.SiteVisit Then
                    oSqlBuilder.Append(" AND BPS.SiteStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        oSqlBuilder.Append(" AND BPS.SiteSubStatus IN (").Append(GetInList(psFinalState)).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.Payment Then
                    oSqlBuilder.Append(" AND BPS.PaymentStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        oSqlBuilder.Append(" AND BPS.PaymentSubStatus IN (").Append(GetInList(psFinalState)).Append(") ")
                    End If
                ElseIf psSubState = clsEnums.enProposalScrutiny.Other Then
                    oSqlBuilder.Append(" AND BPS.OtherStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        oSqlBuilder.Append(" AND BPS.OtherSubStatus IN (").Append(GetInList(psFinalState)).Append(") ")
                    End If
                End If
            End If
            ' Date bounds are formatted month-first. The from-bound starts at midnight and the
            ' to-bound is set to 23:59:59.000, so a single day in both bounds covers that whole
            ' day.
            If pdtStartFromDate <> #1/1/1900# Then
                oSqlBuilder.Append(" AND Msg.StartDate >= ").Append(clsFunctions.GetQuote(pdtStartFromDate.ToString("MM-dd-yyyy 00:00:00.000"), False))
            End If
            If pdtStartToDate <> #1/1/1900# Then
                oSqlBuilder.Append(" AND Msg.StartDate <= ").Append(clsFunctions.GetQuote(pdtStartToDate.ToString("MM-dd-yyyy 23:59:59.000"), False))
            End If
            If pdtApprovedFromDate <> #1/1/1900# Then
                oSqlBuilder.Append(" AND BP.ApprovedOn >= ").Append(clsFunctions.GetQuote(pdtApprovedFromDate.ToString("MM-dd-yyyy 00:00:00.000"), False))
            End If
            If pdtApprovedToDate <> #1/1/1900# Then
                oSqlBuilder.Append(" AND BP.ApprovedOn <= ").Append(clsFunctions.GetQuote(pdtApprovedToDate.ToString("MM-dd-yyyy 23:59:59.000"), False))
            End If
            If Trim(psCaseTrack) <> "" Then
                oSqlBuilder.Append(" AND BP.CaseTrack In (").Append(clsFunctions.GetQuoteForIn(psCaseTrack)).Append(" ) ")
            End If
            ' The site fields are prefix matches, with % only at the end, unlike the name and
            ' file-number filters, which match anywhere in the value.
            If psField1.Trim <> "" Then
                oSqlBuilder.Append(" AND ( SI.Field1  Like '" & psField1.Trim.Replace("'", "''") & "%' ) ")
            End If
            If psField2.Trim <> "" Then
                oSqlBuilder.Append(" AND ( SI.Field2  Like '" & psField2.Trim.Replace("'", "''") & "%' ) ")
            End If
            If psField3.Trim <> "" Then
                oSqlBuilder.Append(" AND ( SI.Field3  Like '" & psField3.Trim.Replace("'", "''") & "%' ) ")
            End If
            If psField4.Trim <> "" Then
                oSqlBuilder.Append(" AND ( SI.Field4  Like '" & psField4.Trim.Replace("'", "''") & "%' ) ")
            End If
            If psField5.Trim <> "" Then
                oSqlBuilder.Append(" AND ( SI.Field5  Like '" & psField5.Trim.Replace("'", "''") & "%' ) ")
            End If
            If psField6.Trim <> "" Then
                oSqlBuilder.Append(" AND ( SI.Field6  Like '" & psField6.Trim.Replace("'", "''") & "%' ) ")
            End If
            If psField7.Trim <> "" Then
                oSqlBuilder.Append(" AND ( SI.Field7  Like '" & psField7.Trim.Replace("'", "''") & "%' ) ")
            End If

            If psCreatedOfficeId.Trim <> "" Then
                oSqlBuilder.Append(" AND BP.CreatedOfficeId  IN (" & GetInList(psCreatedOfficeId.Trim) & ") ")
            End If
            ' The pattern allows a comma-separated list of column names, which may contain dots or
            ' brackets, each with an optional ASC or DESC. Anything else throws, and the Catch
            ' below turns that into a logged Nothing result.
            If psSortBy <> "" Then
                If Not Regex.IsMatch(psSortBy, "^\s*[\w\.\[\]]+(\s+(ASC|DESC))?(\s*,\s*[\w\.\[\]]+(\s+(ASC|DESC))?)*\s*$", RegexOptions.IgnoreCase) Then
                    Throw New ArgumentException("Invalid sort expression.", "psSortBy")
                End If
                oSqlBuilder.Append(" Order By ").Append(psSortBy)
                ' DESC is added only when a descending sort is wanted and the last term has no
                ' explicit direction, so it applies only to that last term. For example, the
                ' defaults "ProposalId" and False give "Order By ProposalId DESC", while
                ' "OwnerName ASC" is left as it is.
                If Not pbSortAscending AndAlso Not Regex.IsMatch(psSortBy, "\s(ASC|DESC)\s*$", RegexOptions.IgnoreCase) Then
                    oSqlBuilder.Append(" DESC ")
                End If
            End If
            Return clsDataAccessFunctions.GetData(oSqlBuilder.ToString(), "", Nothing, "DataSource", Nothing).Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "Message", "B_ProjectDetails", "GetProposalForCitizenSeach", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' To Get  Project Details
    ''' </summary>
    ''' <param name="psFileNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDetailByFileNo(ByVal psFileNo As String, Optional ByVal pbLikeSearch As Boolean = True) As DataSet
        ' Reads project details by file or temporary number from the "TCDataSource" connection.
        ' The applicant name is taken from the consultant when ConsultantID is nonzero and from
        ' ApplicantId otherwise, with '$' shown as a space.
        Dim odsData As DataSet
        Dim sSqlBuilder As New StringBuilder()
        Try
            sSqlBuilder.Append(" Select PD.ProposalId,DocId,Title,FormNo,Tempno,DCRVersion,FileNo,PreviouseFileNo,FolderPath,RevisionNo, ") _
            .Append(" PD.NoofSubmissionAllowed,ParentProposalId,PD.CreatedOfficeId,ApplicantId,OwnerName,OwnerAddress, ") _
            .Append(" OwnerPincode,Owner_ContactNo,Owner_EmailId,Self_Selluse,DeveloperName,DeveloperAddress,Developer_ContactNo,") _
            .Append(" Field1, Field2, Field3, Field4, Field5, Field6, Field7, PinCode,Developer_EmailId,Developer_LicenceNo,") _
            .Append(" CaseType,PD.Category,ProjectType,ApplicationType,ProposalDate,PD.OwnerPincode,PD.CaseDept, PD.ApprovedOn, ") _
            .Append(" PD.NoofSubmission, CaseTrack, DependentName,PD.SpecialProjectType,PD.ApprovedByID,PD.ApprByName,PD.DeveloperID,PD.DwgSrcId, ") _
            .Append(" PD.Address1,PD.Address2,PD.City,PD.LandlineNumber,PD.LocationID,PD.OrgID, Replace(P.Name,'$',' ') as ApplicantName, PD.ThreadId ") _
            .Append(" From B_ProjectDetails PD ") _
            .Append(" Left Outer Join B_SiteInformation SI On PD.ProposalId=SI.ProposalId ") _
            .Append(" Left Outer Join Person P On P.PersonId=(case PD.ConsultantID when 0 then PD.ApplicantId else PD.ConsultantID END) ")
            ' A like-search matches the text anywhere in FileNo or TEMPNO. An exact search needs
            ' one of the two to equal the trimmed text. An empty psFileNo in like mode becomes
            ' '%%', which matches every non-null number.
            If pbLikeSearch Then
                sSqlBuilder.Append(" Where (PD.FileNo Like '%" & psFileNo.Trim().Replace("'", "''") & "%' OR  PD.TEMPNO Like '%" & psFileNo.Trim().Replace("'", "''") & "%')")
            Else
                sSqlBuilder.Append(" Where (PD.FileNo = '" & psFileNo.Trim().Replace("'", "''") & "' OR  PD.TEMPNO = '" & psFileNo.Trim().Replace("'", "''") & "')")
            End If
            odsData = clsDataAccessFunctions.GetData(sSqlBuilder.ToString(), "", Nothing, "TCDataSource", Nothing)
            Return odsData
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectDetails", "GetDetailByFileNo", ex.Message)
        Finally
            If odsData IsNot Nothing Then
                odsData.Dispose()
            End If
            odsData = Nothing
            sSqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists proposals whose message State is 1 and which have at least one challan of the given
    ''' types with PaymentStatus 0. psChallanType must pass GetInList, or the error is logged and
    ''' Nothing is returned.
    ''' </summary>
    Public Function GetUnPaidProposal(ByVal psChallanType As String) As DataTable
        Dim sSql As String
        Try
            sSql = "SELECT BPDetails.FileNo,BPDetails.OwnerName,BPDetails.CaseType,BPDetails.ProposalDate,Msg.State " & _
                "   FROM Message AS Msg" & _
                "	INNER JOIN " & clsFunctions.GetDatabaseName("TCDataSource") & "." & clsDataAccessFunctions.DBUser & "BP_Proposal_Status As BPStatus ON BPStatus.MsgID=Msg.MsgId" & _
                "	INNER JOIN " & clsFunctions.GetDatabaseName("TCDataSource") & "." & clsDataAccessFunctions.DBUser & "B_ProjectDetails As BPDetails ON BPDetails.ProposalId=BPStatus.ProposalID " & _
                "  INNER JOIN" & _
                "            (SELECT DISTINCT ProposalID FROM " & _
                "                   " & clsFunctions.GetDatabaseName("TCDataSource") & "." & clsDataAccessFunctions.DBUser & "B_ProposalChallans WHERE ChallanType IN (" & GetInList(psChallanType) & ") AND PaymentStatus=0) As BPChallans ON BPChallans.ProposalID=BPStatus.ProposalID" & _
                "   WHERE Msg.State=1 "
            Return clsDataAccessFunctions.GetData(sSql, "", Nothing, "DataSource", Nothing).Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "Message", "B_ProjectDetails", "GetUnPaidProposal", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' To Get  Project Details by FileNo/TemoFileNo
    ''' </summary>
    ''' <param name="psSearchText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDetailByFileNo(ByVal psSearchText As String, ByVal penSerarchBy As enSearchBy, _
                                      ByVal piOrgID As Integer, _
                                      Optional ByVal psDataSource As String = "TCDataSource") As DataSet
        ' Returns only ProposalId, Tempno and FileNo rows for one organisation. OrgID is always
        ' applied, and psDataSource chooses the connection.
        Dim odsData As DataSet
        Dim sSqlBuilder As New StringBuilder()
        Try
            sSqlBuilder.Append(" Select PD.ProposalId,PD.Tempno,PD.FileNo ") _
            .Append(" From B_ProjectDetails PD WHERE OrgID=" & piOrgID)
            ' An enSearchBy value other than these three adds no text filter, so every proposal of
            ' the organisation is returned.
            If penSerarchBy = enSearchBy.Both Then
                sSqlBuilder.Append(" AND (PD.FileNo Like '%" & psSearchText.Trim().Replace("'", "''") & "%' OR  PD.TEMPNO Like '%" & psSearchText.Trim().Replace("'", "''") & "%')")
            ElseIf penSerarchBy = enSearchBy.FileNo Then
                sSqlBuilder.Append(" AND (PD.FileNo Like '%" & psSearchText.Trim().Replace("'", "''") & "%')")
            ElseIf penSerarchBy = enSearchBy.TempFileNo Then
                sSqlBuilder.Append(" AND (PD.TEMPNO Like '%" & psSearchText.Trim().Replace("'", "''") & "%')")
            End If
            odsData = clsDataAccessFunctions.GetData(sSqlBuilder.ToString(), "", Nothing, psDataSource, Nothing)
            Return odsData
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectDetails", "GetDetailByFileNo", ex.Message)
        Finally
            If odsData IsNot Nothing Then
                odsData.Dispose()
            End If
            odsData = Nothing
            sSqlBuilder = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists projects of one message type and subtype together with applicant, site and plot data.
    ''' Because every join is INNER, a proposal with no B_SiteInformation, B_Colony_Plots or Person
    ''' row is left out, and one with several plot rows appears once per plot.
    ''' </summary>
    Public Function getProjectListByType(ByVal piMsgTypeId As Integer, ByVal piMsgSubTypId As Integer, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#) As DataSet
        Dim sSql As New StringBuilder
        Dim odsData As New DataSet
        Try
            sSql.Append(" Select BP.ProposalId,DocId,Title,FormNo,Tempno,DCRVersion,FileNo,PreviouseFileNo,FolderPath,RevisionNo,BP.NoofSubmissionAllowed,") _
                        .Append(" ParentProposalId,BP.CreatedOfficeId,ApplicantId,OwnerName,OwnerAddress,Owner_ContactNo,Owner_EmailId,Self_Selluse, ") _
                        .Append(" DeveloperName,DeveloperAddress,Developer_ContactNo,Developer_EmailId,Developer_LicenceNo,CaseType,BP.Category, ") _
                        .Append(" ProjectType,ApplicationType,ProposalDate,OwnerPincode,CaseDept, ApprovedOn, BP.NoofSubmission, CaseTrack, DependentName,") _
                        .Append(" SpecialProjectType,ApprovedByID,Isnull(DeveloperID,0) as DeveloperID,Address1,Address2,BP.City,LandlineNumber,LocationID,DwgSrcId,BP.OrgID, BP.ThreadId, ") _
                        .Append(" Replace(P.Name,'$','') as ApplicantName, P.Address as Address, P.Email as EmailId, P.Mobile as MobileNo, ") _
                        .Append(" CP.PlotArea, field1, field2, field5, field6, Msg.StartDate From B_ProjectDetails BP ") _
                        .Append(" Inner Join Message Msg On Msg.MsgId=BP.DocId") _
                        .Append(" Inner Join B_SiteInformation A1 On A1.ProposalId=BP.ProposalId ") _
                        .Append(" Inner Join B_Colony_Plots CP On CP.ProposalId=BP.ProposalId ") _
                        .Append(" Inner Join Person P On P.PersonId=BP.ApplicantId ") _
                        .Append(" Where MsgTypId=").Append(piMsgTypeId) _
                        .Append(" And MsgSubTypId=").Append(piMsgSubTypId)

            ' The range filter is added only when a from-date is given. The to-date is then passed
            ' to mdlFunctions.GetDateRangeFilteration as it stands, even if it is still the
            ' default.
            If pdtFromDate <> #1/1/1900# Then
                sSql.Append(mdlFunctions.GetDateRangeFilteration(pdtFromDate, pdtToDate, "Msg.StartDate", " AND ", " BETWEEN "))
            End If
            odsData = clsDataAccessFunctions.GetData(sSql.ToString(), "", Nothing, "TCDataSource", Nothing)
            Return odsData
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "CALRERAFormTemplates", "B_ProjectDetails ", "getProjectListByType", ex.Message)
        Finally
            sSql = Nothing
            odsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the flow targets addressed to TargetId for one proposal's message, with the highest
    ''' FlowID first. Callers that need the current step can therefore read the first row.
    ''' </summary>
    Public Function GetMessageDetails(ByVal ProposalID As Integer, ByVal TargetId As Integer, Optional MsgId As Integer = -1) As DataSet
        Dim odsData As DataSet
        Dim sSql As New StringBuilder()
        Try
            sSql.Append("SELECT PD.FileNo, M.MsgId,MF.FlowId,MFT.TargetID,MFT.TargetPostId,MF.TargetDesignationID,M.State,M.DraftState,MFT.Action,MFT.WorkFlowActor,IsNull(D.IsHod,0) IsHod,MFT.ResponderActive,BPS.IsDrawingSigned")
            sSql.Append("  FROM Message M ")

            ' With a positive MsgId, the message is chosen directly and the project row is tied
            ' only by ProposalID. Otherwise the message is the one whose MsgId equals the
            ' project's DocID.
            If MsgId > 0 Then
                sSql.Append("      INNER JOIN B_ProjectDetails PD ON M.MsgId = " & MsgId & " AND PD.ProposalID=" & ProposalID)
            Else
                sSql.Append("      INNER JOIN B_ProjectDetails PD ON M.MsgId = PD.DocID AND PD.ProposalID=" & ProposalID)
            End If
            sSql.Append("      INNER JOIN BP_Proposal_Status BPS ON BPS.ProposalID=PD.ProposalId")
            ' The target filter sits inside the join, so messages never routed to TargetId give no
            ' rows at all.
            sSql.Append("      INNER JOIN Message_Flow_Target MFT ON MFT.MsgID=M.MsgId And MFT.TargetId=" & TargetId)
            sSql.Append("      INNER JOIN Message_Flow MF ON MF.MsgID=M.MsgId AND MF.FlowID=MFT.FlowId ")
            ' IsHod defaults to 0 when the flow has no designation or the designation is unknown.
            sSql.Append("      LEFT OUTER JOIN Designation D On D.DesignationID=MF.TargetDesignationID")
            sSql.Append("  ORDER BY MFT.FlowID Desc")

            odsData = clsDataAccessFunctions.GetData(sSql.ToString(), "", Nothing, "TCDataSource", Nothing)
            Return odsData

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectSiteVisits", "GetArchitectSitevisitList", ex.Message)
        Finally
            If odsData IsNot Nothing Then
                odsData.Dispose()
            End If
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Like GetMessageDetails, but it finds the message through BP_ProposalMessages, limited to one
    ''' message subtype, instead of through the project's DocID. This lets it reach any message
    ''' linked to the proposal, not only the main one. It omits IsDrawingSigned because
    ''' BP_Proposal_Status is not joined.
    ''' </summary>
    Public Function GetMessageDetailByMsgSubTypId(ByVal ProposalID As Integer, ByVal TargetId As Integer, ByVal MsgSubTypId As Integer) As DataSet
        Dim odsData As DataSet
        Dim sSql As New StringBuilder()
        Try
            sSql.Append("SELECT PD.FileNo, M.MsgId,MF.FlowId,MFT.TargetID,MFT.TargetPostId,MF.TargetDesignationID,M.State,M.DraftState,MFT.Action,MFT.WorkFlowActor,IsNull(D.IsHod,0) IsHod,MFT.ResponderActive")
            sSql.Append("  FROM Message M ")
            ' ProposalID is applied both here and on the project join, so both tables are held to
            ' the same proposal.
            sSql.Append("      INNER JOIN BP_ProposalMessages PM ON PM.MessageID=M.MsgId and M.MsgSubTypId=" & MsgSubTypId & " AND PM.ProposalID=" & ProposalID)
            sSql.Append("      INNER JOIN B_ProjectDetails PD ON PD.ProposalId=PM.ProposalID AND PD.ProposalID=" & ProposalID)
            sSql.Append("      INNER JOIN Message_Flow_Target MFT ON MFT.MsgID=M.MsgId And MFT.TargetId=" & TargetId)
            sSql.Append("      INNER JOIN Message_Flow MF ON MF.MsgID=M.MsgId AND MF.FlowID=MFT.FlowId ")
            sSql.Append("      LEFT OUTER JOIN Designation D On D.DesignationID=MF.TargetDesignationID")
            sSql.Append("  ORDER BY MFT.FlowID Desc")

            odsData = clsDataAccessFunctions.GetData(sSql.ToString(), "", Nothing, "TCDataSource", Nothing)
            Return odsData

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectSiteVisits", "GetArchitectSitevisitList", ex.Message)
        Finally
            If odsData IsNot Nothing Then
                odsData.Dispose()
            End If
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Validates a value list before it is placed inside an IN (...) clause and returns it
    ''' unchanged, spaces included. The list must be integers, which may be negative, or
    ''' single-quoted strings with no quote inside, separated by commas. For example, "1, -2,'A'"
    ''' passes, while "1;2", an empty string and Nothing throw ArgumentException. Callers test for
    ''' an empty value before calling.
    ''' </summary>
    Private Shared Function GetInList(ByVal psValues As String) As String
        If psValues Is Nothing OrElse Not Regex.IsMatch(psValues, "^\s*(-?\d+|'[^']*')(\s*,\s*(-?\d+|'[^']*'))*\s*$") Then
            Throw New ArgumentException("Invalid value list.", "psValues")
        End If
        Return psValues
    End Function


#End Region
End Class
