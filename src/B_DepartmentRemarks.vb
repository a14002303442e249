Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

''' <summary>
''' Holds one row of B_DepartmentRemarks in private fields and moves it to and from the table with
''' SQL text built by concatenation. The instance methods load into or write from those fields,
''' while GetProposalListBDR is shared and returns a DataTable without touching any instance.
''' </summary>
Public Class B_DepartmentRemarks

#Region "Local variables"

    ''' <summary>
    ''' Row key: set by Save from AddData's return value and by Ini_DepartmentRemark, then used as
    ''' the WHERE key in Update, so one of those must run before Update.
    ''' </summary>
    Private miID As Integer
    ''' <summary>
    ''' Save returns this value on success, and GetRemarkById resets it to 0 when no row matches,
    ''' which is the only not-found signal that method gives.
    ''' </summary>
    Private miProposalID As Integer
    Private miDepartmentID As Integer
    Private mdtReceivedOn As Date
    Private mdtDispatchedOn As Date
    Private msRemark As String
    Private miStatus As Integer

    ''' <summary>
    ''' PostID, DeptName and AddressTo are stored in the same row as the remark; GetProposalListBDR
    ''' filters on the PostID column through its BDR join.
    ''' </summary>
    Private miPostID As Integer
    Private msDeptName As String
    Private msAddressTo As String

#End Region

#Region "Public Properties"


    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal pValue As Integer)
            miID = pValue
        End Set
    End Property

    Public Property ProposalId() As Integer
        Get
            Return miProposalID
        End Get
        Set(ByVal pValue As Integer)
            miProposalID = pValue
        End Set
    End Property
    Public Property DepartmentID() As Integer
        Get
            Return miDepartmentID
        End Get
        Set(ByVal pValue As Integer)
            miDepartmentID = pValue
        End Set
    End Property
    Public Property ReceivedOn() As Date
        Get
            Return mdtReceivedOn
        End Get
        Set(ByVal pValue As Date)
            mdtReceivedOn = pValue
        End Set
    End Property

    Public Property DispatchedOn() As Date
        Get
            Return mdtDispatchedOn
        End Get
        Set(ByVal pValue As Date)
            mdtDispatchedOn = pValue
        End Set
    End Property

    Public Property Remark() As String
        Get
            Return msRemark
        End Get
        Set(ByVal pValue As String)
            msRemark = pValue
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Return miStatus
        End Get
        Set(ByVal pValue As Integer)
            miStatus = pValue
        End Set
    End Property

    Public Property PostID() As Integer
        Get
            Return miPostID
        End Get
        Set(ByVal pValue As Integer)
            miPostID = pValue
        End Set
    End Property

    Public Property DeptName() As String
        Get
            Return msDeptName
        End Get
        Set(ByVal pValue As String)
            msDeptName = pValue
        End Set
    End Property

    Public Property AddressTo() As String
        Get
            Return msAddressTo
        End Get
        Set(ByVal pValue As String)
            msAddressTo = pValue
        End Set
    End Property

#End Region
#Region "Functions"

    ''' <summary>
    ''' Inserts every field except miID as a new row inside a transaction. lbTrans keeps what
    ''' BeginTrans returned and is handed back to CommitTrans or RollBackTrans, so the call that
    ''' closes the transaction matches the one that opened it. On success it returns the proposal
    ''' id; on any exception it logs, rolls back and returns -1.
    ''' </summary>
    Public Function Save()
        Dim lsSql As New StringBuilder
        Dim lbTrans As Boolean
        Try

            ' The column order here must match the value order built on the next statement, since
            ' the INSERT has no other pairing.
            lsSql.Append(" Insert Into B_DepartmentRemarks ").Append(" ( ProposalID,DepartmentID,ReceivedOn,DispatchedOn,Remark,Status,PostID,DeptName,AddressTo) ").Append(" Values (")

            ' Integers are concatenated as they are, while dates and strings go through GetQuote;
            ' DeptName and AddressTo are read through their properties, which return the same
            ' fields.
            lsSql.Append(miProposalID & "," & miDepartmentID & "," & GetQuote(mdtReceivedOn) & "," & GetQuote(mdtDispatchedOn) & ",").Append(GetQuote(msRemark) & "," & miStatus & "," & miPostID & "," & GetQuote(DeptName) & "," & GetQuote(AddressTo) & ")")

            lbTrans = BeginTrans()
            ' miID is overwritten with AddData's return value, so saving an instance that was
            ' loaded earlier replaces its loaded ID.
            miID = AddData(lsSql.ToString, "B_DepartmentRemark")
            CommitTrans(lbTrans)
            ' The result is the proposal id, not the new row's key; callers that need the key read
            ' ID after the call.
            Return miProposalID
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DepartmentRemarks", "Save", ex.Message)
            ' If BeginTrans itself threw, lbTrans is still False when it is passed here.
            RollBackTrans(lbTrans)
            Return -1
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads one row by key into this instance through Ini_DepartmentRemark. The parameter shadows
    ''' the field miID, so the field changes only when the ID property is set from the row. With no
    ''' match only miProposalID is reset to 0 and the other fields keep their earlier values. Errors
    ''' are logged and swallowed; the function has no Return, so it yields Nothing in every case.
    ''' </summary>
    Public Function GetRemarkById(ByVal miID As Integer)
        Dim lsSql As New StringBuilder
        Dim lds As DataSet
        Try
            lsSql.Append(" Select ID,ProposalID,DepartmentID,ReceivedOn,DispatchedOn,Remark,Status,PostID,DeptName,AddressTo  From B_DepartmentRemarks").Append(" Where ID = ").Append(miID)
            lds = GetData(lsSql.ToString)

            ' If several rows match, only the first is copied.
            If lds.Tables(0).Rows.Count <> 0 Then
                Ini_DepartmentRemark(lds.Tables(0).Rows(0))
            Else
                miProposalID = 0
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DepartmentRemarks", "GetDepartmentRemarkById", ex.Message)
        Finally
            If lds IsNot Nothing Then lds.Dispose()
            lds = Nothing
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies each listed column into the fields through the properties. Friend lets other classes
    ''' in the assembly fill an instance from a row they fetched themselves. Every column must exist
    ''' and hold a non-null value, because assigning DBNull to these Integer, Date and String
    ''' properties raises an exception.
    ''' </summary>
    Friend Sub Ini_DepartmentRemark(ByVal pyDataRow As System.Data.DataRow)
        ID = pyDataRow("ID")
        ProposalId = pyDataRow("ProposalID")
        DepartmentID = pyDataRow("DepartmentID")
        ReceivedOn = pyDataRow("ReceivedOn")
        DispatchedOn = pyDataRow("DispatchedOn")
        Remark = pyDataRow("Remark")
        Status = pyDataRow("Status")
        PostID = pyDataRow("PostID")
        DeptName = pyDataRow("DeptName")
        AddressTo = pyDataRow("AddressTo")
    End Sub

    ''' <summary>
    ''' Returns a proposal's remarks, optionally narrowed. miDepartmentID and msPostID are
    ''' comma-separated lists placed inside IN (...), so "3,7" gives DepartmentID IN (3,7). An empty
    ''' string skips the list filter and a miStatus of -1 skips the status filter. The parameters
    ''' shadow the fields of the same names, so instance state is neither read nor changed. On an
    ''' exception it logs and returns Nothing.
    ''' </summary>
    Public Function GetRemarksByProposalID(ByVal miProposalId As Integer, Optional ByVal miDepartmentID As String = "", Optional ByVal miStatus As Integer = -1, Optional ByVal msPostID As String = "") As DataSet
        Dim lsSql As New StringBuilder
        Dim lds As DataSet

        Try
            lsSql.Append(" Select  ID,ProposalID,DepartmentID,ReceivedOn,DispatchedOn,Remark,Status,PostID,DeptName,AddressTo From B_DepartmentRemarks ").Append(" Where ProposalID = ").Append(miProposalId)

            If miDepartmentID <> "" Then
                lsSql.Append(" AND DepartmentID IN (").Append(miDepartmentID).Append(") ")
            End If

            If miStatus <> -1 Then
                lsSql.Append(" and Status = ").Append(miStatus)
            End If

            If msPostID <> "" Then
                lsSql.Append(" AND PostID IN (").Append(msPostID).Append(") ")
            End If

            lds = GetData(lsSql.ToString)

            Return lds
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DepartmentRemarks", "GetRemarksByProposalID", ex.Message)
        Finally
            If lds IsNot Nothing Then lds.Dispose()
            lds = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists proposal messages joined with project details, scrutiny status, consultant and
    ''' department remarks, and returns the first table of the result. Each optional argument left
    ''' at its default (-1, empty string, None or 1/1/1900) adds no condition; any other value
    ''' appends an AND clause. Because B_DepartmentRemarks is left-joined on ProposalId, a proposal
    ''' with several remarks appears once per remark.
    ''' </summary>
    Public Shared Function GetProposalListBDR(Optional ByVal piMsgTypId As Int32 = -1, Optional ByVal piMsgSubTypId As Int32 = -1, Optional ByVal plSrcId As Int32 = -1, Optional ByVal plTargetId As Int32 = -1, Optional ByVal psTargetPostID As String = "", Optional ByVal psState As String = "", Optional ByVal psSubState As clsEnums.enProposalScrutiny = clsEnums.enProposalScrutiny.None, Optional ByVal psFinalState As String = "", Optional ByVal psResponderActive As String = "", Optional ByVal psSortBy As String = "ProposalId", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal pdtStartFromDate As DateTime = #1/1/1900#, Optional ByVal pdtStartToDate As DateTime = #1/1/1900#, Optional ByVal psFileNo As String = "", Optional ByVal psTEMPNo As String = "", Optional ByVal piMsgFlowSrcId As Int32 = -1, Optional ByVal pdtProposalFromDate As DateTime = #1/1/1900#, Optional ByVal pdtProposalToDate As DateTime = #1/1/1900#, Optional ByVal piMessageMode As Integer = -1, Optional ByVal psDepartmentRemarkStatus As String = "", Optional ByVal psPostId As Int32 = -1) As DataTable
        Dim lsSql As New StringBuilder(250)
        Try
            ' Two joins reach tables through GetDatabaseName and DBUser. The computed FileNo
            ' column falls back to TempNo when FileNo is an empty string, and the fixed WHERE
            ' keeps only rows with MsgClsId 6 and MsgSubClsId 1.
            lsSql.Append("SELECT Msg.MsgId,Msg.State,Msg.StartDate,MT.ResponderActive,MF.FlowId,OrgP.Name, MF.FlowStatus,BP.DocId").Append(",CASE BP.FileNo  WHEN '' THEN BP.TempNo  ELSE BP.FileNo END  AS FileNo,Msg.MsgCreateDt,MsgDocument.Remarks").Append(",Msg.StartDate, Msg.LastModified, Msg.Resolved, Msg.MsgSrcId,BP.CaseType, BP.OwnerName,BP.TempNo").Append(",BP.RevisionNo,isNull(BP.ProposalId,0) as ProposalId ,isnull(BP.OwnerAddress,'') as OwnerAddress").Append(", BP.OwnerPincode,BP.ProjectType,BP.ProposalDate,BPS.DwgSubStatus,BP.NoofSubmission, BP.ApprovedOn, ").Append(" BPS.DocReceiveDate,MT.SentDate,BP.CaseTrack as  CaseTrack,P.Name as ConsultantName ").Append(" FROM Message Msg  ").Append(" INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId  ").Append(" LEFT OUTER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID  ").Append(" LEFT OUTER JOIN OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id ").Append(" And Msg.MsgSrcClsId = OrgP.ClsId ").Append(" INNER JOIN " & GetDatabaseName() & "." & DBUser & "B_ProjectDetails BP ON Msg.MsgID = BP.DocId ").Append(" LEFT OUTER JOIN Message_Flow_Target MT ON Msg.MsgID = MT.MsgID ").Append(" AND MF.FlowId = MT.FlowId ").Append(" LEFT OUTER JOIN " & GetDatabaseName() & "." & DBUser & "BP_Proposal_Status BPS ON BPS.ProposalID = BP.ProposalId ").Append(" LEFT OUTER JOIN Record$Location RL On RL.LocationID= BP.CreatedOfficeId ").Append(" LEFT OUTER JOIN Person P ON P.PersonId = BP.ApplicantId").Append(" LEFT OUTER JOIN B_DepartmentRemarks  BDR on BDR.ProposalID =   BP.ProposalId").Append(" WHERE MsgClsId = 6 AND MsgSubClsId = 1 ")

            If piMessageMode <> -1 Then
                lsSql.Append(" AND Msg.MessageMode = ").Append(piMessageMode)
            End If
            If piMsgTypId <> -1 Then
                lsSql.Append(" AND Msg.MsgTypId = ").Append(piMsgTypId)
            End If

            If piMsgSubTypId <> -1 Then
                lsSql.Append(" AND Msg.MsgSubTypId = ").Append(piMsgSubTypId)
            End If

            If plSrcId <> -1 Then
                lsSql.Append(" AND Msg.MsgSrcId = ").Append(plSrcId)
            End If

            If psState <> "" Then
                lsSql.Append(" AND Msg.State IN (").Append(psState).Append(") ")
            End If
            ' Filters on BDR columns drop the proposals that have no remark row, since those rows
            ' carry NULL there and fail the comparison.
            If psDepartmentRemarkStatus <> "" Then
                lsSql.Append(" AND BDR.Status IN (").Append(psDepartmentRemarkStatus).Append(") ")
            End If
            If (psPostId <> -1) Then
                lsSql.Append(" AND BDR.PostID = ").Append(psPostId)
            End If

            If plTargetId <> -1 Then
                lsSql.Append(" AND MT.TargetId = ").Append(plTargetId)
            End If

            ' A non-blank file number or temp number adds a substring LIKE match, and when both
            ' are given they are ORed. For example, "12" and "T5" give FileNo LIKE '%12%' OR
            ' TEMPNO LIKE '%T5%'. Single quotes are doubled so the literal stays intact. psTEMPNo
            ' is not trimmed in the outer test, so a blank-only temp number passes it but adds no
            ' clause.
            If (psFileNo.Trim() <> "" Or psTEMPNo <> "") Then
                If psFileNo.Trim() <> "" Then
                    If psTEMPNo.Trim() <> "" Then
                        lsSql.Append(" AND ( BP.FileNo Like '%" & psFileNo.Trim().Replace("'", "''") & "%' OR " & " BP.TEMPNO Like '%" & psTEMPNo.Trim().Replace("'", "''") & "%' ) ")
                    Else
                        lsSql.Append(" AND ( BP.FileNo Like '%" & psFileNo.Trim().Replace("'", "''") & "%' ) ")
                    End If

                ElseIf psTEMPNo.Trim() <> "" Then
                    lsSql.Append(" AND ( BP.TEMPNO  Like '%" & psTEMPNo.Trim().Replace("'", "''") & "%' ) ")
                End If
            End If

            ' Only sub-states above None select a branch, and the chosen enum value is appended as
            ' that area's status filter. psFinalState is then matched against the same area's
            ' sub-status column. Only the Drawing branch passes it through GetQuoteForIn; the
            ' other branches insert it as written.
            If (psSubState > clsEnums.enProposalScrutiny.None) Then
                If (psSubState = clsEnums.enProposalScrutiny.Document) Then

                    lsSql.Append(" AND BPS.DocStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSql.Append(" AND BPS.DocSubStatus IN (").Append(psFinalState).Append(") ")
                    End If

                ElseIf (psSubState = clsEnums.enProposalScrutiny.Drawing) Then

                    lsSql.Append(" AND BPS.DwgStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSql.Append(" AND BPS.DwgSubStatus IN (").Append(GetQuoteForIn(psFinalState)).Append(") ")
                    End If

                ElseIf (psSubState = clsEnums.enProposalScrutiny.SiteVisit) Then

                    lsSql.Append(" AND BPS.SiteStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSql.Append(" AND BPS.SiteSubStatus IN (").Append(psFinalState).Append(") ")
                    End If

                ElseIf (psSubState = clsEnums.enProposalScrutiny.Payment) Then

                    lsSql.Append(" AND BPS.PaymentStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSql.Append(" AND BPS.PaymentSubStatus IN (").Append(psFinalState).Append(") ")
                    End If

                ElseIf (psSubState = clsEnums.enProposalScrutiny.Other) Then

                    lsSql.Append(" AND BPS.OtherStatus IN (").Append(psSubState).Append(") ")
                    If psFinalState <> "" Then
                        lsSql.Append(" AND BPS.OtherSubStatus IN (").Append(psFinalState).Append(") ")
                    End If

                End If

            End If

            ' The responder list goes through GetQuoteForIn before being placed inside IN (...).
            If psResponderActive <> "" Then
                lsSql.Append(" AND MT.ResponderActive IN (").Append(GetQuoteForIn(psResponderActive)).Append(") ")
            End If

            ' 1/1/1900 marks a date as unset. From-dates are formatted at 00:00:00.000 and
            ' to-dates at 23:59:59.000, so the whole last day falls inside the range.
            If pdtStartFromDate <> #1/1/1900# Then
                lsSql.Append(" AND Msg.StartDate >= ").Append(GetQuote(pdtStartFromDate.ToString("MM-dd-yyyy 00:00:00.000")))
            End If

            If pdtStartToDate <> #1/1/1900# Then
                lsSql.Append(" AND Msg.StartDate <= ").Append(GetQuote(pdtStartToDate.ToString("MM-dd-yyyy 23:59:59.000")))
            End If

            If pdtProposalFromDate <> #1/1/1900# Then
                lsSql.Append(" AND BP.ProposalDate >= ").Append(GetQuote(pdtProposalFromDate.ToString("MM-dd-yyyy 00:00:00.000")))
            End If

            If pdtProposalToDate <> #1/1/1900# Then
                lsSql.Append(" AND BP.ProposalDate <= ").Append(GetQuote(pdtProposalToDate.ToString("MM-dd-yyyy 23:59:59.000")))
            End If

            ' psTargetPostID is a comma-separated list inserted as given.
            If psTargetPostID.Trim() <> "" Then
                lsSql.Append(" AND MT.TARGETPOSTID IN (").Append(psTargetPostID).Append(" ) ")
            End If

            If piMsgFlowSrcId <> -1 Then
                lsSql.Append(" AND MF.MsgFlowSrcId = ").Append(piMsgFlowSrcId)
            End If
            ' psSortBy is placed directly after ORDER BY and defaults to ProposalId. The order is
            ' descending unless pbSortAscending is True, and an empty string leaves the order
            ' unspecified.
            If psSortBy <> "" Then
                lsSql.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    lsSql.Append(" DESC ")
                End If

            End If

            ' This GetData overload is given a named data source. On any exception the call is
            ' logged and the function returns Nothing.
            Return GetData(lsSql.ToString, "", Nothing, "DataSource").Tables(0)
        Catch ex As Exception
            ErrorLog(Today, "Message", "B_DepartmentRemark", "GetProposalListBDR", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes every field except ProposalID back to the row whose ID equals miID, so the instance
    ''' must have been loaded or saved first. No transaction is opened here. After logging it
    ''' rethrows with Throw ex, which restarts the exception's stack trace at this method.
    ''' </summary>
    Public Function Update()
        Dim lsSql As New StringBuilder
        Try
            lsSql.Append(" Update B_DepartmentRemarks set  ") _
                .Append(" DepartmentID = ").Append(DepartmentID).Append(",") _
                .Append(" ReceivedOn =").Append(GetQuote(ReceivedOn)).Append(",") _
                .Append(" DispatchedOn = ").Append(GetQuote(DispatchedOn)).Append(",") _
                .Append(" Remark =	 ").Append(GetQuote(Remark)).Append(",") _
                .Append(" Status =	 ").Append(Status).Append(",") _
                .Append(" DeptName =	 ").Append(GetQuote(DeptName)).Append(",") _
                .Append(" AddressTo =	 ").Append(GetQuote(AddressTo)).Append(",") _
                .Append(" PostID =	 ").Append(PostID)
            ' With miID never set, the WHERE clause targets ID 0.
            lsSql.Append(" where ID= ").Append(miID)
            UpdateData(lsSql.ToString)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DepartmentRemarks", "Update", ex.Message)
            Throw ex
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes every remark of the given proposal inside a transaction and neither reads nor
    ''' changes this instance's fields. On failure it logs, rolls back with the flag from BeginTrans
    ''' and rethrows with a bare Throw, which keeps the original stack trace.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miPoposalId As Int32)
        Dim lbTrans As Boolean
        Dim lsSql As String
        Try
            lbTrans = BeginTrans()
            lsSql = " Delete From B_DepartmentRemarks where ProposalID = " & miPoposalId
            DeleteData(lsSql.ToString)
            CommitTrans(lbTrans)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DepartmentRemarks", "DeleteByProposalID", ex.Message)
            RollBackTrans(lbTrans)
            Throw
        Finally
            lsSql = Nothing
        End Try
    End Function


#End Region


End Class
