Imports System.Data.OracleClient
Imports System.Configuration
Imports System.Text
Imports RALNETEC.DataAccess
Partial Public Class ProposalAppendixA

#Region " Various Get Functions of Proposal for Listing Page"

    'Get Applications (New/Revised) on File Queue Form
    Public Function getApplicationList(ByVal piMsgType As Int16, ByVal piMsgSubType As String, Optional ByVal plProposalId As Long = 0, Optional ByVal plTargetPostId As Long = 0, Optional ByVal plMsgId As Long = 0, Optional ByVal plTargetId As Long = 0, Optional ByVal psState As String = "", Optional ByVal psResponderActive As String = "", Optional ByVal psSortBy As String = "Msg.MsgCreateDt", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal plMsgSrcPostId As Long = 0, Optional ByVal psTEMPNoLike As String = "", Optional ByVal psBCPNOLike As String = "", Optional ByVal pdtFromDate As DateTime = #1/1/1900#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal piCurrentStage As Int16 = -1, Optional ByVal psCTSNO As String = "", Optional ByVal psTikaNo As String = "", Optional ByVal plCategoryId As Long = 0, Optional ByVal psPlotNo As String = "", Optional ByVal psArchitectName As String = "", Optional ByVal psApplicantName As String = "", Optional ByVal miWardID As Integer = 0, Optional ByVal miMsgSrcId As Integer = 0, Optional ByVal pdtFlowFromDate As DateTime = #1/1/1900#, Optional ByVal pdtFlowToDate As DateTime = #1/1/1900#, Optional ByVal pdtFlowOutwardFromDate As DateTime = #1/1/1900#, Optional ByVal pdtFlowOutwardToDate As DateTime = #1/1/1900#, Optional ByVal psSubState As BP_Proposal_Status.enProposalScrutiny = BP_Proposal_Status.enProposalScrutiny.None, Optional ByVal psFinalState As String = "") As DataSet
        ' Builds one SELECT DISTINCT over Message, BP_ProposalMessages and
        ' ELLANO_TemplateProposals, with left joins to BP_Proposal_Status, Message_Flow and
        ' Message_Flow_Target. It then adds an AND clause for each optional argument that differs
        ' from its default (0, empty text, -1 or 1/1/1900). The message tables are prefixed with
        ' msDataBaseName and DBUser. piMsgSubType is placed raw inside IN (), so it must already
        ' be a comma-separated list such as 3,4.
        Dim strBuild As New System.Text.StringBuilder
        Try
            'GetTemplate Details
            strBuild.Append(" SELECT DISTINCT" _
                            & " Msg.MsgId as MsgId," _
                            & " Msg.ThreadId as ThreadId,ISNULL(MF.FLowID,0) as FlowID,ISNULL(PROP.ProposalID,0) as ProposalID,Msg.State as state,") _
                            .Append(" Msg.Subject as Subject, Msg.MsgCreateDt as CreateOn,Msg.MsgSubTypId , Msg.StatusDate,") _
                            .Append("MF.FlowStatus,MFT.ResponderActive,PROP.CaseTrack,") _
                            .Append(" PROP.BCPNO as bcpno, PROP.TempNo as tempno,Prop.ApplicantName as ApplicantName,Prop.ArchitectTypeName as ArchitectTypeName, Prop.ArchitectTypeName as Name , ") _
                           .Append(" PROP.CaseType as CaseType, isNull(Prop.ProposalType,0) as ProposalType, PROP.RevNo as RevNo, PROP.PlotNo as PlotNo, PROP.FinalPlotNo as FinalPlotNo,") _
                           .Append(" PROP.HissaNo as HissaNo, PROP.CTSNo as CTSNo, Prop.OwnerFName, ") _
                           .Append(" PROP.TikaNo as TikaNo, PROP.GutNo as GutNo, isNull(Prop.ReservationID,0) as ReservationID, ") _
                           .Append(" PROP.ArchitectID as ArchitectID,PROP.CurrentStageID as CurrentStageID, PROP.InwardDate as ProposalInwardDate, PROP.InwardDate as InwardDate ,") _
                           .Append(" CASE PROP.BCPNO  WHEN '' THEN PROP.TempNo  ELSE PROP.BCPNO END  AS FileNo, DeveloperName, ") _
                           .Append(" MsgCreateDt, messagebody, PhaseID, StartDate,AreaCode ,OwnerAddrress,WardID, MF.InwardDate, MF.OutwardDate, ") _
                           .Append(" isnull(Msg.CATEGORYID,0) as CATEGORYID, Msg.MessageNo, Msg.Validity, Isnull(DocReceiveDate,'01/01/1900') as DocReceiveDate,PROP.DocID as MainMsgID,PROP.CaseSubType,DwgSubStatus,DocSubStatus,SiteSubStatus,TaxStatus,IsPlotVerified, Prop.ProjectId ") _
                     .Append(" FROM " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message Msg  ") _
                     .Append(" INNER JOIN BP_ProposalMessages PRMSG ON PRMSG.MessageID = Msg.MsgID  ") _
                     .Append(" INNER JOIN ELLANO_TemplateProposals PROP ON PROP.ProjectId = PRMSG.ProposalId  ") _
                     .Append(" LEFT OUTER JOIN BP_Proposal_Status BPS ON PROP.ProposalID = BPS.ProposalID ") _
                     .Append(" LEFT OUTER JOIN " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message_Flow MF ON MF.MsgID = Msg.MsgID") _
                     .Append(" LEFT OUTER JOIN " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message_Flow_Target MFT ON MFT.FlowId = MF.FlowId") _
                     .Append(" where Msg.MsgTypId =" & piMsgType & " AND Msg.MsgSubTypId IN (" & piMsgSubType & ")")

            ' Id filters apply only to values above zero, so 0 (the default) or a negative id
            ' leaves that column unfiltered.
            If plProposalId > 0 Then strBuild.Append(" AND PRMSG.ProposalId = " & plProposalId)
            If plTargetPostId > 0 Then strBuild.Append(" AND MFT.TargetPostId = " & plTargetPostId)
            If plMsgSrcPostId > 0 Then strBuild.Append(" AND MF.MsgFlowSrcPostId = " & plMsgSrcPostId)
            If plTargetId > 0 Then strBuild.Append(" AND MFT.TargetId = " & plTargetId)
            ' psState goes inside IN () exactly as passed, so it must already be SQL list text
            ' such as 1,2. psResponderActive, by contrast, is passed through GetQuoteForIn.
            If psState <> "" Then strBuild.Append(" AND Msg.State IN (" & psState & ") ")
            If psResponderActive <> "" Then strBuild.Append(" AND MFT.ResponderActive IN (" & clsFunctions.GetQuoteForIn(psResponderActive) & ") ")
            ' The whole BCPNO/TEMPNO condition is added only when psBCPNOLike is non-blank: BCPNO
            ' must contain it, or, when psTEMPNoLike is non-blank, TEMPNO may instead start with
            ' that value. With psBCPNOLike 12 and psTEMPNoLike empty, only UPPER(BCPNO) LIKE %12%
            ' applies, and psTEMPNoLike on its own adds nothing. Single quotes are doubled before
            ' the text is embedded.
            If psBCPNOLike.Trim <> "" Then strBuild.Append(" AND ( UPPER(PROP.BCPNO) Like UPPER('%" & psBCPNOLike.Trim.Replace("'", "''") & "%') OR ('" & psTEMPNoLike.Trim.Replace("'", "''") & "' <> '' AND UPPER(PROP.TEMPNO) Like UPPER('" & psTEMPNoLike.Trim.Replace("'", "''") & "%' ))) ")
            ' Text filters trim the input, double any single quotes and match case-insensitively
            ' anywhere in the column.
            If psCTSNO.Trim <> "" Then strBuild.Append(" AND ( UPPER(PROP.CTSNo) Like UPPER('%" & psCTSNO.Trim.Replace("'", "''") & "%') ) ")
            If psTikaNo.Trim <> "" Then strBuild.Append(" AND ( UPPER(PROP.TikaNo) Like UPPER('%" & psTikaNo.Trim.Replace("'", "''") & "%') ) ")
            If plMsgId > 0 Then strBuild.Append(" AND Msg.MsgId = " & plMsgId)
            ' 1/1/1900 is the sentinel meaning no bound for each of the three date pairs. A bound
            ' that is set is compared with >= or <=, so it is inclusive at the exact DateTime
            ' passed.
            If pdtFromDate <> #1/1/1900# Then strBuild.Append(" AND Msg.MsgCreateDt >= ").Append(clsFunctions.GetQuote(pdtFromDate))
            If pdtToDate <> #1/1/1900# Then strBuild.Append(" AND Msg.MsgCreateDt <= ").Append(clsFunctions.GetQuote(pdtToDate))

            ' These bounds test MF.InwardDate. Because Message_Flow is left-joined, a row with no
            ' flow has a NULL date and is dropped once either bound is set.
            If pdtFlowFromDate <> #1/1/1900# Then strBuild.Append(" AND MF.InwardDate >= ").Append(clsFunctions.GetQuote(pdtFlowFromDate))
            If pdtFlowToDate <> #1/1/1900# Then strBuild.Append(" AND MF.InwardDate <= ").Append(clsFunctions.GetQuote(pdtFlowToDate))

            If pdtFlowOutwardFromDate <> #1/1/1900# Then strBuild.Append(" AND MF.OutwardDate >= ").Append(clsFunctions.GetQuote(pdtFlowOutwardFromDate))
            If pdtFlowOutwardToDate <> #1/1/1900# Then strBuild.Append(" AND MF.OutwardDate <= ").Append(clsFunctions.GetQuote(pdtFlowOutwardToDate))

            If plCategoryId > 0 Then strBuild.Append(" AND Msg.CategoryID = " & plCategoryId)
            ' -1 is the sentinel here so that stage 0 can still be selected.
            If piCurrentStage <> -1 Then strBuild.Append(" AND PROP.CurrentStageID = " & piCurrentStage)
            If psPlotNo.Trim <> "" Then strBuild.Append(" AND ( UPPER(PROP.PlotNo) Like UPPER('%" & psPlotNo.Trim.Replace("'", "''") & "%') ) ")
            If psArchitectName.Trim <> "" Then strBuild.Append(" AND ( UPPER(PROP.ArchitectTypeName) Like UPPER('%" & psArchitectName.Trim.Replace("'", "''") & "%') ) ")
            If psApplicantName.Trim <> "" Then strBuild.Append(" AND ( UPPER(PROP.ApplicantName) Like UPPER('%" & psApplicantName.Trim.Replace("'", "''") & "%') ) ")
            ' miWardID filters PROP.AreaCode, not the WardID column that the SELECT also returns.
            If miWardID > 0 Then strBuild.Append(" AND Prop.AreaCode = " & miWardID)
            If miMsgSrcId > 0 Then strBuild.Append(" AND Msg.MsgSrcId = " & miMsgSrcId)

            ' Only a scrutiny value above zero adds a status filter. Most branches restrict the
            ' matching status column to the enum's own number and, when psFinalState is given,
            ' restrict its sub-status column to that list.
            If psSubState > 0 Then
                If psSubState = BP_Proposal_Status.enProposalScrutiny.Document Then
                    strBuild.Append(" AND BPS.DocStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then strBuild.Append(" AND BPS.DocSubStatus IN (").Append(psFinalState).Append(") ")
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.Drawing Then
                    strBuild.Append(" AND BPS.DwgStatus IN (").Append(CInt(psSubState)).Append(") ")
                    ' Only the drawing sub-status list passes through GetQuoteForIn; the other
                    ' branches embed psFinalState as raw SQL list text.
                    If psFinalState <> "" Then strBuild.Append(" AND BPS.DwgSubStatus IN (").Append(clsFunctions.GetQuoteForIn(psFinalState)).Append(") ")

                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.SiteVisit Then
                    strBuild.Append(" AND BPS.SiteStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then strBuild.Append(" AND BPS.SiteSubStatus IN (").Append(psFinalState).Append(") ")
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.Payment Then
                    strBuild.Append(" AND BPS.PaymentStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then strBuild.Append(" AND BPS.PaymentSubStatus IN (").Append(psFinalState).Append(") ")
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.Other Then
                    strBuild.Append(" AND BPS.OtherStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then strBuild.Append(" AND BPS.OtherSubStatus IN (").Append(psFinalState).Append(") ")
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.ConstructionPeriod Then
                    ' ConstructionPeriod, CourtCases and OwnershipVerification each filter a
                    ' single column. A non-empty psFinalState replaces the enum value in the IN
                    ' list instead of adding a second condition.
                    If psFinalState <> "" Then strBuild.Append(" AND BPS.ConstructionPeriodStatus  IN (").Append(psFinalState).Append(") ") Else strBuild.Append(" AND BPS.ConstructionPeriodStatus  IN (").Append(CInt(psSubState)).Append(") ")

                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.CourtCases Then
                    If psFinalState <> "" Then strBuild.Append(" AND BPS.CourtCasesStatus  IN (").Append(psFinalState).Append(") ") Else strBuild.Append(" AND BPS.CourtCasesStatus  IN (").Append(CInt(psSubState)).Append(") ")
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.OwnershipVerification Then
                    If psFinalState <> "" Then strBuild.Append(" AND BPS.OwnershipVerificationStatus IN (").Append(psFinalState).Append(") ") Else strBuild.Append(" AND BPS.OwnershipVerificationStatus IN (").Append(CInt(psSubState)).Append(") ")
                ElseIf psSubState = BP_Proposal_Status.enProposalScrutiny.MiscRejection Then
                    ' Both conditions here test MiscRejectionSubStatus, so with psFinalState set a
                    ' row must match the enum value and that list at once.
                    strBuild.Append(" AND BPS.MiscRejectionSubStatus IN (").Append(CInt(psSubState)).Append(") ")
                    If psFinalState <> "" Then strBuild.Append(" AND BPS.MiscRejectionSubStatus IN (").Append(psFinalState).Append(") ")

                End If
            End If

            ' psSortBy is appended as raw SQL, and the default Msg.MsgCreateDt sorts newest first
            ' unless pbSortAscending is True. An empty psSortBy falls to the fixed descending sort
            ' and ignores pbSortAscending.
            If psSortBy <> "" Then
                strBuild.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then strBuild.Append(" DESC ")
            Else
                strBuild.Append(" Order By  Msg.MsgCreateDt  DESC ")
            End If

            ' The query runs against TCDataSource with no parameters, and the returned DataSet is
            ' the function's result.
            Return clsDataAccessFunctions.GetData(strBuild.ToString, "", Nothing, "TCDataSource", Nothing)

        Catch ex As Exception
            ' Errors are logged and not rethrown, so a failing query returns Nothing to the
            ' caller.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getApplicationList", ex.Message)
        Finally
            strBuild = Nothing
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Declared without a return type and never assigns one, so it returns Nothing. Failures are
    ''' logged and swallowed.
    ''' </summary>
    Public Function UpdateDevName(ByVal piProposalId As Integer, ByVal psDeveloperName As String)
        Dim bTransactionPending As Boolean
        Dim sSql As String
        Try
            bTransactionPending = clsDataAccessFunctions.BeginTrans("DataSource")
            sSql = "UPDATE ELLANO_TemplateProposals SET "
            ' Uses the one-argument GetQuote overload, unlike the GetQuote(…, False) calls in the
            ' annexure inserts.
            sSql = sSql & " DeveloperName = " & clsFunctions.GetQuote(psDeveloperName)
            sSql = sSql & " WHERE ProposalId = " & piProposalId
            clsDataAccessFunctions.UpdateData(sSql, "TCDataSource", Nothing)

            ' The flag is set to True before committing, and again before rolling back, so both
            ' calls receive True whatever BeginTrans returned.
            bTransactionPending = True
            clsDataAccessFunctions.CommitTrans(bTransactionPending, "DataSource")
        Catch ex As Exception
            bTransactionPending = True
            clsDataAccessFunctions.RollBackTrans(bTransactionPending, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "ProposalAppendixA", "UpdateDevName", ex.Message)
        Finally
            sSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sums Pending, NeedAttension, Overdue and Approved from VW_ProposalLimit for one person and
    ''' post, grouped by order type, message type, subtype, category and post. Any exception is
    ''' swallowed with no log entry, leaving the result Nothing.
    ''' </summary>
    Public Function GetProposalLimit(ByVal piPersonId As Int32, ByVal piPostId As Int32) As DataSet

        Try
            Dim strBuild As String = "Select  OrderType, MType, MSGSUBTYPID,CATEGORYID, PostId, Sum(Pending) " _
                                            & "as Pending,Sum(NeedAttension) as NeedAttension,Sum(Overdue) as Overdue, Sum(Approved) as Approved " _
                                            & "From VW_ProposalLimit  " _
                                            & "Where TargetId=" & piPersonId & " And PostId=" & piPostId
            strBuild &= "Group By OrderType,MType, MSGSUBTYPID,CATEGORYID, PostId Order By OrderType, CATEGORYID "
            GetProposalLimit = clsDataAccessFunctions.GetData(strBuild.ToString, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Overload for a list of posts: piPostId is a String placed raw inside IN (), so 3,7 totals
    ''' ProposalCount across both posts into one TotalFiles value. Errors are swallowed and yield
    ''' Nothing.
    ''' </summary>
    Public Function GetProposalLimit(ByVal piPostId As String) As DataSet 'Added for Monitoring Report

        Try
            Dim strBuild As String = "Select  Sum(ProposalCount) as TotalFiles " _
                                            & "From VW_TotalFilesReceived  " _
                                            & "Where PostId IN (" & piPostId & ")"
            GetProposalLimit = clsDataAccessFunctions.GetData(strBuild.ToString, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Deletes a proposal through a DeleteProposal procedure, with the call path chosen by data
    ''' source type. The result is True only after the call returns, and False when an exception is
    ''' caught and logged.
    ''' </summary>
    Public Function DeleteFiles(ByVal iProposalId As Integer, ByVal iMsgId As Integer) As Boolean
        Dim sSQlstring As String
        Dim sDataSourceType As String
        Dim dataReader As OracleDataReader
        Dim oCommand As OracleCommand
        Dim oConnection As OracleConnection
        Dim p_oParameter As OracleParameter

        Try
            ' UCase makes the ORACLE comparison case-insensitive; every other type takes the EXEC
            ' path.
            sDataSourceType = UCase(clsDataAccessFunctions.GetDataSourceType())

            If sDataSourceType = "ORACLE" Then

                oConnection = New OracleConnection()
                oCommand = New OracleCommand()
                ' The connection string and the procedure-name prefix DBA_STR both come from the
                ' DataSource configuration section read by ConfigurationSettings.GetConfig.
                oConnection.ConnectionString = ConfigurationSettings.GetConfig("DataSource")("ConnectionString")
                oCommand.CommandText = ConfigurationSettings.GetConfig("DataSource")("DBA_STR") & "DeleteProposal"
                oCommand.CommandType = CommandType.StoredProcedure

                ' Parameters are bound by name and must match the procedure's iProposalID and
                ' iMsgId.
                p_oParameter = oCommand.Parameters.Add("iProposalID", iProposalId)
                p_oParameter = oCommand.Parameters.Add("iMsgId", iMsgId)
                oCommand.Connection = oConnection
                oConnection.Open()
                ' The reader is requested but never read; the call is made only for the
                ' procedure's effects, and the connection is closed straight after.
                dataReader = oCommand.ExecuteReader()
                oConnection.Close()
                DeleteFiles = True
            Else
                ' Other data sources run the procedure as an EXEC statement built from the two
                ' integers, through GetValue on DataSource.
                sSQlstring = " EXEC DBO.DeleteProposal " & iProposalId & "," & iMsgId
                clsDataAccessFunctions.GetValue(sSQlstring, "DataSource", Nothing)
                DeleteFiles = True
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "DeleteFiles", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same two-path pattern as DeleteFiles, with a single iMsgId argument. Its error log entry is
    ''' recorded under the name DeleteFiles.
    ''' </summary>
    Public Function DeleteProcess(ByVal iMsgId As Integer) As Boolean
        Dim sSQlstring As String
        Dim sDataSourceType As String
        Dim dataReader As OracleDataReader
        Dim oCommand As OracleCommand
        Dim oConnection As OracleConnection
        Dim p_oParameter As OracleParameter

        Try
            sDataSourceType = UCase(clsDataAccessFunctions.GetDataSourceType())

            If sDataSourceType = "ORACLE" Then

                oConnection = New OracleConnection()
                oCommand = New OracleCommand()
                oConnection.ConnectionString = ConfigurationSettings.GetConfig("DataSource")("ConnectionString")
                oCommand.CommandText = ConfigurationSettings.GetConfig("DataSource")("DBA_STR") & "DeleteProcess"
                oCommand.CommandType = CommandType.StoredProcedure

                p_oParameter = oCommand.Parameters.Add("iMsgId", iMsgId)
                oCommand.Connection = oConnection
                oConnection.Open()
                dataReader = oCommand.ExecuteReader()
                ' As in DeleteFiles, success is reported once the connection is closed, and the
                ' reader is never read.
                oConnection.Close()
                DeleteProcess = True
            Else
                sSQlstring = " EXEC DBO.DeleteProcess " & iMsgId
                clsDataAccessFunctions.GetValue(sSQlstring, "DataSource", Nothing)
                DeleteProcess = True
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "DeleteFiles", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies proposal data from iProposalId to iNewProposalId through CopyProposalData, but only
    ''' for an ORACLE data source. Any other type does nothing and returns False.
    ''' </summary>
    Public Function CopyProposalDetails(ByVal iProposalId As Integer, ByVal iNewProposalId As Integer) As Boolean
        Dim sDataSourceType As String
        Dim dataReader As OracleDataReader
        Dim oCommand As OracleCommand
        Dim oConnection As OracleConnection
        Dim p_oParameter As OracleParameter

        Try
            sDataSourceType = UCase(clsDataAccessFunctions.GetDataSourceType())

            If sDataSourceType = "ORACLE" Then

                oConnection = New OracleConnection()
                oCommand = New OracleCommand()
                oConnection.ConnectionString = ConfigurationSettings.GetConfig("DataSource")("ConnectionString")
                oCommand.CommandText = ConfigurationSettings.GetConfig("DataSource")("DBA_STR") & "CopyProposalData"
                oCommand.CommandType = CommandType.StoredProcedure

                p_oParameter = oCommand.Parameters.Add("iProposalID", iProposalId)
                p_oParameter = oCommand.Parameters.Add("iNewProposalId", iNewProposalId)
                oCommand.Connection = oConnection
                oConnection.Open()
                dataReader = oCommand.ExecuteReader()
                oConnection.Close()
                CopyProposalDetails = True
            End If
        Catch ex As Exception
            ' Logged under the method name DeleteFiles, as in DeleteProcess.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "DeleteFiles", ex.Message)
        End Try
    End Function

End Class
