Option Strict On

Imports RALNETEC.DataAccess
Imports RALNETEC.Utility
Imports System.Text
Partial Public Class ProposalAppendixA
#Region "Proposal Data Declaration"
#End Region

#Region "Public Functions And Methods"

    ''' <summary>
    ''' Assembles one SELECT over messages, their proposal link, the proposal, its status row, the
    ''' sender, the architect and the message flow and flow target rows, then runs it through
    ''' GetData. Each optional argument adds an AND clause only when it differs from its "unset"
    ''' value: 0 for ids, "" for text, -1 for the stage, 1/1/1900 for dates, and a non-positive
    ''' value for psSubState. For example, piMsgType 3, piMsgSubType "0,1" and plProposalId 42 give
    ''' "where Msg.MsgTypId =3 AND Msg.MsgSubTypId IN (0,1) AND PRMSG.ProposalId = 42" followed by
    ''' the default order by creation date, newest first.
    ''' </summary>
    Public Function getProposalMessages(ByVal piMsgType As Short, ByVal piMsgSubType As String, Optional ByVal plProposalId As Long = 0, _
            Optional ByVal plTargetPostId As Long = 0, Optional ByVal plMsgId As Long = 0, _
            Optional ByVal plTargetId As Long = 0, Optional ByVal psState As String = "", Optional ByVal psResponderActive As String = "", _
            Optional ByVal psSortBy As String = "Msg.MsgCreateDt", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal plMsgSrcPostId As Long = 0, _
            Optional ByVal psTEMPNoLike As String = "", Optional ByVal psBCPNOLike As String = "", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, _
            Optional ByVal piCurrentStage As Int16 = -1, Optional ByVal psCTSNO As String = "", Optional ByVal psTikaNo As String = "", Optional ByVal plCategoryId As Long = 0, Optional ByVal psPlotNo As String = "", _
            Optional ByVal psArchitectName As String = "", Optional ByVal psApplicantName As String = "", Optional ByVal miWardID As Integer = 0, Optional ByVal miMsgSrcId As Integer = 0 _
            , Optional ByVal pdtFlowFromDate As Date = #1/1/1900#, Optional ByVal pdtFlowToDate As Date = #1/1/1900#, Optional ByVal pdtFlowOutwardFromDate As Date = #1/1/1900#, Optional ByVal pdtFlowOutwardToDate As Date = #1/1/1900#, _
            Optional ByVal psSubState As BP_Proposal_Status.enProposalScrutiny = BP_Proposal_Status.enProposalScrutiny.None, Optional psFinalState As String = "") As DataSet
        Dim lsSQL As New StringBuilder
        Try
            ' DISTINCT only merges rows whose selected columns are all equal. A message with
            ' several flow or target rows that differ in a selected column, such as
            ' ResponderActive, still appears once per differing row.
            lsSQL.Append(" SELECT DISTINCT Msg.MsgId as MsgId, Msg.ThreadId as ThreadId,ISNULL(MF.FLowID,0) as FlowID,ISNULL(PROP.ProposalID,0) as ProposalID,Msg.State as state,")
            lsSQL.Append(" Msg.Subject as Subject, Msg.MsgCreateDt as CreateOn,Msg.MsgTypId, Msg.MsgSubTypId , Msg.StatusDate,")
            lsSQL.Append("MF.FlowStatus,MFT.ResponderActive,PROP.CaseTrack,")
            lsSQL.Append(" PROP.BCPNO as bcpno, PROP.TempNo as tempno,Prop.ApplicantName as ApplicantName,Prop.ArchitectTypeName as ArchitectTypeName, Prop.ArchitectTypeName as Name , ")
            lsSQL.Append(" PROP.CaseType as CaseType, isNull(Prop.ProposalType,0) as ProposalType, PROP.RevNo as RevNo, PROP.PlotNo as PlotNo, PROP.FinalPlotNo as FinalPlotNo,")
            lsSQL.Append(" PROP.HissaNo as HissaNo, PROP.CTSNo as CTSNo, Prop.OwnerFName, ")
            lsSQL.Append(" PROP.TikaNo as TikaNo, PROP.GutNo as GutNo, isNull(Prop.ReservationID,0) as ReservationID, ")
            lsSQL.Append(" PROP.ArchitectID as ArchitectID,PROP.CurrentStageID as CurrentStageID, PROP.InwardDate as ProposalInwardDate, PROP.InwardDate as InwardDate ,")
            ' CASE ... WHEN '' tests only for an empty string. A NULL BCPNO does not equal '', so
            ' it falls to ELSE and FileNo becomes NULL rather than TempNo.
            lsSQL.Append(" CASE PROP.BCPNO  WHEN '' THEN PROP.TempNo  ELSE PROP.BCPNO END  AS FileNo, DeveloperName, ")
            lsSQL.Append(" MsgCreateDt, messagebody, PhaseID, StartDate,AreaCode ,OwnerAddrress,WardID, MF.InwardDate, MF.OutwardDate, ")
            ' A missing DocReceiveDate comes back as 01/01/1900, the same date this class uses as
            ' "no date" in its filters.
            lsSQL.Append(" isnull(Msg.CATEGORYID,0) as CATEGORYID, OrgP.Name, P.Name as ConsultantName, Msg.MessageNo, Msg.Validity, Isnull(DocReceiveDate,'01/01/1900') as DocReceiveDate,PROP.DocID as MainMsgID,PROP.CaseSubType,DwgSubStatus,DocSubStatus,SiteSubStatus,TaxStatus,IsPlotVerified ")
            ' The message tables are prefixed with msDataBaseName and DBUser. The proposal, status
            ' and person tables are unqualified, so they resolve in the connection's current
            ' database.
            lsSQL.Append(" FROM " & msDataBaseName & "." & DBUser & "Message Msg  ")
            lsSQL.Append(" INNER JOIN BP_ProposalMessages PRMSG ON PRMSG.MessageID = Msg.MsgID  ")
            lsSQL.Append(" INNER JOIN ELLANO_TemplateProposals PROP ON PROP.ProposalId = PRMSG.ProposalId  ")
            lsSQL.Append(" LEFT OUTER JOIN BP_Proposal_Status BPS ON PROP.ProposalID = BPS.ProposalID ")
            lsSQL.Append(" LEFT OUTER JOIN OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id And Msg.MsgSrcClsId = OrgP.ClsId  ")
            lsSQL.Append(" LEFT OUTER JOIN Person P ON P.PersonId = PROP.ArchitectId ")
            ' These flow and target joins are LEFT joins, but any WHERE test on MF or MFT columns
            ' below fails on NULL. When such a filter is used, messages with no flow or target row
            ' drop out, just as with an inner join.
            lsSQL.Append(" LEFT OUTER JOIN " & msDataBaseName & "." & DBUser & "Message_Flow MF ON MF.MsgID = Msg.MsgID")
            lsSQL.Append(" LEFT OUTER JOIN " & msDataBaseName & "." & DBUser & "Message_Flow_Target MFT ON MFT.FlowId = MF.FlowId")
            ' piMsgSubType goes into the IN list as-is, so it must be a non-empty, comma-separated
            ' list of numbers such as "0" or "0,1".
            lsSQL.Append(" where Msg.MsgTypId =" & piMsgType & " AND Msg.MsgSubTypId IN (" & piMsgSubType & ")")
            If plProposalId > 0 Then
                lsSQL.Append(" AND PRMSG.ProposalId = " & plProposalId)
            End If
            If plTargetPostId > 0 Then
                lsSQL.Append(" AND MFT.TargetPostId = " & plTargetPostId)
            End If
            If plMsgSrcPostId > 0 Then
                lsSQL.Append(" AND MF.MsgFlowSrcPostId = " & plMsgSrcPostId)
            End If
            If plTargetId > 0 Then
                lsSQL.Append(" AND MFT.TargetId = " & plTargetId)
            End If
            ' psState is inserted raw as an IN list, for example "1,2". psResponderActive, by
            ' contrast, is passed through clsFunctions.GetQuoteForIn first.
            If psState <> "" Then
                lsSQL.Append(" AND Msg.State IN (").Append(psState).Append(") ")
            End If
            If psResponderActive <> "" Then
                lsSQL.Append(" AND MFT.ResponderActive IN (").Append(clsFunctions.GetQuoteForIn(psResponderActive)).Append(") ")
            End If
            ' The whole block applies only when psBCPNOLike has text, so psTEMPNoLike alone
            ' filters nothing. BCPNO matches anywhere in the value, while TempNo matches only as a
            ' prefix. The "'x' <> ''" guard makes the TempNo branch false when psTEMPNoLike is
            ' empty. For example, psBCPNOLike "12" with no TempNo gives only UPPER(PROP.BCPNO)
            ' LIKE UPPER('%12%'). Single quotes are doubled so the values stay inside their SQL
            ' literals.
            If psBCPNOLike.Trim <> "" Then
                lsSQL.Append(" AND ( UPPER(PROP.BCPNO) Like UPPER('%" & psBCPNOLike.Trim.Replace("'", "''") & "%') OR " & _
                                            " ('" & psTEMPNoLike.Trim.Replace("'", "''") & "' <> '' AND UPPER(PROP.TEMPNO) Like UPPER('" & psTEMPNoLike.Trim.Replace("'", "''") & "%' ))) ")
            End If
            ' This is a case-insensitive "contains" match, the same pattern used for TikaNo,
            ' PlotNo, architect name and applicant name below.
            If psCTSNO.Trim <> "" Then
                lsSQL.Append(" AND ( UPPER(PROP.CTSNo) Like UPPER('%" & psCTSNO.Trim.Replace("'", "''") & "%') ) ")
            End If
            If psTikaNo.Trim <> "" Then
                lsSQL.Append(" AND ( UPPER(PROP.TikaNo) Like UPPER('%" & psTikaNo.Trim.Replace("'", "''") & "%') ) ")
            End If
            If plMsgId > 0 Then
                lsSQL.Append(" AND Msg.MsgId = " & plMsgId)
            End If
            ' Both creation-date bounds are inclusive and independent, so passing only pdtFromDate
            ' leaves the range open-ended. Dates are formatted by clsFunctions.GetQuote.
            If pdtFromDate <> #1/1/1900# Then
                lsSQL.Append(" AND Msg.MsgCreateDt >= ").Append(clsFunctions.GetQuote(pdtFromDate, False))
            End If
            If pdtToDate <> #1/1/1900# Then
                lsSQL.Append(" AND Msg.MsgCreateDt <= ").Append(clsFunctions.GetQuote(pdtToDate, False))
            End If
            ' These four bounds test the flow row's InwardDate and OutwardDate, so they also
            ' exclude messages with no flow row.
            If pdtFlowFromDate <> #1/1/1900# Then
                lsSQL.Append(" AND MF.InwardDate >= ").Append(clsFunctions.GetQuote(pdtFlowFromDate, False))
            End If
            If pdtFlowToDate <> #1/1/1900# Then
                lsSQL.Append(" AND MF.InwardDate <= ").Append(clsFunctions.GetQuote(pdtFlowToDate, False))
            End If
            If pdtFlowOutwardFromDate <> #1/1/1900# Then
                lsSQL.Append(" AND MF.OutwardDate >= ").Append(clsFunctions.GetQuote(pdtFlowOutwardFromDate, False))
            End If
            If pdtFlowOutwardToDate <> #1/1/1900# Then
                lsSQL.Append(" AND MF.OutwardDate <= ").Append(clsFunctions.GetQuote(pdtFlowOutwardToDate, False))
            End If
            If plCategoryId > 0 Then
                lsSQL.Append(" AND Msg.CategoryID = " & plCategoryId)
            End If
            ' Here -1 is the "unset" value, so 0 filters for stage 0. The id filters above treat 0
            ' as unset instead.
            If piCurrentStage <> -1 Then
                lsSQL.Append(" AND PROP.CurrentStageID = " & piCurrentStage)
            End If
            If psPlotNo.Trim <> "" Then
                lsSQL.Append(" AND ( UPPER(PROP.PlotNo) Like UPPER('%" & psPlotNo.Trim.Replace("'", "''") & "%') ) ")
            End If
            If psArchitectName.Trim <> "" Then
                lsSQL.Append(" AND ( UPPER(PROP.ArchitectTypeName) Like UPPER('%" & psArchitectName.Trim.Replace("'", "''") & "%') ) ")
            End If
            If psApplicantName.Trim <> "" Then
                lsSQL.Append(" AND ( UPPER(PROP.ApplicantName) Like UPPER('%" & psApplicantName.Trim.Replace("'", "''") & "%') ) ")
            End If
            ' The ward id is compared with PROP.AreaCode, not with the WardID column that is
            ' selected.
            If miWardID > 0 Then
                lsSQL.Append(" AND Prop.AreaCode = " & miWardID)
            End If
            If miMsgSrcId > 0 Then
                lsSQL.Append(" AND Msg.MsgSrcId = " & miMsgSrcId)
            End If
            ' Each scrutiny kind selects its own BP_Proposal_Status column and tests it against
            ' the enum value itself. A non-empty psFinalState then adds a second IN test on the
            ' matching sub-status column. Because the status table is LEFT joined, any of these
            ' filters drops proposals that have no status row.
            If psSubState > 0 Then
                If psSubState = BP_Proposal_Status.enProposalScrutiny.Document Then
                    lsSQL.Append(" AND BPS.DocStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.DocSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.Drawing Then

                    lsSQL.Append(" AND BPS.DwgStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        ' Only the drawing sub-status list goes through GetQuoteForIn. The other
                        ' sub-status lists are inserted as given.
                        lsSQL.Append(" AND BPS.DwgSubStatus IN (").Append(clsFunctions.GetQuoteForIn(psFinalState)).Append(") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.SiteVisit Then
                    lsSQL.Append(" AND BPS.SiteStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.SiteSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.Payment Then
                    lsSQL.Append(" AND BPS.PaymentStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.PaymentSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.Other Then
                    lsSQL.Append(" AND BPS.OtherStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.OtherSubStatus IN (").Append(psFinalState).Append(") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.ConstructionPeriod Then
                    ' Construction period, court cases and ownership verification each have a
                    ' single column. For these, psFinalState replaces the enum value in that same
                    ' column instead of adding a second condition.
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.ConstructionPeriodStatus  IN (").Append(psFinalState).Append(") ")
                    Else
                        lsSQL.Append(" AND BPS.ConstructionPeriodStatus  IN (").Append(psSubState).Append(") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.CourtCases Then
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.CourtCasesStatus  IN (").Append(psFinalState).Append(") ")
                    Else
                        lsSQL.Append(" AND BPS.CourtCasesStatus  IN (").Append(psSubState).Append(") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.OwnershipVerification Then
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.OwnershipVerificationStatus IN (").Append(psFinalState).Append(") ")
                    Else
                        lsSQL.Append(" AND BPS.OwnershipVerificationStatus IN (").Append(psSubState).Append(") ")
                    End If
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.MiscRejection Then
                    lsSQL.Append(" AND BPS.MiscRejectionStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSQL.Append(" AND BPS.MiscRejectionSubStatus IN (").Append(psFinalState).Append(") ")

                    End If
                End If
            End If
            ' psSortBy is appended verbatim as the ORDER BY expression. With pbSortAscending
            ' False, DESC is added; True leaves SQL's default ascending order. An empty psSortBy
            ' falls back to newest first.
            If psSortBy <> "" Then
                lsSQL.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    lsSQL.Append(" DESC ")
                End If
            Else
                lsSQL.Append(" Order By  Msg.MsgCreateDt  DESC ")
            End If

            Return GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ' The failure is logged and then rethrown, so callers still see the original
            ' exception.
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getProposalMessages", ex.Message())
            Throw
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists proposals joined to their main message through DocID. Optional subtype and
    ''' creation-date filters each add to the always-true "1 = 1". There is no Try block, so errors
    ''' reach the caller unlogged. Unlike getProposalMessages, an empty psSortBy leaves the rows
    ''' unordered.
    ''' </summary>
    Public Function GetCaseHistory(Optional ByVal piMsgSubType As Int16 = -1, Optional ByVal pdtFromDate As DateTime = #1/1/1900#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psSortBy As String = "PROP.ProposalID", Optional ByVal pbSortAscending As Boolean = False) As DataTable
        Dim lsSQL As New StringBuilder(350)
        lsSQL.Append(" SELECT BCPNO , TempNo, CaseType, ProposalID, AutoDCRRunKey,MsgCreateDT as MsgCreatedOn,DocID, ProposalStatus, ApplicantName, " & _
         vbTab & "   OwnerFName, ArchitectID, ArchitectTypeName, InwardDate, isNull(ReservationID,0) as ReservationID, CurrentStageID,")
        ' AttachON is the AttachedOn value of the attachment with the highest AttachID for this
        ' proposal's DocID. With no attachments, MAX yields NULL, IN (NULL) matches nothing, and
        ' AttachON is NULL.
        lsSQL.Append("    (select AttachedOn from " & msDataBaseName & "." & DBUser & "Message_Flow_Attachments ")
        lsSQL.Append("     where AttachID in (SELECT Max(AttachID) as AttachID1 from " & msDataBaseName & "." & DBUser & " Message_Flow_Attachments ")
        lsSQL.Append("                        where MsgID = DocID)) as AttachON")
        lsSQL.Append(" From ELLANO_TemplateProposals as Prop ")
        lsSQL.Append(" INNER Join " & msDataBaseName & "." & DBUser & "Message as Msg ON Prop.DocID = Msg.MsgID ")
        lsSQL.Append(" Where 1 = 1")

        If piMsgSubType <> -1 Then
            lsSQL.Append(" AND Msg.MsgSubTypId = ").Append(piMsgSubType)
        End If
        If pdtFromDate <> #1/1/1900# Then
            lsSQL.Append(" AND Msg.MsgCreateDt >= ").Append(clsFunctions.GetQuote(pdtFromDate, False))
        End If
        If pdtToDate <> #1/1/1900# Then
            lsSQL.Append(" AND Msg.MsgCreateDt <= ").Append(clsFunctions.GetQuote(pdtToDate, False))
        End If
        If psSortBy <> "" Then
            lsSQL.Append(" Order By ").Append(psSortBy)
            If pbSortAscending = False Then
                lsSQL.Append(" DESC ")
            End If
        End If

        ' Only the first table of the returned DataSet is handed back.
        Return GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
    End Function
    ''' <summary>
    ''' Returns every charges-help column for the case type. ProjectType and MajorUseOfPlot narrow
    ''' the result only when they are not -1. On an error the exception is logged and not rethrown,
    ''' so the function returns Nothing; callers must handle that.
    ''' </summary>
    Public Function GetDefaultChallanCharges(ByVal plCaseType As Long, Optional ByVal plProjectType As Int32 = -1, Optional ByVal plMajorUseOfPlot As Int32 = -1) As DataTable
        Dim lsSQL As New StringBuilder()
        Dim loDt As DataTable
        Try
            lsSQL.Append("SELECT * from BPMST_ChargesHelp BPCH").Append(" WHERE BPCH.CaseType =" & plCaseType)
            If plProjectType <> -1 Then
                lsSQL.Append(" AND BPCH.ProjectType = ").Append(plProjectType)
            End If

            If plMajorUseOfPlot <> -1 Then
                lsSQL.Append(" AND BPCH.MajorUseOfPlot = ").Append(plMajorUseOfPlot)
            End If
            loDt = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            GetDefaultChallanCharges = loDt
        Catch ex As Exception
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "GetDefaultChallanCharges", ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Writes the stage to the proposal identified by this instance's mlProposalID field, so that
    ''' field must already hold the target proposal. The Boolean from UpdateData is not examined,
    ''' and exceptions propagate.
    ''' </summary>
    Public Sub UpdateProposalStage(ByVal piCurrentStage As Integer)
        Dim lsSQL As New StringBuilder

        lsSQL.Append("UPDATE ELLANO_TemplateProposals SET ").Append(" CurrentStageID = ").Append(piCurrentStage)
        lsSQL.Append(" WHERE ProposalID  = " & mlProposalID)

        UpdateData(lsSQL.ToString, "TCDataSource", Nothing)

    End Sub

    ''' <summary>
    ''' Counts child proposals of piParentProposalID through their main message. A piMsgSubType of
    ''' -1 disables the subtype test, and the status test on State is added only for values above 0.
    ''' The count is converted with CType to Int16, so a count above 32767 raises an
    ''' OverflowException, which is logged and rethrown.
    ''' </summary>
    Public Function getProposalCount(ByVal piMsgSubType As Integer, ByVal piParentProposalID As Integer, Optional piProposalStatus As Int16 = -1) As Int16
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" SELECT count(*) From ELLANO_TemplateProposals as Prop ")
            lsSQL.Append(" INNER JOIN " & msDataBaseName & "." & DBUser & "Message Msg ON Msg.MsgID = PROP.DocId  ")
            lsSQL.Append(" where ParentProposalID = ").Append(piParentProposalID)

            If piMsgSubType <> -1 Then
                lsSQL.Append(" AND MsgSubTypId = ").Append(piMsgSubType)
            End If
            If piProposalStatus > 0 Then
                lsSQL.Append(" AND State = ").Append(piProposalStatus)
            End If
            Return CType(GetValue(lsSQL.ToString, "TCDataSource", Nothing), Int16)
        Catch ex As Exception
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getProposalCount", ex.Message())
            Throw
        Finally
            lsSQL = Nothing
        End Try
    End Function

    Public Function getProposalID(ByVal plFlag As Integer, ByVal ParamArray pvFlagValue() As Object) As Integer
        Dim lsSQL As New StringBuilder
        Try
            ' The WHERE text comes entirely from GetProposalSQLCondition, built from plFlag and
            ' the ParamArray values. The first value GetValue returns is converted to Integer.
            lsSQL.Append(" SELECT ProposalID From ELLANO_TemplateProposals ").Append(" Where  ").Append(GetProposalSQLCondition(plFlag, pvFlagValue))
            Return CType(GetValue(lsSQL.ToString, "TCDataSource", Nothing), Integer)
        Catch ex As Exception
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getProposalID", ex.Message())
            Throw
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends six DELETE statements, joined by semicolons, in a single DeleteData call. The flow
    ''' targets, flows, attachments, document row and threads started by the message are removed
    ''' before the Message row itself, so no dependent row is left pointing at a deleted message.
    ''' </summary>
    Public Function DeleteMessages(miMsgID As Integer) As Object
        Try
            Dim lsSQL As String
            lsSQL = "Delete From " & msDataBaseName & "." & DBUser & "Message_Flow_Target Where MsgID=" & miMsgID & ";"
            lsSQL = lsSQL & "Delete From " & msDataBaseName & "." & DBUser & "Message_Flow Where MsgID=" & miMsgID & ";"
            lsSQL = lsSQL & "Delete From " & msDataBaseName & "." & DBUser & "Message_Flow_Attachments Where MsgID=" & miMsgID & ";"
            lsSQL = lsSQL & "Delete From " & msDataBaseName & "." & DBUser & "Message$Document Where DOCID=" & miMsgID & ";"
            lsSQL = lsSQL & "Delete From " & msDataBaseName & "." & DBUser & "Message_Thread Where STARTMSGID=" & miMsgID & ";"
            lsSQL = lsSQL & "Delete From " & msDataBaseName & "." & DBUser & "Message Where MsgID=" & miMsgID & ";"
            DeleteData(lsSQL, "TCDataSource", Nothing)
        Catch ex As Exception
            ' The exception is logged and rethrown, so callers see whether the delete batch
            ' failed.
            ErrorLog(Today(), "RALNETEC.BPAMS", "DeleteMessages", "Delete", ex.Message())
            Throw
        Finally

        End Try
    End Function

#End Region

End Class
