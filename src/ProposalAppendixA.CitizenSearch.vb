Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Partial Public Class ProposalAppendixA

    ''' <summary>
    ''' Returns one row per proposal and its own message (joined on BP.DOCID) for a citizen-facing
    ''' search. Each optional argument adds a filter only when it differs from its default: -1 for
    ''' the ids, a blank string for the text filters, and a from-date in 1900 for each date range.
    ''' With every default, it returns all joined rows sorted by ProposalId descending.
    ''' </summary>
    Public Shared Function GetFileForCitizenSeach(Optional ByVal piMsgTypId As Integer = -1, Optional ByVal piMsgSubTypId As Integer = -1, Optional ByVal psState As String = "", Optional ByVal psSortBy As String = "ProposalId", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal pdtStartFromDate As Date = #1/1/1900#, Optional ByVal pdtStartToDate As Date = #1/1/1900#, Optional psFileNo As String = "", Optional psTEMPNo As String = "", Optional psCTSNO As String = "", Optional psTikaNo As String = "", Optional psPlotNo As String = "", Optional psArchitectName As String = "", Optional psApplicantName As String = "", Optional msWardID As String = "", Optional msZoneId As String = "", Optional ByVal psHissaNo As String = "", Optional ByVal psArchitectId As String = "", Optional ByVal pdtInwardFromDate As Date = #1/1/1900#, Optional ByVal pdtInwardToDate As Date = #1/1/1900#) As DataTable
        Dim sSql As New StringBuilder(250)
        Try
            ' FileNo shows TempNo when BCPNO is a single space and BCPNO otherwise. The inner
            ' joins to Record$Location mean a proposal whose AREACODE or WardId has no location
            ' row is left out. Name repeats ArchitectTypeName under a second alias.
            sSql.Append("SELECT DISTINCT Msg.MsgId as MsgId,IsNULL(BP.ProposalID,0) as ProposalID,Msg.State as state,") _
                                    .Append("Msg.Subject as Subject, Msg.MsgCreateDt as CreateOn, Msg.StartDate as StartDate, BP.CaseTrack,RL.LocationName as WardName , RL1.LocationName as ZoneName,") _
                                    .Append("BP.BCPNO as bcpno, BP.TempNo as tempno,BP.ApplicantName as ApplicantName,BP.ArchitectTypeName as ArchitectTypeName,") _
                                    .Append("BP.ArchitectTypeName as Name , BP.CaseType as CaseType, IsNull(BP.ProposalType,0) as ProposalType, BP.RevNo as RevNo,") _
                                    .Append("BP.PlotNo as PlotNo, BP.FinalPlotNo as FinalPlotNo,BP.HissaNo as HissaNo, BP.CTSNo as CTSNo, BP.OwnerFName, ") _
                                    .Append("BP.TikaNo as TikaNo, BP.GutNo as GutNo, IsNull(BP.ReservationID,0) as ReservationID, ") _
                                    .Append("BP.ArchitectID as ArchitectID,BP.CurrentStageID as CurrentStageID, BP.InwardDate as ProposalInwardDate, BP.InwardDate as InwardDate ,") _
                                    .Append("CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo,Isnull(Msg.CATEGORYID,0) as CATEGORYID, GetProcessDetails(BP.ProposalID) As ProcessDetail ") _
                                    .Append(" FROM ELLANO_TemplateProposals BP   ") _
                                        .Append(" INNER JOIN Message Msg  ON Msg.MsgId = BP.DOCID   ") _
                                                .Append(" INNER JOIN Record$Location RL On RL.LocationID=BP.AREACODE ") _
                                                .Append(" INNER JOIN Record$Location RL1 On RL1.LocationID=BP.WardId ") _
                       .Append(" WHERE 1 = 1 ")

            ' The clauses are appended after "WHERE 1 = 1", so each optional filter can start with
            ' AND whatever filters came before it.
            If piMsgTypId <> -1 Then
                sSql.Append(" AND Msg.MsgTypId = ").Append(piMsgTypId)
            End If
            If piMsgSubTypId <> -1 Then
                sSql.Append(" AND Msg.MsgSubTypId = ").Append(piMsgSubTypId)
            End If
            ' psState and psArchitectId go into the SQL as given, inside IN (...), so the caller
            ' must pass ready list text such as "1,2,3".
            If psState <> "" Then sSql.Append(" AND Msg.State IN (").Append(psState).Append(") ")
            If Trim(psArchitectId) <> "" Then
                sSql.Append(" AND BP.ArchitectId IN (").Append(psArchitectId).Append(") ")
            End If
            'To change for search particular file selection
            If psFileNo.Trim <> "" Or psTEMPNo <> "" Then
                ' File and temp numbers match as substrings with LIKE '%...%', after trimming and
                ' doubling single quotes. When both are given, a row matching either one is
                ' returned. For example, "12" with "T5" gives BCPNO LIKE '%12%' OR TEMPNO LIKE
                ' '%T5%'.
                If psFileNo.Trim <> "" Then
                    If psTEMPNo.Trim <> "" Then
                        sSql.Append(" AND ( BP.BCPNO Like '%" + psFileNo.Trim.Replace("'", "''") + "%' OR " + " BP.TEMPNO Like '%" + psTEMPNo.Trim.Replace("'", "''") + "%' ) ")
                    Else
                        sSql.Append(" AND ( BP.BCPNO Like '%" + psFileNo.Trim.Replace("'", "''") + "%' ) ")
                    End If
                Else
                    If psTEMPNo.Trim <> "" Then
                        sSql.Append(" AND ( BP.TEMPNO  Like '%" + psTEMPNo.Trim.Replace("'", "''") + "%' ) ")
                    End If
                End If
            End If

            ' UPPER is applied to both the column and the pattern, so these substring matches
            ' ignore case. Quotes are doubled the same way as for the file number.
            If psCTSNO.Trim <> "" Then sSql.Append(" AND ( UPPER(BP.CTSNo) Like UPPER('%" + psCTSNO.Trim.Replace("'", "''") + "%') ) ")
            If psTikaNo.Trim <> "" Then sSql.Append(" AND ( UPPER(BP.TikaNo) Like UPPER('%" + psTikaNo.Trim.Replace("'", "''") + "%') ) ")
            If psHissaNo.Trim <> "" Then sSql.Append(" AND ( UPPER(BP.HissaNo) Like UPPER('%" + psHissaNo.Trim.Replace("'", "''") + "%') ) ")
            If psPlotNo.Trim <> "" Then sSql.Append(" AND ( UPPER(BP.PlotNo) Like UPPER('%" + psPlotNo.Trim.Replace("'", "''") + "%') ) ")
            If psArchitectName.Trim <> "" Then sSql.Append(" AND ( UPPER(BP.ArchitectTypeName) Like UPPER('%" + psArchitectName.Trim.Replace("'", "''") + "%') ) ")
            If psApplicantName.Trim <> "" Then sSql.Append(" AND ( UPPER(BP.ApplicantName) Like UPPER('%" + psApplicantName.Trim.Replace("'", "''") + "%') ) ")
            ' msWardID filters BP.AreaCode, the column whose location name is returned as
            ' WardName. msZoneId filters BP.WardId, which is returned as ZoneName. Both are raw
            ' comma lists placed inside IN.
            If Trim(msWardID) <> "" Then sSql.Append(" AND BP.AreaCode IN ( " + msWardID).Append(")")
            If Trim(msZoneId) <> "" Then sSql.Append(" AND BP.WardId IN ( " + msZoneId).Append(")")
            If Len(Trim(pdtStartFromDate)) = 0 Then
                pdtStartFromDate = CDate("01/01/1900")
            End If

            If Len(Trim(pdtStartToDate)) = 0 Then
                pdtStartToDate = Today
            End If

            ' A from-date in 1900, including the #1/1/1900# default, turns the creation-date
            ' filter off. A later year appends the clause that GetDateRangeFilteration builds for
            ' Msg.MsgCreateDt, with the to-date as passed.
            If pdtStartFromDate.Year > 1900 Then
                sSql.Append(GetDateRangeFilteration(pdtStartFromDate, pdtStartToDate, "Msg.MsgCreateDt", " AND ", " BETWEEN "))
            End If
            If Len(Trim(pdtInwardFromDate)) = 0 Then
                pdtInwardFromDate = CDate("01/01/1900")
            End If

            If Len(Trim(pdtInwardToDate)) = 0 Then
                pdtInwardToDate = Today
            End If

            ' The inward range works like the creation range, but it filters Msg.StartDate, not
            ' BP.InwardDate.
            If pdtInwardFromDate.Year > 1900 Then
                sSql.Append(GetDateRangeFilteration(pdtInwardFromDate, pdtInwardToDate, "Msg.StartDate", " AND ", " BETWEEN "))
            End If
            ' psSortBy is appended as column text, so it can name any output alias such as FileNo.
            ' Order is descending unless pbSortAscending is True, and ASC is never written out. A
            ' blank psSortBy leaves the rows unsorted.
            If psSortBy <> "" Then
                sSql.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    sSql.Append(" DESC ")
                End If
            End If
            ' GetData returns a DataSet, and only its first table is returned.
            GetFileForCitizenSeach = GetData(sSql.ToString()).Tables(0)

        Catch ex As Exception
            ' The error is logged and then rethrown, so callers still receive the exception.
            ErrorLog(Today, "Message", "B_ProjectDetails", "GetProposalForCitizenSeach", ex.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same filters, columns and sort rules as GetFileForCitizenSeach. The difference is that
    ''' messages are reached through BP_ProposalMessages, so a proposal linked to several messages
    ''' can give several rows, one per message. DISTINCT removes only rows that are identical in
    ''' every column.
    ''' </summary>
    Public Shared Function GetApplicationSeach(Optional ByVal piMsgTypId As Integer = -1, Optional ByVal piMsgSubTypId As Integer = -1, Optional ByVal psState As String = "", Optional ByVal psSortBy As String = "ProposalId", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal pdtStartFromDate As Date = #1/1/1900#, Optional ByVal pdtStartToDate As Date = #1/1/1900#, Optional psFileNo As String = "", Optional psTEMPNo As String = "", Optional psCTSNO As String = "", Optional psTikaNo As String = "", Optional psPlotNo As String = "", Optional psArchitectName As String = "", Optional psApplicantName As String = "", Optional msWardID As String = "", Optional msZoneId As String = "", Optional ByVal psHissaNo As String = "", Optional ByVal psArchitectId As String = "", Optional ByVal pdtInwardFromDate As Date = #1/1/1900#, Optional ByVal pdtInwardToDate As Date = #1/1/1900#) As DataTable
        Dim sSql As New StringBuilder(250)
        Try
            ' Here Message is joined on BPS.MessageId, not BP.DOCID. Msg columns and Msg filters
            ' therefore apply to every linked message, not just the proposal's own document.
            sSql.Append("SELECT DISTINCT Msg.MsgId as MsgId,IsNULL(BP.ProposalID,0) as ProposalID,Msg.State as state,") _
                                    .Append("Msg.Subject as Subject, Msg.MsgCreateDt as CreateOn, Msg.StartDate as StartDate, BP.CaseTrack,RL.LocationName as WardName , RL1.LocationName as ZoneName,") _
                                    .Append("BP.BCPNO as bcpno, BP.TempNo as tempno,BP.ApplicantName as ApplicantName,BP.ArchitectTypeName as ArchitectTypeName,") _
                                    .Append("BP.ArchitectTypeName as Name , BP.CaseType as CaseType, IsNull(BP.ProposalType,0) as ProposalType, BP.RevNo as RevNo,") _
                                    .Append("BP.PlotNo as PlotNo, BP.FinalPlotNo as FinalPlotNo,BP.HissaNo as HissaNo, BP.CTSNo as CTSNo, BP.OwnerFName, ") _
                                    .Append("BP.TikaNo as TikaNo, BP.GutNo as GutNo, IsNull(BP.ReservationID,0) as ReservationID, ") _
                                    .Append("BP.ArchitectID as ArchitectID,BP.CurrentStageID as CurrentStageID, BP.InwardDate as ProposalInwardDate, BP.InwardDate as InwardDate ,") _
                                    .Append("CASE BP.BCPNO  WHEN ' ' THEN BP.TempNo  ELSE BP.BCPNO END  AS FileNo,Isnull(Msg.CATEGORYID,0) as CATEGORYID, GetProcessDetails(BP.ProposalID) As ProcessDetail ") _
                                    .Append(" FROM ELLANO_TemplateProposals BP   ") _
                                        .Append(" INNER JOIN BP_ProposalMessages BPS  ON BPS.ProposalId = BP.ProposalId   ") _
                                            .Append(" INNER JOIN Message Msg  ON Msg.MsgId = BPS.MessageId   ") _
                                                .Append(" INNER JOIN Record$Location RL On RL.LocationID=BP.AREACODE ") _
                                                .Append(" INNER JOIN Record$Location RL1 On RL1.LocationID=BP.WardId ") _
                       .Append(" WHERE 1 = 1 ")

            ' Filter rules match GetFileForCitizenSeach: -1 skips the type filters, and blank text
            ' skips the list and LIKE filters.
            If piMsgTypId <> -1 Then
                sSql.Append(" AND Msg.MsgTypId = ").Append(piMsgTypId)
            End If
            If piMsgSubTypId <> -1 Then
                sSql.Append(" AND Msg.MsgSubTypId = ").Append(piMsgSubTypId)
            End If
            If psState <> "" Then sSql.Append(" AND Msg.State IN (").Append(psState).Append(") ")
            If Trim(psArchitectId) <> "" Then
                sSql.Append(" AND BP.ArchitectId IN (").Append(psArchitectId).Append(") ")
            End If

            'To change for search particular file selection
            If psFileNo.Trim <> "" Or psTEMPNo <> "" Then
                ' When both numbers are given they are ORed. When one is given it is matched alone
                ' as a substring.
                If psFileNo.Trim <> "" Then
                    If psTEMPNo.Trim <> "" Then
                        sSql.Append(" AND ( BP.BCPNO Like '%" + psFileNo.Trim.Replace("'", "''") + "%' OR " + " BP.TEMPNO Like '%" + psTEMPNo.Trim.Replace("'", "''") + "%' ) ")
                    Else
                        sSql.Append(" AND ( BP.BCPNO Like '%" + psFileNo.Trim.Replace("'", "''") + "%' ) ")
                    End If
                Else
                    If psTEMPNo.Trim <> "" Then
                        sSql.Append(" AND ( BP.TEMPNO  Like '%" + psTEMPNo.Trim.Replace("'", "''") + "%' ) ")
                    End If
                End If
            End If
            ' These are case-insensitive substring matches on the land record fields, with single
            ' quotes doubled.
            If psCTSNO.Trim <> "" Then sSql.Append(" AND ( UPPER(BP.CTSNo) Like UPPER('%" + psCTSNO.Trim.Replace("'", "''") + "%') ) ")
            If psTikaNo.Trim <> "" Then sSql.Append(" AND ( UPPER(BP.TikaNo) Like UPPER('%" + psTikaNo.Trim.Replace("'", "''") + "%') ) ")
            If psHissaNo.Trim <> "" Then sSql.Append(" AND ( UPPER(BP.HissaNo) Like UPPER('%" + psHissaNo.Trim.Replace("'", "''") + "%') ) ")
            If psPlotNo.Trim <> "" Then sSql.Append(" AND ( UPPER(BP.PlotNo) Like UPPER('%" + psPlotNo.Trim.Replace("'", "''") + "%') ) ")
            If psArchitectName.Trim <> "" Then sSql.Append(" AND ( UPPER(BP.ArchitectTypeName) Like UPPER('%" + psArchitectName.Trim.Replace("'", "''") + "%') ) ")
            If psApplicantName.Trim <> "" Then sSql.Append(" AND ( UPPER(BP.ApplicantName) Like UPPER('%" + psApplicantName.Trim.Replace("'", "''") + "%') ) ")
            ' The ward list filters AreaCode and the zone list filters WardId, both as raw IN
            ' lists.
            If Trim(msWardID) <> "" Then sSql.Append(" AND BP.AreaCode IN ( " + msWardID).Append(")")
            If Trim(msZoneId) <> "" Then sSql.Append(" AND BP.WardId IN ( " + msZoneId).Append(")")
            If Len(Trim(pdtStartFromDate)) = 0 Then
                pdtStartFromDate = CDate("01/01/1900")
            End If

            If Len(Trim(pdtStartToDate)) = 0 Then
                pdtStartToDate = Today
            End If

            ' Only a from-date after 1900 adds the Msg.MsgCreateDt range.
            If pdtStartFromDate.Year > 1900 Then
                sSql.Append(GetDateRangeFilteration(pdtStartFromDate, pdtStartToDate, "Msg.MsgCreateDt", " AND ", " BETWEEN "))
            End If
            If Len(Trim(pdtInwardFromDate)) = 0 Then
                pdtInwardFromDate = CDate("01/01/1900")
            End If

            If Len(Trim(pdtInwardToDate)) = 0 Then
                pdtInwardToDate = Today
            End If

            ' Only an inward from-date after 1900 adds the Msg.StartDate range.
            If pdtInwardFromDate.Year > 1900 Then
                sSql.Append(GetDateRangeFilteration(pdtInwardFromDate, pdtInwardToDate, "Msg.StartDate", " AND ", " BETWEEN "))
            End If


            ' The default sort is ProposalId descending.
            If psSortBy <> "" Then
                sSql.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    sSql.Append(" DESC ")
                End If
            End If
            ' The first table of the result is returned.
            GetApplicationSeach = GetData(sSql.ToString()).Tables(0)

        Catch ex As Exception
            ' The error is logged and rethrown.
            ErrorLog(Today, "Message", "B_ProjectDetails", "GetApplicationSeach", ex.Message)
            Throw
        End Try
    End Function
    'CR# 53788
    Public Function getProposalHistory(ByVal psFileNo As String, Optional ByVal iMsgTypId As Integer = -1, Optional ByVal iMsgSubTypId As Integer = -1, Optional ByVal iArchitectId As Integer = -1) As DataTable

        ' Returns a proposal, its parent, and every proposal sharing that parent, joined to each
        ' one's own message. When psFileNo is blank or unmatched, both ids stay 0 and the list is
        ' empty.
        Dim dtProposaldata As DataTable
        Dim iProposalId, iParentProposalID, i As Integer
        Dim sProposalIDs As String
        Dim sSql As String
        Try
            ' Without a file number no lookup happens. The final query then searches IN (0,0).
            If Trim(psFileNo) <> "" Then

                ' BCPNO must match exactly, with quotes doubled. Only the first matching row is
                ' used.
                sSql = "Select ProposalId, ParentProposalID From ELLANO_TemplateProposals Where BCPNO='" & psFileNo.Replace("'", "''") & "'"
                dtProposaldata = clsDataAccessFunctions.GetData(sSql, , , "TCDataSource").Tables(0)

                If dtProposaldata.Rows.Count > 0 Then
                    iProposalId = dtProposaldata.Rows(0)("ProposalId")
                    iParentProposalID = dtProposaldata.Rows(0)("ParentProposalID")


                    ' Collects every proposal sharing the parent, which includes the matched
                    ' proposal itself.
                    sSql = "Select ProposalID From ELLANO_TemplateProposals Where ParentProposalID=" & iParentProposalID
                    dtProposaldata = clsDataAccessFunctions.GetData(sSql, , , "TCDataSource").Tables(0)

                    If dtProposaldata.Rows.Count > 0 Then

                        ' Builds a comma list without a leading comma. For example, rows 12, 15
                        ' and 18 give "12,15,18".
                        For i = 0 To dtProposaldata.Rows.Count - 1
                            If i = 0 Then
                                sProposalIDs = dtProposaldata.Rows(i)("ProposalId")
                            Else
                                sProposalIDs = sProposalIDs & "," & dtProposaldata.Rows(i)("ProposalId")
                            End If
                        Next

                    End If

                End If

            End If


            ' FileNo here tests for an empty string, not a space. With siblings "12,15,18",
            ' proposal 15 and parent 10, the IN list is (12,15,18,15,10). Duplicates there do not
            ' repeat rows.
            sSql = "SELECT Prop.ProposalID , CASE Prop.BCPNO  WHEN '' THEN Prop.TempNo  ELSE Prop.BCPNO END  AS FileNo, PROP.BCPNO,PROP.CaseType, PROP.InwardDate as ProposalInwardDate," _
                  & " PROP.CaseTrack ,PROP.TempNo, Prop.RevNo ,Prop.PlotNo, isNull(PROP.ProposalID,0) as ProposalID,isNull(PROP.PlotArea,0) as PlotArea, isNull(Prop.ReservationID,0) as ReservationID," _
                  & " Prop.AutoDCRRunKey,isnull(Prop.ApplicantName, '') as ApplicantName, Prop.CaseSubType, Msg.MsgCreateDt, Msg.StartDate, Msg.LastModified, Msg.Resolved, Msg.MsgSrcId," _
                  & "Msg.MsgId,Msg.ThreadId, Msg.Subject,LastAccessed, Msg.State,Msg.MsgTypId, Msg.MsgSubTypId, Prop.ApplicantName as ApplicantName,Prop.ArchitectTypeName as ArchitectTypeName,Prop.OwnerFName,Prop.OwnerMName, Prop.OwnerLName, Prop.InwardDate, Prop.ApprovalDate , Prop.ArchitectId" _
                  & " From ELLANO_TemplateProposals Prop Inner Join Message Msg On Msg.MsgId=Prop.DocId" _
                  & " Where Prop.ProposalID IN (" & If(String.IsNullOrEmpty(sProposalIDs), "", sProposalIDs & ",") & iProposalId & "," & iParentProposalID & ")"


            ' The -1 defaults skip the type filters. Any other value, including 0, is applied.
            If iMsgTypId <> "-1" Then sSql += " And Msg.MsgTypId=" & iMsgTypId
            If iMsgSubTypId <> "-1" Then sSql += " And Msg.MsgSubTypId=" & iMsgSubTypId
            ' The architect filter applies only to positive ids, so both 0 and -1 skip it.
            If iArchitectId > 0 Then sSql += " And Prop.ArchitectId=" & iArchitectId


            ' Reads from the "TCDataSource" connection, as both lookups above do.
            getProposalHistory = clsDataAccessFunctions.GetData(sSql, , , "TCDataSource").Tables(0)


        Catch ex As Exception
            ' The error is logged and rethrown to the caller.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "getProposalHistory", "getProposalID", ex.Message)
            Throw
        Finally
            ' This runs on success and on failure alike.
            sSql = Nothing
        End Try

    End Function
End Class
