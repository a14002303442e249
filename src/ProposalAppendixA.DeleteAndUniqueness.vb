' Reads, deletes and numbers proposal and message records by building SQL text and passing it to
' clsDataAccessFunctions, mostly against the "TCDataSource" connection. Deleting a proposal first
' reads its DocID from ELLANO_TemplateProposals, removes the message rows keyed by that id, and
' then removes the proposal row, so the lookup has to come before the deletes.
' getDocumentSerialNoUMC reads a counter row from Proposal_Config, then inserts or increments it,
' and formats the next serial number from it. Most methods catch their own errors, log them
' through clsFunctions.ErrorLog and return the function's default value.
Imports System.Text
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess

Partial Public Class ProposalAppendixA

    ''' <summary>
    ''' Returns Message rows filtered by whichever ids are positive, so the default of -1, or 0,
    ''' leaves that filter out. Rows are sorted by psSortBy, which defaults to LastModified, newest
    ''' first. On any error the call is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetMessageDataByCreator_IMC( _
          Optional ByVal MsgSrcId As Integer = -1, _
          Optional ByVal psMsgId As Integer = -1, _
          Optional ByVal psMsgTypId As Integer = -1, _
          Optional ByVal psMsgSubTypId As Integer = -1, _
          Optional ByVal psResolved As Integer = -1, _
          Optional ByVal psSortBy As String = "LastModified", _
          Optional ByVal pbSortAscending As Boolean = False) As DataSet

        Dim lsSQL As New StringBuilder

        Try
            lsSQL.Append(" SELECT  MsgClsId, MsgSubClsId, MsgTypId, MsgSubTypId, MsgId, LastAccessed, LastModified,")
            lsSQL.Append(" ThreadId, Subject, State, AlarmSent, Rating, CategoryId,")
            lsSQL.Append(" MsgSrcClsId, MsgSrcId, PrevMsgId, MsgMedium, MsgPriority,")
            lsSQL.Append(" MsgCreateDt, Resolved, OriginatorActive, TotalTimeSpend, messagebody,")
            lsSQL.Append(" MsgSrcPostId, LastAttachOrder, CurrentDesignationID, StatusReason")
            ' "where 1=1" lets each optional filter below start with "And" whether or not an
            ' earlier filter was added.
            lsSQL.Append(" FROM Message Msg where 1=1 ")

            If (MsgSrcId > 0) Then
                lsSQL.Append(" And MsgSrcId=").Append(MsgSrcId)
            End If
            If (psMsgId > 0) Then
                lsSQL.Append(" And MsgId=").Append(psMsgId)
            End If
            If (psResolved > 0) Then
                lsSQL.Append(" And Resolved=").Append(psResolved)
            End If
            If psMsgTypId > 0 Then
                lsSQL.Append(" AND Msg.MsgTypId = ").Append(psMsgTypId)
            End If
            If psMsgSubTypId > 0 Then
                lsSQL.Append(" AND Msg.MsgSubTypId = ").Append(psMsgSubTypId)
            End If
            ' The sort text is used only if it has nothing but letters, digits, underscores, dots,
            ' commas and whitespace. Otherwise no Order By is added and no error is raised.
            If psSortBy <> "" AndAlso Regex.IsMatch(psSortBy, "^[A-Za-z0-9_.,\s]+$") Then
                lsSQL.Append(" Order By ").Append(psSortBy)
                ' pbSortAscending defaults to False, so the default call orders by LastModified
                ' DESC.
                If Not pbSortAscending Then
                    lsSQL.Append(" DESC ")
                Else
                    lsSQL.Append(" ASC ")
                End If
            End If
            Return clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)

        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getCALRERAProposalListWithCC", ex.Message)

        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes a proposal together with the message data of its document. The declaration has no
    ''' return type, so the function returns Nothing. Errors are logged and not rethrown.
    ''' </summary>
    Public Function DeleteProposals(ByVal iProposalID As Integer)
        Try
            Dim lsSQL, lsMsg As String
            Dim liDocId As Integer
            ' The DocID of the proposal is the MsgID, DOCID or STARTMSGID used by every message
            ' delete below, so it must be read before the proposal row is removed.
            lsSQL = "Select DocID from " & Me.msTCDataBaseName & "." _
                  & clsDataAccessFunctions.DBUser & "ELLANO_TemplateProposals Where ProposalID=" & iProposalID
            liDocId = clsDataAccessFunctions.GetValue(lsSQL, "TCDataSource", Nothing)
            ' The six deletes are joined with semicolons and sent as one batch. Flow targets,
            ' flows, attachments, documents and threads are removed before the Message row itself.
            lsMsg = "Delete From " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message_Flow_Target Where MsgID=" & liDocId & ";"
            lsMsg = lsMsg & "Delete From " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message_Flow Where MsgID=" & liDocId & ";"
            lsMsg = lsMsg & "Delete From " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message_Flow_Attachments Where MsgID=" & liDocId & ";"
            lsMsg = lsMsg & "Delete From " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message$Document Where DOCID=" & liDocId & ";"
            lsMsg = lsMsg & "Delete From " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message_Thread Where STARTMSGID=" & liDocId & ";"
            lsMsg = lsMsg & "Delete From " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message Where MsgID=" & liDocId & ";"
            clsDataAccessFunctions.DeleteData(lsMsg, "TCDataSource", Nothing)

            ' The proposal row is deleted in a separate call after the message batch. If this call
            ' fails, the message rows are already gone and the proposal row remains.
            lsMsg = "Delete from " & Me.msTCDataBaseName & "." & clsDataAccessFunctions.DBUser & "ELLANO_TemplateProposals Where ProposalID=" & iProposalID
            clsDataAccessFunctions.DeleteData(lsMsg, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "DeleteProposals", "Delete", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the next serial number for a category and location, and advances the stored counter
    ''' as a side effect. The result has the form counter/year/zone/ward, or
    ''' counter/fromYear-toYear/zone/ward when pbFinYearFormat is True.
    ''' </summary>
    Public Function getDocumentSerialNoUMC(ByVal piCategoryID As Long, Optional ByVal pyLocId As Long = 0, Optional ByVal psPrefix As String = "", Optional ByVal psOLDCaseBCP As String = "", Optional ByVal abCheckForOLDCase As Boolean = False, Optional ByVal plDepartmentID As Long = -1, _
                                              Optional ByVal pbFinYear As Boolean = True, Optional ByVal pbFinYearFormat As Boolean = False, Optional ByVal pZoneId As String = "", Optional ByVal pWardId As String = "") As String

        Dim liCurrentId As Long
        Dim strCurrentNewId As String
        Dim lsSQL As String
        Dim ldtData As DataTable
        Dim ldtFinToDate As Date
        Dim ldtFinFromDate As Date
        Dim lsPrefix As String
        Dim lyLocationID As Long
        Dim lsSeparater As String

        lsPrefix = psPrefix
        ' In an old-case check, only the first three characters of psOLDCaseBCP count. "IMC"
        ' returns an empty string at once. Any other value that matches a LocationShortName also
        ' returns an empty string. A value with no match carries on to normal numbering.
        If abCheckForOLDCase Then
            'Get location Id for the old case Caste for the IMC, UMC
            psOLDCaseBCP = psOLDCaseBCP.Trim
            psOLDCaseBCP = Mid(psOLDCaseBCP, 1, 3)


            If psOLDCaseBCP = "IMC" Then
                getDocumentSerialNoUMC = ""
                Exit Function
            Else
                lyLocationID = clsDataAccessFunctions.GetValue("select LocationID from Record$Location where LocationShortName ='" & Replace(psOLDCaseBCP, "'", "''") & "'", "DataSource", Nothing)
                'No longer old case.
                If lyLocationID <> 0 Then
                    getDocumentSerialNoUMC = ""
                    Exit Function
                End If
            End If
        End If

        ' Selects the config row for this category and location whose FromDate to ToDate range
        ' contains today. The DeptID filter is added only when a department is given.
        lsSQL = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID
        Dim strDBType As String = UCase(clsDataAccessFunctions.GetDataSourceType)
        ' Oracle compares against sysdate. Other sources convert today's date, formatted as
        ' MM/dd/yyyy, to datetime.
        If strDBType = "ORACLE" Then
            lsSQL = lsSQL & " AND (sysdate) between FromDate and ToDate "
        Else
            lsSQL = lsSQL & " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
        End If
        If plDepartmentID <> -1 Then
            lsSQL = lsSQL & " AND DeptID = " & plDepartmentID
        End If
        lsSQL = lsSQL & " AND LocId = " & pyLocId
        ldtData = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

        ' The financial year holding today runs from 1 April Y to 31 March Y+1. Otherwise, for this
        ' year Y, the range runs from 1 January Y to 31 December Y+1. These dates are used only
        ' when a new config row is inserted.
        If pbFinYear Then
            ldtFinFromDate = New DateTime(Year(Now) - IIf(Month(Now) < 4, 1, 0), 4, 1)
            ldtFinToDate = New DateTime(Year(Now) + 1 - IIf(Month(Now) < 4, 1, 0), 3, 31)
        Else
            ldtFinFromDate = CDate("01/01/" & CStr(Year(Now)))
            ldtFinToDate = New DateTime(Year(Now) + 1, 12, 31)
        End If


        Try
            ' With no config row in range, numbering starts at 1 and a new row is inserted using
            ' the computed date range. When no department was given, -1 is stored as its DeptID.
            If ldtData.Rows.Count = 0 Then
                liCurrentId = 1
                lsSQL = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & clsFunctions.GetQuote(psPrefix, False) & ", " & liCurrentId & "," & pyLocId & "," & piCategoryID & "," & clsFunctions.GetQuote(ldtFinFromDate, False) & "," & clsFunctions.GetQuote(ldtFinToDate, False) & "," & plDepartmentID & ")"
                clsDataAccessFunctions.AddData(lsSQL, "Proposal_Config", "TCDataSource", Nothing)
            Else
                ' Column positions follow the SELECT order: CurrentIncount, Prefix, FromDate,
                ' ToDate. Only the first row returned is used. Its stored dates replace the
                ' computed ones, so the year in the result comes from the row.
                liCurrentId = ldtData.Rows(0).Item(0) + 1
                If Len(psPrefix.Trim) = 0 Then
                    lsPrefix = (ldtData.Rows(0).Item(1))
                End If
                ldtFinFromDate = ldtData.Rows(0).Item(2)
                ldtFinToDate = ldtData.Rows(0).Item(3)
                ' This update filters DeptID as the select above does, skipping it when
                ' plDepartmentID is -1.
                lsSQL = "UPDATE Proposal_Config" & " SET " & "CurrentIncount = " & liCurrentId _
                      & " WHERE LocId = " & pyLocId _
                      & " AND Type = " & piCategoryID
                If plDepartmentID <> -1 Then lsSQL = lsSQL & " AND DeptID = " & plDepartmentID
                Dim strDBType1 As String = UCase(clsDataAccessFunctions.GetDataSourceType)
                If strDBType1 = "ORACLE" Then
                    lsSQL = lsSQL & " AND (sysdate) between FromDate and ToDate "
                Else
                    lsSQL = lsSQL & " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End If
                ' The increment is a separate UPDATE written back from the value read earlier, not
                ' an in-database increment.
                clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
            End If

            ' When a location is given, the prefix is replaced by that location's short name
            ' followed by a slash.
            If pyLocId <> 0 Then
                lsSQL = " select LocationShortName from Record$location where locationid = " & pyLocId

                lsPrefix = CStr(clsDataAccessFunctions.GetValue(lsSQL, "DataSource", Nothing))
                lsPrefix = lsPrefix & "/"
            End If

            lsSeparater = ""

            ' The test is against 1, not -1, so the default of -1 also triggers the department
            ' short-name lookup for the separator.
            If plDepartmentID <> 1 Then
                lsSQL = " select DeptShortName from Department where DeptID = " & plDepartmentID
                lsSeparater = CStr(clsDataAccessFunctions.GetValue(lsSQL, "DataSource", Nothing))
                lsSeparater = lsSeparater & "/"
            End If

            ' Counters of up to four digits are padded with zeros by adding 10000 and keeping the
            ' last four characters. For example, 7 becomes 10007 and then "0007". A counter of
            ' 12345 is used as "12345".
            If CDbl(Trim(Len(CStr(liCurrentId)))) <= 4 Then
                liCurrentId = 10000 + liCurrentId
                strCurrentNewId = Right(liCurrentId, 4)
            Else
                strCurrentNewId = liCurrentId
            End If

            If plDepartmentID <> 1 And piCategoryID = 3 Then
                lsPrefix = lsPrefix & lsSeparater
            End If
            If pbFinYearFormat Then
                ' For counter 7 with a row running from year Y to year Y+1, the result is
                ' "0007/Y-(Y+1)/" followed by pZoneId, "/" and pWardId. Empty zone and ward values
                ' leave the trailing slashes in place.
                getDocumentSerialNoUMC = strCurrentNewId & "/" & Right(CStr(Year(ldtFinFromDate)), 4) & "-" & Right(CStr(Year(ldtFinToDate)), 4) & "/" & pZoneId & "/" & pWardId
            Else

                getDocumentSerialNoUMC = strCurrentNewId & "/" & Right(CStr(Year(ldtFinFromDate)), 4) & "/" & pZoneId & "/" & pWardId
            End If

        Catch objException As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORProposal", "GetNextId", objException.Message)
        Finally
            ldtData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up a proposal whose OwnerPeth matches StrValue, ignoring case. If one matches, it
    ''' returns that row's TempNo and ArchitectTypeName joined by "#$#". If none matches, it returns
    ''' an empty string.
    ''' </summary>
    Public Function CheckForUniqueFormNo(ByVal StrValue As String, ByVal BlnMendatort As Boolean) As String
        Try
            Dim atring As New StringBuilder
            Dim lds As New DataSet
            Dim lsTempNo As String
            ' When BlnMendatort is True the query runs even for a blank value. When it is False, a
            ' blank or whitespace-only value returns "" without querying.
            If BlnMendatort = True Then
                atring.Append("select OwnerPeth,TempNo,ArchitectTypeName from ELLANO_TemplateProposals where upper(OwnerPeth) = ").Append(clsFunctions.GetQuote(UCase(StrValue), False))
                lds = clsDataAccessFunctions.GetData(atring.ToString, "", Nothing, "TCDataSource", Nothing)
                If lds.Tables(0).Rows.Count <= 0 Then
                    lsTempNo = ""
                Else
                    ' Only the first matching row is reported, even if several proposals share the
                    ' value.
                    lsTempNo = lds.Tables(0).Rows(0).Item("TempNo") & "#$#" & lds.Tables(0).Rows(0).Item("ArchitectTypeName")
                End If
            Else
                If Len(Trim(StrValue)) > 0 Then
                    atring.Append("select OwnerPeth,TempNo,ArchitectTypeName from ELLANO_TemplateProposals where upper(OwnerPeth) = ").Append(clsFunctions.GetQuote(UCase(StrValue), False))
                    lds = clsDataAccessFunctions.GetData(atring.ToString, "", Nothing, "TCDataSource", Nothing)
                    If lds.Tables(0).Rows.Count <= 0 Then
                        lsTempNo = ""
                    Else
                        lsTempNo = lds.Tables(0).Rows(0).Item("TempNo") & "#$#" & lds.Tables(0).Rows(0).Item("ArchitectTypeName")
                    End If
                Else
                    lsTempNo = ""
                End If
            End If
            Return lsTempNo
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs the same DocID lookup and the same ordered deletions as DeleteProposals, and logs
    ''' errors under the same names.
    ''' </summary>
    Public Function DropProposals(ByVal iProposalID As Integer, ByVal menstatus As clsEnums.enProposalStatus)
        Try
            Dim lsSQL, lsMsg As String
            Dim liDocId As Integer
            lsSQL = "Select DocID from " & Me.msTCDataBaseName & "." _
                  & clsDataAccessFunctions.DBUser & "ELLANO_TemplateProposals Where ProposalID=" & iProposalID
            liDocId = clsDataAccessFunctions.GetValue(lsSQL, "TCDataSource", Nothing)
            lsMsg = "Delete From " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message_Flow_Target Where MsgID=" & liDocId & ";"
            lsMsg = lsMsg & "Delete From " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message_Flow Where MsgID=" & liDocId & ";"
            lsMsg = lsMsg & "Delete From " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message_Flow_Attachments Where MsgID=" & liDocId & ";"
            lsMsg = lsMsg & "Delete From " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message$Document Where DOCID=" & liDocId & ";"
            lsMsg = lsMsg & "Delete From " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message_Thread Where STARTMSGID=" & liDocId & ";"
            lsMsg = lsMsg & "Delete From " & Me.msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message Where MsgID=" & liDocId & ";"
            clsDataAccessFunctions.DeleteData(lsMsg, "TCDataSource", Nothing)

            lsMsg = "Delete from " & Me.msTCDataBaseName & "." & clsDataAccessFunctions.DBUser & "ELLANO_TemplateProposals Where ProposalID=" & iProposalID
            clsDataAccessFunctions.DeleteData(lsMsg, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS", "DeleteProposals", "Delete", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The inner join means a proposal without a BP_Proposal_Annexurea2 row yields an empty table.
    ''' On error the failure is logged and Nothing is returned.
    ''' </summary>
    Public Function getProposalDetail(ByVal piProposalId As Integer) As DataTable
        Dim lsSQL As String
        Try
            lsSQL = "Select BP.*, A2.Checklist1 From ELLANO_TemplateProposals BP Inner Join BP_Proposal_Annexurea2 A2 On BP.ProposalId=A2.Proposalid  Where BP.ProposalId=" & piProposalId
            Return clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS.FormTemplates", "getProposalDetail", "getProposalID", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the ProposalId of the first AnnexureA2 row matching both objection values, or 0 when
    ''' no row matches. After a logged error it also returns 0, the Integer default.
    ''' </summary>
    Public Function getProposalID(ByVal piManualObjection1 As Integer, ByVal piManualObjection2 As Integer) As Integer
        Dim lsSQL As String
        Try
            lsSQL = "Select ProposalId from BP_Proposal_AnnexureA2 Where ManualObjection1=" & piManualObjection1 & " And ManualObjection2=" & piManualObjection2
            Dim ldsData As DataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Dim liProposalId As Integer
            If ldsData.Tables(0).Rows.Count > 0 Then
                liProposalId = ldsData.Tables(0).Rows(0).Item("ProposalId")
            Else
                liProposalId = 0
            End If
            Return liProposalId
        Catch ex As Exception
            clsFunctions.ErrorLog(System.DateTime.Today, "RALNETEC.BPAMS.FormTemplates", "getProposalId", "getProposalId", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

End Class
