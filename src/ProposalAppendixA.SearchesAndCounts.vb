Imports RALNETEC.DataAccess
Imports System.Globalization
Imports System.Text

Partial Public Class ProposalAppendixA

#Region "Developer Independence "

    ''' <summary>
    ''' Returns distinct proposal rows whose Message (joined on DocId) has a type and subtype in the
    ''' given lists. Each property filter is added only when it is non-blank, and the filters are
    ''' ANDed, so a row must match every value supplied. Blankness is tested on the trimmed value,
    ''' but the untrimmed value is what gets compared. For example, psPlotNo "12'A" becomes
    ''' BP.PlotNo='12''A'.
    ''' </summary>
    Public Function getProposalDetailByPropertyId(ByVal msMsgTypId As String, ByVal msMsgSubTypId As String, _
                        Optional ByVal psPlotNo As String = "", Optional ByVal psFinalPlotNo As String = "", Optional ByVal psHissaNo As String = "", _
                        Optional ByVal psCTSNo As String = "", Optional ByVal psTikaNo As String = "", Optional ByVal psGutNo As String = "", _
                        Optional ByVal piAreaCode As Integer = 0) As DataTable
        Dim lsSQL As String
        Try
            ' Both type lists are required. An empty msMsgTypId splits into one empty item, which
            ' ToSqlInList rejects, so the method logs the error and returns Nothing.
            lsSQL = " Select Distinct BP.ProposalID, BP.CaseType, BP.BCPNO, BP.InwardDate, BP.ArchitectTypeName, " & _
                    " BP.ApplicantName, ApplicantAddress, BP.ArchitectId, BP.ProposalStatus, BP.PlotNo, " & _
                    " BP.FinalPlotNo, BP.HissaNo, BP.CTSNo, BP.TikaNo, BP.GutNo " & _
                    " From ELLANO_TemplateProposals BP Inner Join Message Msg On Msg.MsgId=BP.DocId " & _
                    " Where  Msg.MsgTypId IN (" & ToSqlInList(msMsgTypId) & ") And Msg.MsgSubTypId IN (" & ToSqlInList(msMsgSubTypId) & ") "

            If Trim(psPlotNo) <> "" Then
                lsSQL = lsSQL & " And BP.PlotNo='" & Replace(psPlotNo, "'", "''") & "'"
            End If

            If Trim(psFinalPlotNo) <> "" Then
                lsSQL = lsSQL & " And BP.FinalPlotNo='" & Replace(psFinalPlotNo, "'", "''") & "'"
            End If

            If Trim(psHissaNo) <> "" Then
                lsSQL = lsSQL & " And BP.HissaNo='" & Replace(psHissaNo, "'", "''") & "'"
            End If

            If Trim(psCTSNo) <> "" Then
                lsSQL = lsSQL & " And BP.CTSNo='" & Replace(psCTSNo, "'", "''") & "'"
            End If

            ' An area code of zero or below means no area filter. A positive code is appended as a
            ' bare number, without quotes.
            If piAreaCode > 0 Then
                lsSQL = lsSQL & " And BP.AreaCode=" & piAreaCode
            End If

            If Trim(psTikaNo) <> "" Then
                lsSQL = lsSQL & " And BP.TikaNo='" & Replace(psTikaNo, "'", "''") & "'"
            End If

            If Trim(psGutNo) <> "" Then
                lsSQL = lsSQL & " And BP.GutNo='" & Replace(psGutNo, "'", "''") & "'"
            End If

            ' GetData's DataSet is reduced to its first table.
            Return (clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0))
        Catch ex As Exception
            ' This also catches the ArgumentException from ToSqlInList. The function then ends
            ' without a Return, so the caller gets Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getProposalDetailByPropertyId", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists every message linked through BP_ProposalMessages to proposals with the given BCPNO,
    ''' restricted to the listed subtypes. Two computed columns come from the NOC table that matches
    ''' the subtype: 3 is drainage, 9 is society, 7 is fire and 8 is water. For subtype 9 the NOC
    ''' column holds the society name instead of an outward number. Any other subtype yields '-'.
    ''' </summary>
    Public Function GetOldNOCList(ByVal msFileNo As String, ByVal msMsgSubTypId As String) As DataTable
        Dim lsSQL As String
        Try
            ' Each CASE branch is a scalar subquery, so each NOC table must hold at most one row
            ' per ProposalID. If it holds more, the database rejects the query and the method logs
            ' the error and returns Nothing.
            lsSQL = " Select TP.BCPNO ,TP.ProposalID,PM.MessageID ," & _
                    "Msg.MsgSubTypId,Msg.State,TP.BCPNO,TP.CaseType,TP.RevNo,TP.InwardDate, " & _
                    " (case when Msg.MsgSubTypId=3 then (Select  DNoc.OutwardNo from NT_DrainageNOC DNoc where DNoc.ProposalID=TP.ProposalID) " & _
                    " else (  case when Msg.MsgSubTypId=9 then  (Select  SNoc.NameOfSociety From NT_SocietyNOC " & _
                    "SNoc where SNoc.ProposalID=TP.ProposalID)  else  (case when Msg.MsgSubTypId=7 then " & _
                    " (select  FNoc.OutwardNo  from NT_FireNOC FNoc where FNoc.ProposalID=TP.ProposalID) " & _
                    " else   (case when Msg.MsgSubTypId=8 then  (Select  WNoc.OutwardNo   From NT_WaterNOC  WNoc " & _
                    "where WNoc.ProposalID=TP.ProposalID) " & _
                    " else '-' end) end)   end)  end) as NOC, " & _
                    " (case when Msg.MsgSubTypId=3 then (Select  dnoc.DrainageNOCDate " & _
                    " From NT_DrainageNOC DNoc where DNoc.ProposalID=TP.ProposalID) " & _
                    " else (  case when Msg.MsgSubTypId=9 then  (Select  SNoc.SocietyNOCDate " & _
                    " From NT_SocietyNOC SNoc where SNoc.ProposalID=TP.ProposalID) " & _
                    " else  (case when Msg.MsgSubTypId=7 then " & _
                    " (Select  FNoc.FireNOCDate   From NT_FireNOC FNoc where FNoc.ProposalID=TP.ProposalID) " & _
                    " else   (case when Msg.MsgSubTypId=8 then  (Select  WNoc.WaterNOCDate  " & _
                    "  From NT_WaterNOC  WNoc where WNoc.ProposalID=TP.ProposalID) " & _
                    " else '-' end) end)   end)  end) as NocDate " & _
                    " From ELLANO_TemplateProposals TP " & _
                    " Inner join BP_ProposalMessages PM on PM.ProposalId= TP.ProposalId " & _
                    " Inner join  Message Msg ON Msg.MsgId = PM.MessageID " & _
                    " Where  TP.BCPNO='" & Replace(msFileNo, "'", "''") & "' And Msg.MsgSubTypId IN (" & ToSqlInList(msMsgSubTypId) & ") "
            ' The order groups rows by proposal and then by message id, ascending.
            lsSQL = lsSQL & " Order By TP.ProposalID ,PM.MessageID "

            Return (clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0))
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "GetOldNOCList", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Substring search on either BCPNO or TempNo, so psFileNo "12" matches "BCP/120". The input is
    ''' not escaped for LIKE, so % and _ typed by the user still act as wildcards. An empty psFileNo
    ''' becomes '%%' and matches every non-null number.
    ''' </summary>
    Public Function GetProposalSearchList(ByVal psFileNo As String, Optional ByVal msMsgTypId As String = "", _
                                          Optional ByVal msMsgSubTypId As String = "") As DataTable
        Dim lsSQL As String
        Try
            ' FileNo falls back to TempNo when BCPNO equals a single space. Under SQL Server's
            ' trailing-space comparison an empty BCPNO matches too, while a NULL BCPNO goes to
            ' ELSE and gives NULL.
            lsSQL = " Select CASE BP.BCPNO " _
                & " WHEN ' ' THEN BP.TempNo " _
                & " ELSE BP.BCPNO END  AS FileNo," _
                & " BP.InwardDate, BP.ProposalId, CaseType," _
                & " OwnerFName, RevNo, DeveloperName " _
                & " From  ELLANO_TemplateProposals BP " _
                & " Where ( BP.BCPNO LIKE'%" & Replace(psFileNo, "'", "''") & "%' OR " _
                & " BP.TEMPNO LIKE'%" & Replace(psFileNo, "'", "''") & "%') "

            ' The result is assigned to the function name. If GetData throws, nothing is assigned
            ' and Nothing is returned.
            GetProposalSearchList = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "GetProposalSearchList", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the thread id of one proposal. A missing row or a NULL ThreadId both give 0. The id
    ''' arrives as a string, and any failure (parse, query or conversion) is logged and also yields
    ''' 0.
    ''' </summary>
    Public Function GetThreadIdByProposalId(ByVal piProposalId As String) As Integer
        Dim lsSQL As String
        Dim lods As DataSet
        Try
            ' Long.Parse with NumberStyles.Integer accepts surrounding whitespace and a sign, so "
            ' 42 " becomes ProposalId=42. Text such as "42a" throws FormatException before any SQL
            ' is built.
            lsSQL = " Select Isnull(ThreadId,0) as ThreadId " & _
                    " From ELLANO_TemplateProposals Where ProposalId=" & Long.Parse(piProposalId, NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
            lods = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)

            If lods.Tables(0).Rows.Count > 0 Then
                ' Only the first row is read. CInt throws OverflowException for a ThreadId above
                ' Integer range, and that exception is caught.
                Return CInt(lods.Tables(0).Rows(0).Item("ThreadId"))
            Else
                Return 0
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "GetThreadIdByProposalId", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Selects one of three count views by piProcessType: 1 is VW_ProposalCount keyed on
    ''' ArchitectId, 2 is VW_OfficerProposalCount keyed on TargetPostId, and any other value is
    ''' VW_PlanProposalCount. For type 2, piArchitectId is matched against TargetPostId. The result
    ''' has a single row of sums, and those sums are NULL when no view rows match.
    ''' </summary>
    Public Function GetPreApprovalProposalCount(ByVal piArchitectId As Integer, Optional ByVal piProcessType As Short = 1, _
        Optional ByVal MsgTypId As Integer = -1, Optional ByVal MsgSubTypId As Integer = -1) As DataTable
        Dim lsSQL As String
        Dim lods As DataSet
        Try
            If piProcessType = 1 Then
                lsSQL = " Select SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(ScrutinyDone) as ScrutinyDone, " & _
                        " SUM(DrawingVerified) as DrawingVerified From VW_ProposalCount Where ArchitectId=" & piArchitectId
            ElseIf piProcessType = 2 Then
                lsSQL = " Select SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(PlanApproved) as PlanApproved, " & _
                        " SUM(Approved) as Approved From VW_OfficerProposalCount Where TargetPostId=" & piArchitectId
                ' A value of -1, the default, means no filter. A value of 0 is a real filter
                ' because the test is >= 0. These two filters apply only to process type 2.
                If MsgTypId >= 0 Then
                    lsSQL = lsSQL & " AND MsgTypId=" & MsgTypId
                End If
                If MsgSubTypId >= 0 Then
                    lsSQL = lsSQL & " AND MsgSubTypId=" & MsgSubTypId
                End If

            Else
                lsSQL = " Select SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(PlanApproved) as PlanApproved, " & _
                        " SUM(Approved) as Approved From VW_PlanProposalCount Where ArchitectId=" & piArchitectId
            End If
            lods = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lods.Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "GetPreApprovalProposalCount", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PersonType "1" reads the architect plinth or occupancy views. "2", "3" or blank all read the
    ''' officer views. PersonType is trimmed first, so " 2 " acts as "2". Only the Plinth and
    ''' Occupation members of ProposalMsgTypeEnum select a view, and piPersonId is always matched
    ''' against TargetPostId.
    ''' </summary>
    Public Function GetPlinthOCCProposalCount(ByVal piPersonId As Integer, ByVal piProcessType As ProposalAppendixA.ProposalMsgTypeEnum, Optional ByVal PersonType As String = "") As DataTable
        Dim lsSQL As String
        Dim lods As DataSet
        Try
            If Trim(PersonType) <> "" Then
                If Trim(PersonType) = "1" Then
                    If piProcessType = ProposalAppendixA.ProposalMsgTypeEnum.Plinth Then
                        lsSQL = " Select SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(Approved) as Approved  " & _
                                " From VW_ArchitectPlinthCount Where TargetPostId=" & piPersonId
                    ElseIf piProcessType = ProposalAppendixA.ProposalMsgTypeEnum.Occupation Then
                        lsSQL = " Select SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(Approved) as Approved  " & _
                                " From VW_ArchitectOccupancyCount Where TargetPostId=" & piPersonId
                    End If
                ElseIf Trim(PersonType) = "2" Then
                    If piProcessType = ProposalAppendixA.ProposalMsgTypeEnum.Plinth Then
                        lsSQL = " Select SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(Approved) as Approved  " & _
                                " From VW_OfficerPlinthCount Where TargetPostId=" & piPersonId
                    ElseIf piProcessType = ProposalAppendixA.ProposalMsgTypeEnum.Occupation Then
                        lsSQL = " Select SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(Approved) as Approved  " & _
                                " From VW_OfficerOCCCount Where TargetPostId=" & piPersonId
                    End If
                ElseIf Trim(PersonType) = "3" Then
                    If piProcessType = ProposalAppendixA.ProposalMsgTypeEnum.Plinth Then
                        lsSQL = " Select SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(Approved) as Approved  " & _
                                " From VW_OfficerPlinthCount Where TargetPostId=" & piPersonId
                    ElseIf piProcessType = ProposalAppendixA.ProposalMsgTypeEnum.Occupation Then
                        lsSQL = " Select SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(Approved) as Approved  " & _
                                " From VW_OfficerOCCCount Where TargetPostId=" & piPersonId
                    End If
                End If
            Else
                If piProcessType = ProposalAppendixA.ProposalMsgTypeEnum.Plinth Then
                    lsSQL = " Select SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(Approved) as Approved  " & _
                            " From VW_OfficerPlinthCount Where TargetPostId=" & piPersonId
                ElseIf piProcessType = ProposalAppendixA.ProposalMsgTypeEnum.Occupation Then
                    lsSQL = " Select SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(Approved) as Approved  " & _
                            " From VW_OfficerOCCCount Where TargetPostId=" & piPersonId
                End If
            End If

            ' The chosen query returns one row of SUM columns (InProcess, Rejected, Approved), and
            ' they are NULL when nothing matches.
            lods = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lods.Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "GetPlinthOCCProposalCount", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns every message of the proposals whose BCPNO or TEMPNO equals the trimmed psFileNo,
    ''' with the document remarks attached. Because of the inner join to Message$Document, a message
    ''' without a document row is left out. A Nothing psFileNo throws on .Trim, which is logged, and
    ''' the method returns Nothing.
    ''' </summary>
    Public Function GetAllProcessByFileNo(ByVal psFileNo As String, Optional ByVal iProposalId As Integer = 0) As DataTable
        Dim lsSQL As String
        Dim lods As DataSet
        Try
            lsSQL = " Select" & _
                        " CASE BP.BCPNO " & _
                        " WHEN ' ' THEN BP.TempNo " & _
                        " ELSE BP.BCPNO END  AS FileNo, " & _
                        " BP.CaseType, ArchitectTypeName, Msg.MsgId, Msg.State, Msg.MsgCreateDt , Msg.LastModified,Msg.messagebody,Msg.CurrentDesignationID, " & _
                        " MsgTypId, MsgSubTypId, CategoryId, Msg.StatusDate as StatusDate, BP.ApplicantName as  ApplicantName," & _
                        " Doc.Remarks, BM.MessageId, Msg.StartDate " & _
                        " From ELLANO_TemplateProposals BP " & _
                        " Inner Join BP_ProposalMessages BM on BP.ProposalId=BM.ProposalId " & _
                        " Inner Join Message Msg On Msg.MsgId=BM.MessageId " & _
                        " Inner Join Message$Document Doc On Doc.DocId=Msg.MsgId "
            lsSQL = lsSQL & " Where (BP.BCPNO ='" & Replace(psFileNo.Trim, "'", "''") & "' OR " & _
                        " BP.TEMPNO ='" & Replace(psFileNo.Trim, "'", "''") & "') "

            ' A proposal id of zero or below keeps all proposals under that file number.
            If iProposalId > 0 Then
                lsSQL = lsSQL & " And BP.ProposalId=" & iProposalId
            End If

            ' Proposals come in ascending id order, and within each proposal the newest message
            ' comes first.
            lsSQL = lsSQL & " Order By BP.ProposalId, BM.MessageId DESC"

            lods = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)

            Return lods.Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "ProposalAppendixA", "GetAllProcessByFIleNo", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Exact match on BCPNO only; TempNo is not searched, unlike GetProposalSearchList. Results are
    ''' sorted by descending ProposalId, so row 0 is the highest id for that number.
    ''' </summary>
    Public Function ProposalSearchByNo(ByVal psFileNo As String, Optional ByVal msMsgTypId As String = "", _
                                          Optional ByVal msMsgSubTypId As String = "") As DataTable
        Dim lsSQL As String
        Try
            lsSQL = " Select CASE BP.BCPNO " _
                       & " WHEN ' ' THEN BP.TempNo " _
                       & " ELSE BP.BCPNO END  AS FileNo," _
                       & " BP.ProposalId From  ELLANO_TemplateProposals BP " _
                       & " Where BP.BCPNO ='" & Replace(psFileNo, "'", "''") & "' Order By ProposalId DESC "
            Return clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "ProposalSearchByNo", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the messages of one proposal with an exact type and subtype, oldest first by
    ''' MsgCreateDt. This is the reverse of the message order used by GetAllProcessByFileNo.
    ''' </summary>
    Public Function GetAllApplicationProcess(ByVal iProposalID As Integer, ByVal iType As Integer, ByVal iSubTypId As Integer, Optional ByVal sCategoryId As String = "") As DataTable
        Dim lsSQL As String
        Dim lods As DataSet
        Try
            lsSQL = " Select" _
                        & " CASE BP.BCPNO " _
                        & " WHEN ' ' THEN BP.TempNo " _
                        & " ELSE BP.BCPNO END  AS FileNo, BP.ProposalId, " _
                        & " BP.CaseType, ArchitectTypeName, Msg.MsgId, Msg.State, Msg.MsgCreateDt , Msg.LastModified, Msg.MESSAGEBODY,Msg.CURRENTDESIGNATIONID, " _
                        & " MsgTypId, MsgSubTypId, CategoryId, Msg.StatusDate as StatusDate, BP.ApplicantName as  ApplicantName," _
                        & " Doc.Remarks, Msg.Startdate " _
                        & " From ELLANO_TemplateProposals BP " _
                        & " Inner Join BP_ProposalMessages BM on BP.ProposalId=BM.ProposalId " _
                        & " Inner Join Message Msg On Msg.MsgId=BM.MessageId " _
                        & " Inner Join Message$Document Doc On Doc.DocId=Msg.MsgId "
            lsSQL = lsSQL & " Where BP.ProposalId =" & iProposalID & " And MsgTypId =" & iType & " And MsgSubTypId= " & iSubTypId
            ' Categories are optional. A list such as "1, 2,'A'" is rebuilt by ToSqlInList as
            ' "1,2,'A'", and an invalid token makes the method log the error and return Nothing.
            If Trim(sCategoryId) <> "" Then
                lsSQL = lsSQL & " And Msg.CategoryId IN (" & ToSqlInList(sCategoryId) & ")"
            End If
            lsSQL = lsSQL & " Order By Msg.MsgCreateDt ASC"
            lods = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lods.Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "ProposalAppendixA", "GetAllApplicationProcess", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns full proposal detail for one message type and subtype as a DataSet. The inner joins
    ''' to annexures A1 and A2 and to Person (on ArchitectId) drop any proposal that lacks one of
    ''' those rows.
    ''' </summary>
    Public Function getProposalListByType(ByVal piMsgTypeId As Integer, ByVal piMsgSubTypId As Integer, _
                                Optional ByVal pdtFromDate As DateTime = #1/1/1900#, _
                                Optional ByVal pdtToDate As DateTime = #1/1/1900#) As DataSet

        Dim lobjSBSQL As New StringBuilder
        Dim lodt As New DataSet
        Try
            lobjSBSQL.Append(" select ") _
                    .Append("  BP.ProposalID, DocID, Title, ") _
                    .Append(" CaseType, RevNo, TempNo, ") _
                    .Append(" BCPNo, ProposalType, ProposedProject, ") _
                    .Append(" InwardDate, AreaCode, isnull(Sector,'') as Sector, DEID, DEName, EEID, ") _
                    .Append(" EEName, PlotNo, FinalPlotNo, HissaNo, CTSNo,  ") _
                    .Append(" TikaNo, GutNo, ApplicantName, ApplicantAddress, ") _
                    .Append(" ArchitectType, ArchitectID, ArchitectTypeName, ") _
                    .Append(" PlotArea, ProposalStatus, ApprovalDate, ActionID, ") _
                    .Append(" CaseTrack, WardID, CaseDept, CaseSubType, ") _
                    .Append(" PahFName, PahMName, PahLName, PahAddress, PahPeth, OwnerPeth, ") _
                    .Append(" OwnerFName, OwnerMName, OwnerLName, OwnerAddrress, TotalFSI,PrintingFlag, ") _
                    .Append(" ReservationID, isnull(ParentProposalID,0) as ParentProposalID, AutoDCRRunKey, ") _
                    .Append(" PropUniqueID, CurrentStageID, ProposalOtherType , FolderName, PinCode1, PinCode2, ApprovedById,IsThisForSelfUse, DeveloperName, LicenseNo, ProposalRemarks, FastTrackNo, OfficeNm1, OfficeNm2, ") _
                    .Append(" P.Address as Address, P.Email as EmailId, P.Mobile as MobileNo, A1.PlotLat, A1.PlotLong, A1.ProposalBldgHeight, ") _
                    .Append(" A2.IsNocForHeight, A2.IsInAirPortZone, Msg.StartDate ") _
                    .Append(" From  ELLANO_TemplateProposals BP Inner Join Message Msg On Msg.MsgId=BP.DocId") _
                    .Append(" Inner Join BP_Proposal_AnnexureA1 A1 On A1.ProposalId=BP.ProposalId ") _
                    .Append(" Inner Join BP_Proposal_AnnexureA2 A2 On A2.ProposalId=BP.ProposalId ") _
                    .Append(" Inner Join Person P On P.PersonId=BP.ArchitectId ") _
                    .Append(" Where MsgTypId=").Append(piMsgTypeId).Append(" And MsgSubTypId=").Append(piMsgSubTypId)
            ' A from-date in year 1900 or earlier, including the default, skips the date filter
            ' whatever pdtToDate holds. Otherwise the range condition on Msg.StartDate comes from
            ' mdlFunctions.GetDateRangeFilteration.
            If pdtFromDate.Year > 1900 Then
                lobjSBSQL.Append(mdlFunctions.GetDateRangeFilteration(pdtFromDate, pdtToDate, "Msg.StartDate", " AND ", " BETWEEN "))
            End If
            getProposalListByType = clsDataAccessFunctions.GetData(lobjSBSQL.ToString, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "CALRERAFormTemplates", "CALRERAProposalAppendixA ", "getProposalListByType", ex.Message)
        Finally
            lobjSBSQL = Nothing
            lodt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sums the pendency buckets (total inward and pendency age bands) per designation, officer
    ''' name and post. Results are ordered by DesignId and then Name.
    ''' </summary>
    Public Function getOfficerPendencyList(Optional ByVal pdtFromDate As DateTime = #1/1/1900#, _
                                Optional ByVal pdtToDate As DateTime = #1/1/1900#) As DataSet


        Dim lobjSBSQL As New StringBuilder
        Dim lodt As New DataSet
        Try
            ' Three chained inner joins walk up Record$Location from the view's AreaCode. A row
            ' whose area lacks a parent and a grandparent location is therefore excluded from the
            ' sums.
            lobjSBSQL.Append(" Select  DesignId,Dsg.DesignationName, ") _
                     .Append("  Name,PostId, SUM(TotalInward) as TotalInward, " _
                    & " SUM(B15Days) as B15Days, SUM(B30Days) as B30Days , SUM(Above30Days) as Above30Days ") _
                    .Append(" From vw_OfficerWisePendencyForSMS OP Inner Join Designation Dsg On OP.DesignId=Dsg.DesignationID   ") _
                    .Append(" Inner Join Record$Location RL On RL.LocationID=OP.AreaCode  ") _
                    .Append(" Inner Join Record$Location RL1 On RL1.LocationID=RL.ParentLocationID  ") _
                    .Append(" Inner Join Record$Location RL2 On RL2.LocationID=RL1.ParentLocationID Where 1=1    ") _
                    .Append(" Group By DesignId, Name,PostId, DesignationName  ") _
                    .Append(" Order By DesignId, Name ")
            getOfficerPendencyList = clsDataAccessFunctions.GetData(lobjSBSQL.ToString, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "CALRERAFormTemplates", "CALRERAProposalAppendixA ", "getOfficerPendencyList", ex.Message)
        Finally
            lobjSBSQL = Nothing
            lodt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a single row of fast-track sums for one architect, with NULL columns when the
    ''' architect has no rows in the view.
    ''' </summary>
    Public Function GetFastTrackProposalCount(ByVal piArchitectId As Integer) As DataTable
        Dim lsSQL As String
        Dim lods As DataSet
        Try
            lsSQL = " Select SUM(InProcess) as InProcess, SUM(OnHold) as OnHold, SUM(PlanApproved) as PlanApproved, " & _
                    " SUM(Approved) as Approved From VW_FastTrackProposalCount Where ArchitectId=" & piArchitectId
            lods = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lods.Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "GetFastTrackProposalCount", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists the latest message of every project, optionally restricted to a list of office ids. A
    ''' blank list returns all offices.
    ''' </summary>
    Public Function GetAppProjectList(ByVal psOfficeIdId As String) As DataTable
        Dim lsSQL As String
        Dim lods As DataSet
        Try
            ' RANK() numbers each proposal's messages from the highest messageID down, and only
            ' rank 1 is kept, giving one message per proposal. Two rows with the same top
            ' messageID would both be kept. The left join keeps projects without a template
            ' proposal, with PD columns NULL. It also repeats a project once for each template
            ' proposal that shares its ProjectId.
            lsSQL = " Select BP.id,Prop.ProposalId as ProjectId, PD.ProposalId, BP.MessageId," & _
                    " temp.rankid, Msg.MessageNo," & _
                    " Prop.FileNo, Msg.MsgTypId, MsgSubTypId," & _
                    " Msg.StartDate,   " & _
                    " Msg.OfficeId, Msg.POfficeId, PD.ArchitectTypeName as ArchitectName, PD.CTSNo, PD.CaseType, PD.RevNo, Prop.Title" & _
                    " From BP_ProposalMessages BP " & _
                    " Inner Join Message Msg On Msg.MsgId=BP.MessageId " & _
                    " Inner Join B_ProjectDetails Prop On Prop.ProposalId=BP.ProposalId " & _
                    " Left Outer Join ELLANO_TemplateProposals PD On PD.ProjectId=Prop.ProposalId " & _
                    " Inner join ( SELECT ID,RANK() OVER (PARTITION BY ProposalId ORDER BY messageID desc)" & _
                    " rankid  FROM   BP_ProposalMessages ) temp on temp.id=BP.id and temp.rankid=1 "
            If Trim(psOfficeIdId) <> "" Then
                lsSQL = lsSQL & " Where Msg.OfficeId IN (" & ToSqlInList(psOfficeIdId) & ")"
            End If
            lods = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lods.Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "GetAppProjectList", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated list for an SQL IN clause. Each token must be either an integer
    ''' or a single-quoted value with no inner quote, and anything else throws ArgumentException.
    ''' Empty tokens, as in "1,,2" or a trailing comma, are rejected. A quoted value containing a
    ''' comma, such as "'a,b'", is split into two tokens that both fail. A Nothing list throws on
    ''' Split.
    ''' </summary>
    Private Shared Function ToSqlInList(ByVal psList As String) As String
        Dim lsItems() As String = psList.Split(","c)
        For liIndex As Integer = 0 To lsItems.Length - 1
            Dim lsValue As String = lsItems(liIndex).Trim()
            Dim llNumber As Long
            ' Integers are rewritten in invariant form, so "007" becomes "7" and "+5" becomes "5".
            ' A number beyond Long range fails TryParse and is rejected unless it is quoted.
            If Long.TryParse(lsValue, NumberStyles.Integer, CultureInfo.InvariantCulture, llNumber) Then
                lsItems(liIndex) = llNumber.ToString(CultureInfo.InvariantCulture)
            ElseIf lsValue.Length >= 2 AndAlso lsValue.StartsWith("'") AndAlso lsValue.EndsWith("'") _
                    AndAlso lsValue.Substring(1, lsValue.Length - 2).IndexOf("'"c) < 0 Then
                lsItems(liIndex) = lsValue
            Else
                Throw New ArgumentException("Invalid list value: " & lsValue, "psList")
            End If
        Next
        ' Tokens are joined without spaces. For example, " 3 , '9' " becomes "3,'9'".
        Return String.Join(",", lsItems)
    End Function

#End Region

End Class
