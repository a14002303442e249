' Stores and reads discretion records for a proposal. Each record is a row in
' BPTMC_DescretionDetails keyed by proposal, designation, rule and person, and a Y/N approval per
' proposal and rule is kept in BPTMC_Discr_RuleStatus. Callers set the properties first, then call
' CreateDiscretionDetails, CreateDiscretionStatus or UpdateDiscretionDetails. Each of those builds
' SQL text from the fields and runs it in its own transaction on TCDataSource. The Get methods
' take optional filters, where zero or empty means no filter.
Imports RALNETEC.DataAccess

Public Class CALRERADiscretionDetails
    ''' <summary>
    ''' These backing fields are what the write methods read, since those methods take no values for
    ''' them as arguments, so set them before calling.
    ''' </summary>
    Dim mlProposalID As Long
    Dim mlDesignationID As Long
    Dim mlRuleID As Long
    Dim mlPersonID As Long
    Dim mdtCreatedOn, mdtLastModified As Date
    Dim msDiscretionRemarks As String
    ''' <summary>
    ''' Held only in memory here. CreateDiscretionStatus turns it into Y or N for the status table,
    ''' and CreateDiscretionDetails does not write it.
    ''' </summary>
    Dim mbApprovalStatus As Boolean

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal value As Long)
            mlProposalID = value
        End Set
    End Property

    Public Property DesignationID() As Long
        Get
            Return mlDesignationID
        End Get
        Set(ByVal value As Long)
            mlDesignationID = value
        End Set
    End Property

    Public Property RuleID() As Long
        Get
            Return mlRuleID
        End Get
        Set(ByVal value As Long)
            mlRuleID = value
        End Set
    End Property

    Public Property PersonID() As Long
        Get
            Return mlPersonID
        End Get
        Set(ByVal value As Long)
            mlPersonID = value
        End Set
    End Property
    Public Property CreatedOn() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal value As Date)
            mdtCreatedOn = value
        End Set
    End Property

    Public Property LastModified() As Date
        Get
            Return mdtLastModified
        End Get
        Set(ByVal value As Date)
            mdtLastModified = value
        End Set
    End Property

    Public Property DiscretionRemarks() As String
        Get
            Return msDiscretionRemarks
        End Get
        Set(ByVal value As String)
            msDiscretionRemarks = value
        End Set
    End Property

    Public Property ApprovalStatus() As Boolean
        Get
            Return mbApprovalStatus
        End Get
        Set(ByVal value As Boolean)
            mbApprovalStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Inserts one details row from the current fields. It returns mlProposalID after commit, or 0
    ''' after rollback when any step throws, so a ProposalID of 0 looks the same as a failure. The
    ''' Boolean from BeginTrans is passed back unchanged to CommitTrans or RollBackTrans.
    ''' </summary>
    Public Function CreateDiscretionDetails()
        Dim lbStatusOfTrans As Boolean
        Dim lsSQL As String
        Try
            lbStatusOfTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")

            lsSQL = " Insert Into BPTMC_DescretionDetails(ProposalID, DesignationID, RuleID, PersonID, CreatedOn, " & vbCrLf & _
                    " LastModified, DiscretionRemarks "
            lsSQL = lsSQL & ")" & vbCrLf & _
            "VALUES(" & mlProposalID & "," & mlDesignationID & "," & mlRuleID & "," & _
                    mlPersonID & "," & clsFunctions.GetQuote(mdtCreatedOn) & "," & _
                    clsFunctions.GetQuote(mdtLastModified) & "," & clsFunctions.GetQuote(msDiscretionRemarks)
            lsSQL = lsSQL & ")" & vbCrLf

            clsDataAccessFunctions.AddData(lsSQL, "BPTMC_DescretionDetails", "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbStatusOfTrans, "TCDataSource")

            Return mlProposalID
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbStatusOfTrans, "TCDataSource")
            Return 0
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Writes the approval code for the current ProposalID and RuleID. A lookup chooses UPDATE when
    ''' a row exists and INSERT otherwise, so repeated calls for the same pair update that row
    ''' rather than adding another. It returns ProposalID on success and 0 after rollback.
    ''' </summary>
    Public Function CreateDiscretionStatus()
        Dim lbStatusOfTrans As Boolean
        Dim lsSQL, lsStatus As String
        Dim dtStatus As DataTable
        Try
            ' These are the same codes that GetDiscretionStatus reads back.
            If mbApprovalStatus = True Then lsStatus = "Y"
            If mbApprovalStatus = False Then lsStatus = "N"

            lbStatusOfTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")

            lsSQL = "Select  ProposalID from BPTMC_Discr_RuleStatus where ProposalID = " & mlProposalID & " and RuleID = " & mlRuleID
            dtStatus = clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource").Tables(0)
            If dtStatus.Rows.Count > 0 Then
                lsSQL = " update  BPTMC_Discr_RuleStatus set ApprovalStatus = " & clsFunctions.GetQuote(lsStatus) & ""
                lsSQL = lsSQL & " where ProposalID = " & mlProposalID & " and RuleID = " & mlRuleID
            Else
                lsSQL = " Insert Into BPTMC_Discr_RuleStatus(ProposalID, RuleID, ApprovalStatus "
                lsSQL = lsSQL & ")" & vbCrLf & _
                         "VALUES( " & mlProposalID & "," & mlRuleID & ", " & clsFunctions.GetQuote(lsStatus)
                lsSQL = lsSQL & ")" & vbCrLf
            End If

            clsDataAccessFunctions.AddData(lsSQL, "BPTMC_Discr_RuleStatus", "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbStatusOfTrans, "TCDataSource")

            Return mlProposalID
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbStatusOfTrans, "TCDataSource")
            Return 0
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns details rows that match every non-zero argument, and with all defaults it returns
    ''' every row. WHERE 1 = 1 lets each filter be appended with AND. On an exception the empty
    ''' Catch leaves the result Nothing.
    ''' </summary>
    Public Function GetDiscretionDetails(Optional ByVal plProposalID As Long = 0, Optional ByVal plDesignationID As Long = 0, Optional ByVal plRuleID As Long = 0, Optional ByVal plPersonID As Long = 0) As DataSet
        Try
            Dim lsSQL As String

            lsSQL = " SELECT ProposalID, DesignationID, RuleID, PersonID, CreatedOn, " & vbCrLf & _
                    " LastModified, DiscretionRemarks "
            lsSQL = lsSQL & " From BPTMC_DescretionDetails WHERE 1 = 1 "

            If plProposalID <> 0 Then lsSQL = lsSQL & " AND ProposalId = " & plProposalID
            If plDesignationID <> 0 Then lsSQL = lsSQL & " AND  DesignationID = " & plDesignationID
            If plRuleID <> 0 Then lsSQL = lsSQL & " AND  RuleID = " & plRuleID
            If plPersonID <> 0 Then lsSQL = lsSQL & " AND  PersonID = " & plPersonID

            Return clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource")

        Catch ex As Exception
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored approval code, trimmed and upper-cased. When no row matches or the query
    ''' throws, it returns N, so a missing status reads the same as a refusal. With both arguments
    ''' zero the query is unfiltered and the first returned row decides.
    ''' </summary>
    Public Function GetDiscretionStatus(Optional ByVal plProposalID As Long = 0, Optional ByVal plRuleID As Long = 0) As String
        Dim lsSQL As String
        Dim dtStatus As DataTable
        Dim lsStatus As String
        Try

            lsSQL = " select ApprovalStatus from BPTMC_Discr_RuleStatus where 1=1 "

            If plProposalID <> 0 Then lsSQL = lsSQL & " AND ProposalID = " & plProposalID
            If plRuleID <> 0 Then lsSQL = lsSQL & " AND RuleID = " & plRuleID
            dtStatus = clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource").Tables(0)
            If dtStatus.Rows.Count > 0 Then
                lsStatus = CType(dtStatus.Rows(0).Item("ApprovalStatus"), String)
                Return UCase(lsStatus.Trim)
            Else
                Return "N"
            End If

        Catch ex As Exception
            Return "N"
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds a condition without the WHERE keyword. Flag 1 expects the proposal ID at index 0 and
    ''' the rule ID at index 1, read late-bound and converted to Long. Any other flag leaves lsKey
    ''' unset and returns Nothing.
    ''' </summary>
    Private Function GetDiscretionDetailsSQLCondition(ByVal plFlag As Long, ByVal pvFlagValue As Object) As String
        Dim lsKey As String

        Select Case plFlag

            Case 1
                lsKey = " ProposalID  = " & CType(pvFlagValue(0), Long) & " AND RuleID = " & CType(pvFlagValue(1), Long)

        End Select

        Return lsKey
    End Function

    ''' <summary>
    ''' Rewrites PersonID, LastModified and DiscretionRemarks from the fields on rows chosen by the
    ''' three arguments, not by the ID fields, and leaves CreatedOn as stored. Errors roll back and
    ''' are swallowed, and the function returns Nothing either way.
    ''' </summary>
    Public Function UpdateDiscretionDetails(ByVal plProposalID As Long, ByVal plRuleID As Long, ByVal plDesignationID As Long)
        Dim lbStatusOfTrans As Boolean
        Dim lsSQL As String

        Try
            lbStatusOfTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")

            lsSQL = "UPDATE BPTMC_DescretionDetails SET "

            lsSQL = lsSQL & " PersonID = " & mlPersonID & " , " & vbCrLf & _
                    " LastModified = " & clsFunctions.GetQuote(mdtLastModified) & " , " & vbCrLf & _
                    " DiscretionRemarks = " & clsFunctions.GetQuote(msDiscretionRemarks)

            lsSQL = lsSQL & " WHERE ProposalID = " & plProposalID & " AND RuleID = " & plRuleID & " AND DesignationID = " & plDesignationID

            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbStatusOfTrans, "TCDataSource")

        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbStatusOfTrans, "TCDataSource")

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Lists rules ordered by RuleID. psType is compared case-insensitively with ALL to skip the
    ''' type filter. Any other value is matched exactly, with embedded quotes doubled, so a'b
    ''' becomes a''b.
    ''' </summary>
    Public Function GetDiscretionMaster(Optional ByVal plRuleID As Long = 0, Optional ByVal psType As String = "ALL") As DataSet
        Try
            Dim lsSQL As String = ""

            lsSQL = "SELECT   RuleID,  RuleDescription , Type   "
            lsSQL = lsSQL & " FROM BPTMC_DiscretionMaster  WHERE  1=1 "

            If plRuleID <> 0 Then lsSQL = lsSQL & " AND RuleID = " & plRuleID
            If UCase(psType) <> "ALL" Then lsSQL = lsSQL & " AND Type  = '" & Replace(psType, "'", "''") & "' "

            lsSQL = lsSQL & " order by RuleID  ASC "

            Return clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource")
        Catch ex As Exception
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Lists proposals having at least one details row with non-empty remarks, and DISTINCT removes
    ''' the repeats the join gives when a proposal has several such rows. The message type lists go
    ''' raw into IN clauses, so they are validated first. An invalid list throws ArgumentException,
    ''' which the Catch logs, leaving the result Nothing.
    ''' </summary>
    Public Function GetProposalDiscretion(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psBCONO As String = "", Optional ByVal msMsgTypId As String = "", Optional ByVal msMsgSubTypId As String = "") As DataSet
        Try
            Dim lsSQL As String

            lsSQL = " Select Distinct BP.ProposalID, BP.CaseType, BP.BCPNO, BP.InwardDate, BP.ArchitectTypeName,  BP.ApplicantName, ApplicantAddress, BP.ArchitectId, BP.ProposalStatus " & _
                    " From ELLANO_TemplateProposals BP" & _
                    " Inner Join Message Msg On Msg.MsgId=BP.DocId " & _
                    " Inner Join BPTMC_DescretionDetails DD On DD.ProposalId=BP.ProposalId " & _
                   " Where DD.DiscretionRemarks <>'' "

            If Not Trim(msMsgTypId) = "" Then
                If Not IsSQLValueList(msMsgTypId) Then Throw New ArgumentException("Invalid message type list.", "msMsgTypId")
                lsSQL = lsSQL & " And Msg.MsgTypId IN (" & msMsgTypId & ")"
            End If

            If Not Trim(msMsgSubTypId) = "" Then
                If Not IsSQLValueList(msMsgSubTypId) Then Throw New ArgumentException("Invalid message sub type list.", "msMsgSubTypId")
                lsSQL = lsSQL & " And Msg.MsgSubTypId IN (" & msMsgSubTypId & ")"
            End If

            If Not Trim(psBCONO) = "" Then lsSQL = lsSQL & " And BP.BCPNO ='" & Replace(psBCONO, "'", "''") & "'"

            lsSQL = lsSQL & GetDateRangeFilteration(pdtFromDate, pdtToDate, "BP.InwardDate", " AND ", " BETWEEN ")

            lsSQL = lsSQL & " Order By BP.ProposalId "

            Return clsDataAccessFunctions.GetData(lsSQL, , , "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERADiscretionDetails", "GetProposalDiscretion", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Accepts a comma-separated list whose items are either single-quoted strings, with '' for a
    ''' quote inside, or numbers with an optional sign and decimal point in invariant culture. For
    ''' example, 1, -2.5, 'a''b' gives True. An empty string, 1,,2, the trailing comma in 1, and an
    ''' unclosed 'abc each give False.
    ''' </summary>
    Private Function IsSQLValueList(ByVal psList As String) As Boolean
        Dim liPos As Integer = 0
        Dim liLen As Integer = psList.Length
        Do
            While liPos < liLen AndAlso Char.IsWhiteSpace(psList(liPos))
                liPos += 1
            End While
            ' This check runs at the start and after each comma, so an empty list or a trailing
            ' comma fails here.
            If liPos >= liLen Then Return False
            If psList(liPos) = "'"c Then
                Dim lbClosed As Boolean = False
                liPos += 1
                While liPos < liLen
                    If psList(liPos) = "'"c Then
                        ' A doubled quote stands for a quote inside the string, so both characters
                        ' are skipped and the string continues.
                        If liPos + 1 < liLen AndAlso psList(liPos + 1) = "'"c Then
                            liPos += 2
                        Else
                            liPos += 1
                            lbClosed = True
                            Exit While
                        End If
                    Else
                        liPos += 1
                    End If
                End While
                If Not lbClosed Then Return False
                ' After a closing quote only whitespace may come before the comma or the end.
                ' Anything else fails at the comma check below.
                While liPos < liLen AndAlso Char.IsWhiteSpace(psList(liPos))
                    liPos += 1
                End While
            Else
                ' A numeric item runs to the next comma or the end and is trimmed first, so inner
                ' spaces as in 1 2 make TryParse fail.
                Dim liEnd As Integer = psList.IndexOf(","c, liPos)
                If liEnd < 0 Then liEnd = liLen
                Dim ldValue As Decimal
                If Not Decimal.TryParse(psList.Substring(liPos, liEnd - liPos).Trim(), System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, ldValue) Then Return False
                liPos = liEnd
            End If
            ' This is the only True exit: the text ends right after a complete item.
            If liPos >= liLen Then Return True
            If psList(liPos) <> ","c Then Return False
            liPos += 1
        Loop
    End Function

End Class
