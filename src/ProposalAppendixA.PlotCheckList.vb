Imports System.Text
Imports RALNETEC.DataAccess
Imports CSMsgFLow

Partial Public Class ProposalAppendixA

#Region "Functions"


    ''' <summary>
    ''' Builds, but does not run, a COUNT of main-message rows for proposals. The proposals table is
    ''' comma-joined to the message joined with its document, flow, sender and flow-target rows.
    ''' Fixed class, subclass, type and subtype tests always apply. aiProcessOutwardApproved picks
    ''' one extra filter set: 1 and 2 also filter by CaseTrack, while 3 and 4 ignore psCaseTrack.
    ''' Any other value leaves only the base conditions. On an error the exception is logged and the
    ''' function returns Nothing.
    ''' </summary>
    Private Function GetSqlQuery(ByVal aiProcessOutwardApproved As Byte, ByVal psCaseTrack As String) As String
        Dim strSQL As New StringBuilder
        Try
            'Generating Query
            strSQL.Append("SELECT ").Append(" count(Msg.MsgId) ").Append(" FROM  ").Append(msTCDataBaseName + "." + clsDataAccessFunctions.DBUser + "ELLANO_TemplateProposals PROP, ").Append(msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message Msg  INNER JOIN " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId  ").Append(" LEFT OUTER JOIN  " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message_Flow MF ON Msg.MsgID = MF.MsgID ").Append(" LEFT OUTER JOIN  " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id  AND OrgP.ClsID = 5 ").Append(" LEFT OUTER JOIN  " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message_Flow_Target MT ON Msg.MsgID = MT.MsgID  ").Append(" AND MF.FlowId = MT.FlowId  ").Append(" WHERE ").Append(" PROP.DocID = msg.msgID ").Append(" AND MsgClsId = 6  ").Append(" AND MsgSubClsId = 1   ").Append(" AND Msg.MsgTypId = 3 ").Append(" AND Msg.MsgSubTypId = 0  ")

            ' Mode 1 keeps messages in state 1 or 2 whose flow target has ResponderActive '1' or
            ' '2' and whose proposal has the given CaseTrack. Quotes in psCaseTrack are doubled.
            If aiProcessOutwardApproved = 1 Then 'Inward

                strSQL.Append(" AND Msg.State IN (1,2)  ").Append(" AND MT.ResponderActive IN ('1', '2') ").Append(" AND PROP.CaseTrack = '").Append(Strings.Replace(psCaseTrack, "'", "''")).Append("' ").Append(" AND MT.TargetId = OrgPerson.ID ")
            End If

            ' Mode 2 keeps every state except 3, filters on the flow's source id and applies the
            ' same CaseTrack test.
            If aiProcessOutwardApproved = 2 Then 'Outward

                strSQL.Append(" AND Msg.State NOT IN (3)  ").Append(" AND MF.MsgFlowSrcId = OrgPerson.ID  ").Append(" AND PROP.CaseTrack = '").Append(Strings.Replace(psCaseTrack, "'", "''")).Append("' ")

            End If
            ' Modes 3 and 4 both keep only state 3. Mode 3 filters on the flow source id, and mode
            ' 4 on the target's ResponderActive.
            If aiProcessOutwardApproved = 3 Then  'Approved proposal
                strSQL.Append(" AND Msg.State IN (3)  ").Append(" AND MF.MsgFlowSrcId = OrgPerson.ID  ")
            End If
            If aiProcessOutwardApproved = 4 Then  'Approved proposal
                strSQL.Append("  AND Msg.State IN (3)   ").Append(" AND MT.ResponderActive IN ('1', '2')   ")
            End If

            Return strSQL.ToString()

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSqlQueryForStatus", ex.Message)
        Finally
            strSQL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns UpdateData's Boolean as the result. There is no Try block, so exceptions reach the
    ''' caller.
    ''' </summary>
    Public Function UpdateProposalActionID(ByVal pyProposalID As Int64, ByVal pyActionID As Int64) As Boolean
        Dim strSQL As String
        Dim blnStatus As Boolean

        strSQL = " Update ELLANO_TemplateProposals" & _
                     " set ActionID = " & pyActionID & _
                    " where ProposalID = " & pyProposalID

        blnStatus = UpdateData(strSQL, "TCDataSource", Nothing)
        UpdateProposalActionID = blnStatus
    End Function

    ''' <summary>
    ''' Inserts one checklist row of proposal id, checklist item and Checked value. Nothing checks
    ''' for an existing row for the same proposal and item; updatePlotCheckList changes an existing
    ''' row.
    ''' </summary>
    Public Function SavePlotCheckList(ByVal pyProposalID As Int64, ByVal ayEnum As PlotDetailsCheckList, ByVal abValue As Short)
        Dim strSQL As New StringBuilder
        Dim blnStatus As Boolean
        Try
            strSQL.Append(" Insert Into ELLANO_PlotCheckList (ProposalID,PlotCheckValue,Checked ) values ").Append("(").Append(pyProposalID).Append(",").Append(ayEnum).Append(",").Append(abValue).Append(")")

            ' The flag from BeginTrans is kept so CommitTrans and RollBackTrans receive the same
            ' value. If the failure happens before BeginTrans runs, the flag is still False when
            ' it reaches RollBackTrans.
            blnStatus = BeginTrans("DataSource")
            AddData(strSQL.ToString(), "ELLANO_PlotCheckList", "TCDataSource", Nothing)
            CommitTrans(blnStatus, "DataSource")

        Catch ex As Exception
            ' The error is logged and the transaction rolled back, but the exception is not
            ' rethrown, so the caller sees no failure.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "SavePlotCheckList", ex.Message)

            RollBackTrans(blnStatus, "DataSource")
        Finally
            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Changes Checked only on the row matching both the proposal and the checklist item. If no
    ''' such row exists, nothing is written and no row is created. Callers can read the item with
    ''' the two-argument GetPlotCheckList to choose between this and SavePlotCheckList.
    ''' </summary>
    Public Function updatePlotCheckList(ByVal pyProposalID As Int64, ByVal ayEnum As PlotDetailsCheckList, ByVal abValue As Short)
        Dim strSQL As New StringBuilder
        Dim blnStatus As Boolean
        Try
            strSQL.Append(" Update ELLANO_PlotCheckList set ").Append(" Checked  = ").Append(abValue).Append(" where ProposalID =  ").Append(pyProposalID).Append(" AND PlotCheckValue = ").Append(ayEnum)

            blnStatus = BeginTrans("DataSource")
            UpdateData(strSQL.ToString(), "TCDataSource", Nothing)
            CommitTrans(blnStatus, "DataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "updatePlotCheckList", ex.Message)

            RollBackTrans(blnStatus, "DataSource")
        Finally
            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns all checklist rows for one proposal as the first table of the result. On an error it
    ''' logs the exception and returns Nothing.
    ''' </summary>
    Public Function GetPlotCheckList(ByVal pyProposalID As Int64) As DataTable
        Dim strSQL As New System.Text.StringBuilder
        Dim oDS As DataSet

        Try
            strSQL.Append(" Select ProposalID,PlotCheckValue,Checked ").Append(" From ELLANO_PlotCheckList ").Append(" where ").Append(" ProposalID = ").Append(pyProposalID)

            oDS = GetData(strSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            GetPlotCheckList = oDS.Tables(0)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetPlotCheckList", ex.Message)

        Finally
            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the Checked value of one checklist item. This file does not set Option Strict On, so
    ''' GetValue's result is converted implicitly to Int16. If the query or conversion fails, the
    ''' error is logged and the function returns 0, the Int16 default.
    ''' </summary>
    Public Function GetPlotCheckList(ByVal pyProposalID As Int64, ByVal ayEnum As PlotDetailsCheckList) As Int16
        Dim strSQL As New System.Text.StringBuilder

        Try

            strSQL.Append(" Select Checked ").Append(" From ELLANO_PlotCheckList ").Append(" where ").Append(" ProposalID = ").Append(pyProposalID).Append(" AND PlotCheckValue = ").Append(ayEnum)

            GetPlotCheckList = GetValue(strSQL.ToString(), "TCDataSource", Nothing)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetPlotCheckList", ex.Message)

        Finally
            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the proposal for plMessageID into a fresh ProposalAppendixA through
    ''' getCALRERAProposalAppendixA. It then asks CSMsgFLow.VMsgDocument for the person's documents
    ''' in the given statuses, ordered by ProposalInwardDate. Only the first returned row is
    ''' examined. If there are no rows, or the first row is this proposal, the result is "".
    ''' Otherwise the result is a "BCP No:... Proposal Date : ..." text describing that other
    ''' proposal. On an error the function logs it and returns Nothing.
    ''' </summary>
    Public Function checkActiveProposalInWard(ByVal plMessageID As Long, ByVal plPersonID As Long, Optional ByVal psProposalStatus As String = "1", Optional ByVal pdFromDate As Date = #1/1/1900#) As String

        Try

            Dim bIsActiveProposal As Boolean = False
            Dim oObject As CSMsgFLow.VMsgDocument
            Dim oDS As DataTable
            Dim lstring As String

            Dim voProposal As New ProposalAppendixA
            voProposal.getCALRERAProposalAppendixA(2, plMessageID)

            If Not IsNothing(voProposal) Then

                Dim ProposalDate As Date = voProposal.ProposalDate
                ' The proposal date minus one day is passed directly after pdFromDate in the
                ' GetMessageDocument call. For example, a ProposalDate of 10 March is passed as 9
                ' March.
                ProposalDate = DateAdd(DateInterval.Day, -1, ProposalDate)

                Dim plTCMessageID As Long = voProposal.ProposalID
                oObject = New CSMsgFLow.VMsgDocument
                ' The arguments are positional, so their order must match GetMessageDocument's
                ' signature exactly. plPersonID is narrowed with CInt, which throws for values
                ' outside the Integer range; the Catch below handles that.
                oDS = oObject.GetMessageDocument(3, 0, -1, -1, -1, -1, CInt(plPersonID), psProposalStatus, "", "1,2", -1, -1, " ProposalInwardDate ", True, "", #1/1/1900#, #1/1/1900#, "", "", "", pdFromDate, ProposalDate, #1/1/1900#, #1/1/1900#, -1, -1, "", "ALL", "", "", "", "", -1, -1, "", "", "", "", "", "", "", "", #1/1/1900#, #1/1/1900#, #1/1/1900#, #1/1/1900#, #1/1/1900#, #1/1/1900#, "=", CSMsgFLow.Message.enMessageMode.None, "", "", "", "", "", "", #1/1/1900#, #1/1/1900#, "", 0)

                If Not IsNothing(oDS) Then
                    If oDS.Rows.Count > 0 Then
                        For iRowCount As Integer = 0 To oDS.Rows.Count - 1
                            ' The row's ProposalID is compared with the loaded proposal's
                            ' ProposalID, not with plMessageID.
                            If oDS.Rows(iRowCount).Item("ProposalID") = plTCMessageID Then
                                bIsActiveProposal = True
                                Exit For
                            Else
                                ' When BCPNO is blank after trimming, TEMPNO is shown instead,
                                ' still under the "BCP No:" label.
                                If oDS.Rows(iRowCount).Item("BCPNO").trim.length <> 0 Then
                                    lstring = "BCP No:" & oDS.Rows(iRowCount).Item("BCPNO") & " Proposal Date : " & oDS.Rows(iRowCount).Item("ProposalInwardDate")
                                Else
                                    lstring = "BCP No:" & oDS.Rows(iRowCount).Item("TEMPNO") & " Proposal Date : " & oDS.Rows(iRowCount).Item("ProposalInwardDate")
                                End If
                                ' Exiting here means a non-matching first row settles the answer
                                ' without looking at later rows.
                                Exit For
                            End If
                        Next
                    Else
                        ' An empty result counts as no conflicting proposal, so the function
                        ' returns "".
                        bIsActiveProposal = True
                    End If
                End If
            End If


            ' A match overrides any text built earlier, so the caller gets "" whenever the
            ' proposal is its own first row.
            If bIsActiveProposal = True Then
                lstring = ""
            End If

            checkActiveProposalInWard = lstring


        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "LORRETORProposal", "checkActiveProposalInWard", ex.Message)


        Finally

        End Try

    End Function

    ''' <summary>
    ''' This public function getProposalDtlsByBCPNo is used to get the list of proposals for the given BCP no.
    ''' </summary>
    ''' <param name="psBcpno">BCP no</param>
    ''' <param name="piCaseType">Case Type</param>
    ''' <param name="piRevno">Revision No</param>
    ''' <param name="piMsgType">Proposal Type</param>
    ''' <param name="psSortBy">Order By</param>
    ''' <param name="pbSortAscending">Sorting by Ascending</param>
    Public Function getProposalDtlsByBCPNo(ByVal psBcpno As String, Optional ByVal piCaseType As Int32 = -1, Optional ByVal piRevno As Int32 = -1, Optional ByVal psPropUniqueID As String = "", Optional ByVal piMsgType As Short = -1, Optional ByVal psSortBy As String = "Msg.MsgCreateDt", Optional ByVal pbSortAscending As Boolean = False, _
                                                 Optional ByVal piArchitectID As Int32 = -1) As System.Data.DataSet
        ' The same trimmed psBcpno is tested against BCPNO, TEMPNO and AutoDCRRunKey with LIKE,
        ' but no wildcard is added. It therefore matches exactly unless the caller includes % or _
        ' in the value. Numeric filters are skipped at -1, and piMsgType is tested against
        ' MsgSubTypId. On an error the function logs it and returns Nothing.
        Dim strSQL As New System.Text.StringBuilder

        Try
            strSQL.Append(" SELECT Prop.PropUniqueID, Msg.MsgId as MsgId, Msg.ThreadId as ThreadId, Prop.Title, PROP.InwardDate as ProposalInwardDate,Prop.ArchitectTypeName as ArchitectName, Prop.ArchitectID , ")
            ' Append returns the same StringBuilder, so assigning its result back to strSQL leaves
            ' the builder unchanged.
            strSQL = strSQL.Append(" PROP.CaseType,Prop.ApplicantName as ApplicantName,Prop.ProposalType, Prop.ProposedProject, PROP.ProposalID,Msg.State as state,ISNULL(DEID,0) AS DEID,PROP.BCPNO,PROP.TempNo, Prop.RevNo,Prop.AutoDCRRunKey,ISNULL(CURRENTSTAGEID,0) as CURRENTSTAGEID ")
            strSQL = strSQL.Append(" FROM " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message Msg  ")
            strSQL.Append(" INNER JOIN ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId  ").Append(" where ").Append(" ( PROP.BCPNO Like '" + psBcpno.Trim().Replace("'", "''") + "' OR  PROP.TEMPNO Like '" + psBcpno.Trim().Replace("'", "''") + "' OR  PROP.AutoDCRRunKey Like '" + psBcpno.Trim().Replace("'", "''") + "' ) ")
            If piCaseType > -1 Then
                strSQL = strSQL.Append(" AND Prop.CaseType = ").Append(piCaseType)
            End If
            If piRevno > -1 Then
                strSQL = strSQL.Append(" AND Prop.RevNo = ").Append(piRevno)
            End If
            If piMsgType <> -1 Then
                strSQL = strSQL.Append(" AND MsgSubTypId = ").Append(piMsgType)
            End If
            ' Trim and Len treat a blank unique id as unset. A non-blank id is formatted by
            ' GetQuote before it is compared.
            If Len(Trim(psPropUniqueID)) > 0 Then
                strSQL = strSQL.Append(" AND Prop.PropUniqueID = ").Append(GetQuote(psPropUniqueID, False))
            End If
            If piArchitectID > -1 Then
                strSQL = strSQL.Append(" AND Prop.ArchitectID = ").Append(piArchitectID)
            End If

            ' Ordering works as in getProposalMessages: the sort text is used verbatim, DESC is
            ' added unless ascending is asked for, and an empty sort falls back to newest first.
            If psSortBy <> "" Then
                strSQL = strSQL.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    strSQL = strSQL.Append(" DESC ")
                End If
            Else
                strSQL = strSQL.Append(" Order By  Msg.MsgCreateDt  DESC ")
            End If

            getProposalDtlsByBCPNo = GetData(strSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getProposalDtlsByBCPNo", ex.Message)

        Finally
            strSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' This public function getProposalDtlsByUniqueId is used to get the proposal for the given Unique id.
    ''' </summary>
    ''' <param name="psPropUniqueID">Proposal Unique Id</param>
    ''' <param name="piCaseType">Case Type</param>
    ''' <param name="piRevno">Revision No</param>
    ''' <param name="piMsgType">Proposal Type</param>
    ''' <param name="psSortBy">Order By</param>
    ''' <param name="pbSortAscending">Sorting by Ascending</param>
    Public Function getProposalDtlsByUniqueId(ByVal psPropUniqueID As String, Optional ByVal piCaseType As Int32 = -1, Optional ByVal piRevno As Int32 = -1, Optional ByVal piMsgType As Short = -1, Optional ByVal psSortBy As String = "Msg.MsgCreateDt", Optional ByVal pbSortAscending As Boolean = False, _
                                                 Optional ByVal piArchitectID As Int32 = -1) As System.Data.DataSet
        ' The INNER JOIN to BP_Proposal_Status drops proposals without a status row. If
        ' psPropUniqueID is blank, no unique-id test is added, so every proposal passing the other
        ' filters is returned. The "where 1=1" start lets every optional filter begin with AND.
        Dim strSQL As New System.Text.StringBuilder

        Try
            strSQL.Append(" SELECT Prop.PropUniqueID, DocReceiveDate, PROP.OwnerFName , PROP.ApprovalDate, Msg.MsgId as MsgId, Msg.ThreadId as ThreadId,PROP.InwardDate as ProposalInwardDate,Prop.ArchitectTypeName as ArchitectName, Prop.ArchitectID , ")
            strSQL = strSQL.Append(" PROP.CaseType,Prop.ApplicantName as ApplicantName, PROP.ProposalID,Msg.State as state,ISNULL(DEID,0) AS DEID,PROP.BCPNO,PROP.TempNo, Prop.RevNo,Prop.AutoDCRRunKey,ISNULL(CURRENTSTAGEID,0) as CURRENTSTAGEID ")
            strSQL = strSQL.Append(" FROM " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message Msg  ")
            strSQL = strSQL.Append(" INNER JOIN ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId  ")
            strSQL.Append(" INNER JOIN BP_Proposal_Status BPS ON BPS.ProposalId = PROP.ProposalId ").Append(" where 1=1 ")
            If piCaseType > -1 Then
                strSQL = strSQL.Append(" AND Prop.CaseType = ").Append(piCaseType)
            End If
            If piRevno > -1 Then
                strSQL = strSQL.Append(" AND Prop.RevNo = ").Append(piRevno)
            End If
            If piMsgType <> -1 Then
                strSQL = strSQL.Append(" AND MsgSubTypId = ").Append(piMsgType)
            End If
            If Len(Trim(psPropUniqueID)) > 0 Then
                strSQL = strSQL.Append(" AND Prop.PropUniqueID = ").Append(GetQuote(psPropUniqueID, False))
            End If
            If piArchitectID > -1 Then
                strSQL = strSQL.Append(" AND Prop.ArchitectID = ").Append(piArchitectID)
            End If

            If psSortBy <> "" Then
                strSQL = strSQL.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    strSQL = strSQL.Append(" DESC ")
                End If
            Else
                strSQL = strSQL.Append(" Order By  Msg.MsgCreateDt  DESC ")
            End If

            getProposalDtlsByUniqueId = GetData(strSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getProposalDtlsByUniqueId", ex.Message)

        Finally
            strSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' This public function getProposalbyBCPNo is used to get the proposal details for the given BCP no.
    ''' </summary>
    ''' <param name="psBcpno">BCP No</param>
    ''' <param name="piCaseType">Case Type</param>
    ''' <param name="piRevno">Revision No</param>
    ''' <param name="piMsgType">Proposal Type</param>
    ''' <param name="psSortBy">Order By</param>
    ''' <param name="pbSortAscending">Sorting by Ascending</param>
    Public Function getProposalbyBCPNo(ByVal psBcpno As String, Optional ByVal piCaseType As Int32 = -1, Optional ByVal piRevno As Int32 = -1, Optional ByVal psPropUniqueID As String = "", Optional ByVal piMsgType As Short = -1, Optional ByVal psSortBy As String = "Msg.MsgCreateDt", Optional ByVal pbSortAscending As Boolean = False, _
                                       Optional ByVal piArchitectID As Int32 = -1, Optional ByVal psProposalStatus As String = "") As System.Data.DataSet
        ' This search adds a trailing % to each of the three numbers, so it is a prefix match:
        ' "12" finds "123" but not "512". The INNER JOINs to Person and Designation drop proposals
        ' whose architect has no person row or no designation row. psProposalStatus is inserted
        ' raw as an IN list, for example "1,2".
        Dim strSQL As New System.Text.StringBuilder

        Try
            strSQL.Append(" SELECT Msg.MsgId as MsgId, Msg.ThreadId as ThreadId, Msg.MessageMode, PROP.InwardDate as ProposalInwardDate,Prop.ArchitectTypeName as ArchitectName, Prop.ArchitectID , ")
            strSQL = strSQL.Append(" Prop.ProposalStatus, DEId , DENAME, PROP.CaseType,Prop.ApplicantName as ApplicantName, PROP.ProposalID,Msg.State as state,PROP.BCPNO,PROP.TempNo, Prop.RevNo, ")
            strSQL = strSQL.Append(" Prop.AutoDCRRunKey,ISNULL(CURRENTSTAGEID,0) as CURRENTSTAGEID, PROP.OwnerFName, Isnull(D.DesignationName,'') as DesignationName ")
            strSQL = strSQL.Append(" FROM " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message Msg  ")
            strSQL.Append(" INNER JOIN ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId  ")
            strSQL.Append(" INNER JOIN Person P ON P.PersonId = Prop.ArchitectID  ")
            strSQL.Append(" INNER JOIN Designation D ON D.DesignationId = P.DesignId  ").Append(" where ").Append(" ( PROP.BCPNO Like '" + psBcpno.Trim().Replace("'", "''") + "%' OR  PROP.TEMPNO Like '" + psBcpno.Trim().Replace("'", "''") + "%' OR  PROP.AutoDCRRunKey Like '" + psBcpno.Trim().Replace("'", "''") + "%' ) ")
            If piCaseType > -1 Then
                strSQL = strSQL.Append(" AND Prop.CaseType = ").Append(piCaseType)
            End If
            If piRevno > -1 Then
                strSQL = strSQL.Append(" AND Prop.RevNo = ").Append(piRevno)
            End If
            If piMsgType <> -1 Then
                strSQL = strSQL.Append(" AND MsgSubTypId = ").Append(piMsgType)
            End If
            If Len(Trim(psPropUniqueID)) > 0 Then
                strSQL = strSQL.Append(" AND Prop.PropUniqueID = ").Append(GetQuote(psPropUniqueID, False))
            End If
            If piArchitectID > -1 Then
                strSQL = strSQL.Append(" AND Prop.ArchitectID = ").Append(piArchitectID)
            End If
            If Not Trim(psProposalStatus) = "" Then
                strSQL = strSQL.Append(" AND Prop.ProposalStatus IN (").Append(psProposalStatus).Append(")")
            End If
            If psSortBy <> "" Then
                strSQL = strSQL.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    strSQL = strSQL.Append(" DESC ")
                End If
            Else
                strSQL = strSQL.Append(" Order By  Msg.MsgCreateDt  DESC ")
            End If

            getProposalbyBCPNo = GetData(strSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetStatus", ex.Message)


        Finally
            strSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' This public function getFilebyBCPNo is used to get the LBFileNo for the given BCP no.
    ''' </summary>
    ''' <param name="psBcpno">BCP No</param>
    ''' <param name="piCaseType">Case Type</param>
    ''' <param name="piRevno">Revision No</param>
    ''' <param name="piMsgType">Proposal Type</param>
    ''' <param name="psSortBy">Order By</param>
    ''' <param name="pbSortAscending">Sorting by Ascending</param>
    Public Function getFilebyBCPNo(ByVal psBcpno As String, Optional ByVal piCaseType As Int32 = -1, Optional ByVal piRevno As Int32 = -1, Optional ByVal psPropUniqueID As String = "", Optional ByVal piMsgType As Short = -1, Optional ByVal psSortBy As String = "Msg.MsgCreateDt", Optional ByVal pbSortAscending As Boolean = False, _
                                       Optional ByVal piArchitectID As Int32 = -1) As System.Data.DataSet
        ' This lookup uses plain equality on BCPNO, TEMPNO or AutoDCRRunKey, so only exact values
        ' match. It returns fewer columns than getProposalbyBCPNo and has no person or designation
        ' join, so proposals lacking those rows are still found.
        Dim strSQL As New System.Text.StringBuilder

        Try
            strSQL.Append(" SELECT Msg.MsgId as MsgId, Msg.ThreadId as ThreadId,Msg.MessageMode, PROP.InwardDate as ProposalInwardDate,Prop.ArchitectTypeName as ArchitectName, Prop.ArchitectID , ")
            strSQL = strSQL.Append(" PROP.CaseType,Prop.ApplicantName as ApplicantName, PROP.ProposalID,Msg.State as state,PROP.BCPNO,PROP.TempNo, Prop.RevNo,Prop.AutoDCRRunKey,ISNULL(CURRENTSTAGEID,0) as CURRENTSTAGEID ")
            strSQL = strSQL.Append(" FROM " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message Msg  ")
            strSQL.Append(" INNER JOIN ELLANO_TemplateProposals PROP ON Msg.MsgID = PROP.DocId  ").Append(" where ").Append(" ( PROP.BCPNO= '" + psBcpno.Trim().Replace("'", "''") + "' OR  PROP.TEMPNO= '" + psBcpno.Trim().Replace("'", "''") + "' OR  PROP.AutoDCRRunKey= '" + psBcpno.Trim().Replace("'", "''") + "' ) ")

            If piCaseType > -1 Then
                strSQL = strSQL.Append(" AND Prop.CaseType = ").Append(piCaseType)
            End If
            If piRevno > -1 Then
                strSQL = strSQL.Append(" AND Prop.RevNo = ").Append(piRevno)
            End If
            If piMsgType <> -1 Then
                strSQL = strSQL.Append(" AND MsgSubTypId = ").Append(piMsgType)
            End If
            If Len(Trim(psPropUniqueID)) > 0 Then
                strSQL = strSQL.Append(" AND Prop.PropUniqueID = ").Append(GetQuote(psPropUniqueID, False))
            End If
            If piArchitectID > -1 Then
                strSQL = strSQL.Append(" AND Prop.ArchitectID = ").Append(piArchitectID)
            End If

            If psSortBy <> "" Then
                strSQL = strSQL.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    strSQL = strSQL.Append(" DESC ")
                End If
            Else
                strSQL = strSQL.Append(" Order By  Msg.MsgCreateDt  DESC ")
            End If

            getFilebyBCPNo = GetData(strSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetStatus", ex.Message)

        Finally
            strSQL = Nothing
        End Try

    End Function

#End Region

End Class
