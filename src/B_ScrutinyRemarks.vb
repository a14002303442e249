' Reads and writes rows of the B_ScrutinyRemarks table, keeping one row's columns in private
' fields exposed through properties. Every query is a SQL string built by concatenation and run
' through the shared data helpers (GetValue, GetData, AddData, UpdateData, DeleteData), mostly on
' the "TCDataSource" connection. The loader methods copy the first returned row into this instance
' through Ini_Process, while the list methods hand back a DataTable. Save and the update methods
' write whatever the properties currently hold, so callers set the properties before calling them.
' Read and save failures are logged and swallowed, while update failures are logged and rethrown.
Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class B_ScrutinyRemarks
#Region "Class Member Declarations"
    ''' <summary>
    ''' miId is filled either from the key returned by AddData in Save or from the ID column in
    ''' Ini_Process.
    ''' </summary>
    Private miId, miProposalId As Integer
    ''' <summary>
    ''' The enum is concatenated into SQL as its numeric value, both when written and when used as a
    ''' filter.
    ''' </summary>
    Private miNoType As clsEnums.enRemarksType
    Private msRemarks As String
    Private mdtRemarksDate As Date
    Private miAuthorityId As Integer
    ''' <summary>
    ''' Has no setter, so only Ini_Process fills it; Save looks the name up separately instead of
    ''' reading this field.
    ''' </summary>
    Private msAuthName As String
    Private miLanguageId As Integer
    Private msDescription As String
    Private msAttachment As String
    Private miStatus As Integer
    Private miMessageId As Integer
    Private msRemarks1, msDescription1 As String
    Private miFlowId As Integer
#End Region
#Region "Function and Subs"
    ''' <summary>
    ''' All = -1 matches the -1 default that the query methods treat as "do not filter on status".
    ''' </summary>
    Public Enum enStatus
        All = -1
        NewNoteSheet = 1
        Submitted = 2
        Signed = 3
    End Enum

    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property

    Public Property NoType() As clsEnums.enRemarksType
        Get
            Return miNoType
        End Get
        Set(ByVal Value As clsEnums.enRemarksType)
            miNoType = Value
        End Set
    End Property

    Public Property AuthorityId() As Integer
        Get
            Return miAuthorityId
        End Get
        Set(ByVal Value As Integer)
            miAuthorityId = Value
        End Set
    End Property

    Public ReadOnly Property AuthName() As String
        Get
            Return msAuthName
        End Get
    End Property

    Public Property LanguageId() As Integer
        Get
            Return miLanguageId
        End Get
        Set(ByVal Value As Integer)
            miLanguageId = Value
        End Set
    End Property

    Public Property RemarksDate() As Date
        Get
            Return mdtRemarksDate
        End Get
        Set(ByVal Value As Date)
            mdtRemarksDate = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Public Property Attachment() As String
        Get
            Return msAttachment
        End Get
        Set(ByVal Value As String)
            msAttachment = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Return miStatus
        End Get
        Set(ByVal Value As Integer)
            miStatus = Value
        End Set
    End Property

    Public Property MessageId() As Integer
        Get
            Return miMessageId
        End Get
        Set(ByVal Value As Integer)
            miMessageId = Value
        End Set
    End Property

    Public Property Remarks1() As String
        Get
            Return msRemarks1
        End Get
        Set(ByVal value As String)
            msRemarks1 = value
        End Set
    End Property
    Public Property Description1() As String
        Get
            Return msDescription1
        End Get
        Set(ByVal value As String)
            msDescription1 = value
        End Set
    End Property
    Public Property FlowId() As Integer
        Get
            Return miFlowId
        End Get
        Set(ByVal value As Integer)
            miFlowId = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when the text holds nothing but digits, commas, spaces and single hyphens,
    ''' so it can be spliced into an IN (...) clause. For example "12, 15,-3" passes, while "1,2,a"
    ''' fails at 'a'. An empty string passes because the loop never runs, but callers only call this
    ''' after checking that the trimmed text is non-empty.
    ''' </summary>
    Private Shared Function IsIdList(ByVal psList As String) As Boolean
        ' A double hyphen is refused up front, because the per-character test below would
        ' otherwise accept it.
        If psList.Contains("--") Then Return False
        For Each lcChar As Char In psList
            If Not ((lcChar >= "0"c AndAlso lcChar <= "9"c) OrElse lcChar = ","c OrElse lcChar = " "c OrElse lcChar = "-"c) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Inserts a new row from the current field values and stores the new key in miId. Any
    ''' exception is logged and not rethrown, so after a failure the caller sees only that miId has
    ''' not changed.
    ''' </summary>
    Public Function Save()
        Try
            Dim lsSQL, AuthName As String
            ' The person name is read from the "DataSource" connection, not "TCDataSource", and
            ' saved as a copy in the row's AuthName column. The local variable shadows the
            ' read-only AuthName property.
            AuthName = CStr(GetValue("SELECT Name FROM Person WHERE PersonID=" & miAuthorityId, "DataSource"))
            ' Free-text columns get an N prefix so the literals are sent as Unicode strings. Each
            ' string and date value goes through GetQuote before being concatenated.
            lsSQL = " INSERT INTO B_ScrutinyRemarks(ProposalId, NoType, Remarks, RemarksDate, AuthorityId, LanguageId, Description, " & _
                     "Attachment, Status, MessageId, Remarks1, Description1,AuthName,FlowId)" & vbCrLf & _
                     "VALUES (" & miProposalId & "," & miNoType & ", N" & GetQuote(msRemarks) & "," & GetQuote(mdtRemarksDate) & "," & _
                     miAuthorityId & "," & miLanguageId & ", N" & GetQuote(msDescription) & "," & GetQuote(msAttachment) & "," & miStatus & "," & miMessageId & ", N" & GetQuote(msRemarks1) & ", N" & GetQuote(msDescription1) & "," & GetQuote(AuthName) & "," & FlowId & ")"
            ' AddData receives the table name with the insert, and its result is taken as the new
            ' row ID.
            miId = CInt(AddData(lsSQL, "B_ScrutinyRemarks", "TCDataSource"))
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ScrutinyRemarks", "Save", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns every matching row, highest ID first, for a single remark type. Each optional filter
    ''' is applied only when its argument differs from its default. ProposalID 0 means any proposal,
    ''' AuthorityId and FlowID apply only when above 0, and LanguageId and Status apply only when
    ''' not -1. On error the function logs and returns Nothing.
    ''' </summary>
    Public Function GetScrutinyRemarks(ByVal piProposalID As Long, ByVal menNoType As clsEnums.enRemarksType, Optional ByVal piAuthorityId As Integer = -1, Optional ByVal piLangId As Integer = -1, Optional ByVal piStatus As Integer = -1, Optional ByVal msMessageId As String = "", Optional ByVal miFlowID As Integer = -1) As DataTable
        Dim lsSQL As String
        Dim ldtblTemp As DataTable
        Try
            ' "Where 1 = 1" lets every later filter be appended as " AND ..." whatever filters
            ' came before it. AutorityName returns AuthName with '$' turned into spaces, and NULL
            ' turned into ''.
            lsSQL = "SELECT B.ID, B.ProposalId, B.NoType, B.Remarks, B.RemarksDate, B.AuthorityId,B.AuthName, B.LanguageId, B.Description, " & _
                    "B.Attachment, B.Status, B.MessageId, Isnull(Replace(AuthName,'$',' '),'') as AutorityName, Remarks1, Description1,FlowId " & _
                    " From B_ScrutinyRemarks B" & _
                    " Where 1 = 1 "
            If piProposalID <> 0 Then
                lsSQL += " AND   B.ProposalID = " & piProposalID
            End If
            If Trim(msMessageId) <> "" Then
                ' The ArgumentException is thrown inside the Try, so it is caught and logged below
                ' and the caller receives Nothing, not the exception.
                If Not IsIdList(msMessageId) Then Throw New ArgumentException("Invalid message id list.", "msMessageId")
                lsSQL += " AND   B.MessageId  IN (" & msMessageId & ")"
            End If
            ' NoType is always applied. For example, with ProposalID 10 and Status 2 the text ends
            ' "... AND B.ProposalID = 10 AND B.NoType = n AND B.Status = 2 order by B.ID Desc".
            lsSQL += " AND B.NoType = " & menNoType

            If piAuthorityId > 0 Then
                lsSQL = lsSQL & " AND B.AuthorityId = " & piAuthorityId
            End If

            If piLangId <> -1 Then
                lsSQL += " AND B.LanguageId = " & piLangId
            End If

            If piStatus <> -1 Then
                lsSQL += " AND B.Status = " & piStatus
            End If
            If miFlowID > 0 Then
                lsSQL += " AND B.FlowID = " & miFlowID
            End If
            lsSQL = lsSQL & " order by B.ID Desc "
            ldtblTemp = (GetData(lsSQL, , , "TCDataSource")).Tables(0)
            Return ldtblTemp
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ScrutinyRemarks", "GetScrutinyRemarks", ex.Message)
        Finally
            ' Clearing the locals here does not affect the table already being returned, because
            ' the Return value was evaluated first.
            lsSQL = Nothing
            ldtblTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same query as GetScrutinyRemarks, except the type filter is an optional comma-separated
    ''' list. An empty msNoType returns rows of every type.
    ''' </summary>
    Public Function GetScrutinyRemarksByProposalId(ByVal piProposalID As Long, Optional ByVal msNoType As String = "", Optional ByVal piAuthorityId As Integer = -1, Optional ByVal piLangId As Integer = -1, Optional ByVal piStatus As Integer = -1, Optional ByVal msMessageId As String = "", Optional ByVal miFlowID As Integer = -1) As DataTable
        Dim lsSQL As String
        Dim ldtblTemp As DataTable
        Try
            lsSQL = "SELECT B.ID, B.ProposalId, B.NoType, B.Remarks, B.RemarksDate, B.AuthorityId,B.AuthName, B.LanguageId, B.Description," & _
                    "B.Attachment, B.Status, B.MessageId, Isnull(Replace(AuthName,'$',' '),'') as AutorityName, Remarks1, Description1,FlowId " & _
                    " From B_ScrutinyRemarks B" & _
                    " Where 1 = 1 "
            If piProposalID <> 0 Then
                lsSQL += " AND B.ProposalID = " & piProposalID
            End If
            If Trim(msMessageId) <> "" Then
                If Not IsIdList(msMessageId) Then Throw New ArgumentException("Invalid message id list.", "msMessageId")
                lsSQL += " AND   B.MessageId  IN (" & msMessageId & ")"
            End If
            ' For example, msNoType "1,3" adds " AND B.NoType IN (1,3)". The list is checked with
            ' IsIdList first, and if it fails the error is logged and Nothing is returned.
            If Trim(msNoType) <> "" Then
                If Not IsIdList(msNoType) Then Throw New ArgumentException("Invalid type list.", "msNoType")
                lsSQL += " AND   B.NoType IN (" & msNoType & ")"
            End If
            If piAuthorityId > 0 Then
                lsSQL = lsSQL & " AND B.AuthorityId = " & piAuthorityId
            End If

            If piLangId <> -1 Then
                lsSQL += " AND B.LanguageId = " & piLangId
            End If

            If piStatus <> -1 Then
                lsSQL += " AND B.Status = " & piStatus
            End If
            If miFlowID > 0 Then
                lsSQL += " AND B.FlowID = " & miFlowID
            End If
            lsSQL = lsSQL & " order by B.ID Desc "
            ldtblTemp = (GetData(lsSQL, , , "TCDataSource")).Tables(0)
            Return ldtblTemp
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ScrutinyRemarks", "GetScrutinyRemarksByProposalId", ex.Message)
        Finally
            lsSQL = Nothing
            ldtblTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the newest matching row (highest ID) into this instance and returns no value. Unlike
    ''' the list methods, ProposalID is always filtered, even when it is 0. Here AuthorityId
    ''' defaults to 0 and only values above 0 filter on it.
    ''' </summary>
    Public Function GetScrutinyRemarksByAuthorityId(ByVal piProposalID As Long, ByVal menNoType As clsEnums.enRemarksType, Optional ByVal piAuthorityId As Integer = 0, Optional ByVal piStatus As Integer = -1, Optional ByVal miMessageId As Integer = -1)
        Dim lsSQL As String
        Dim ldtblTemp As DataTable
        Try
            lsSQL = "SELECT ID, ProposalId, NoType, Remarks, RemarksDate, AuthorityId, AuthName," & _
                    "LanguageId, Description, Description, Attachment," & _
                    "Status, MessageId, Remarks1, Description1,FlowId " & _
                    " From B_ScrutinyRemarks" & _
                    " where 1 = 1 "
            lsSQL += " AND   ProposalID = " & piProposalID
            lsSQL += " AND NoType = " & menNoType

            If piAuthorityId > 0 Then
                lsSQL = lsSQL & " AND AuthorityId = " & piAuthorityId
            End If

            If piStatus <> -1 Then
                lsSQL += " AND Status = " & piStatus
            End If
            If miMessageId > 0 Then
                lsSQL += " AND MessageId=" & miMessageId
            End If
            lsSQL = lsSQL & " order by ID Desc "
            ldtblTemp = (GetData(lsSQL, , , "TCDataSource")).Tables(0)

            ' When no row matches, the fields keep whatever they held before the call.
            If ldtblTemp.Rows.Count > 0 Then
                Ini_Process(ldtblTemp.Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ScrutinyRemarks", "GetScrutinyRemarksByAuthorityId", ex.Message)
        Finally
            lsSQL = Nothing
            ldtblTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the row with the given ID into this instance. If nothing matches, the fields are left
    ''' unchanged.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Long)
        Dim lsSQL As String
        Dim ldtblTemp As DataTable
        Try
            lsSQL = "SELECT ID, ProposalId, NoType, Remarks, RemarksDate, AuthorityId,AuthName, LanguageId, Description, Attachment, Status," & _
                    "MessageId, Remarks1, Description1,FlowId " & _
                    " From B_ScrutinyRemarks" & _
                    " where 1 = 1 "
            lsSQL += " AND  ID = " & piID

            ldtblTemp = (GetData(lsSQL, , , "TCDataSource")).Tables(0)

            If ldtblTemp.Rows.Count > 0 Then
                Ini_Process(ldtblTemp.Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ScrutinyRemarks", "GetMyDetail", ex.Message)
        Finally
            lsSQL = Nothing
            ldtblTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when at least one row has exactly this proposal, authority and status. Because
    ''' the return value is a Boolean, a logged exception makes the function return False, just as
    ''' "no rows" does.
    ''' </summary>
    Public Function GetPendingNotesheet(ByVal piProposalId As Long, ByVal piAuthorityId As Integer, ByVal piStatus As Integer) As Boolean
        Dim lsSQL As String
        Dim ldtblTemp As DataTable
        Dim lbStatus As Boolean = False
        Try
            lsSQL = "SELECT ID, ProposalId, NoType, Remarks, RemarksDate, AuthorityId,AuthName, LanguageId, Description, Attachment, Status, MessageId, Remarks1, Description1,FlowId" & _
                    " From B_ScrutinyRemarks" & _
                    " Where ProposalId=" & piProposalId & " And AuthorityId=" & piAuthorityId & " And Status=" & piStatus
            ldtblTemp = (GetData(lsSQL, , , "TCDataSource")).Tables(0)
            If ldtblTemp.Rows.Count > 0 Then
                lbStatus = True
            Else
                lbStatus = False
            End If
            Return lbStatus
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ScrutinyRemarks", "GetPendingNotesheet", ex.Message)
        Finally
            lsSQL = Nothing
            ldtblTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies one row into the fields, converting each column implicitly to the property's type.
    ''' The row needs all fifteen named columns, and a missing column or a DBNull that cannot
    ''' convert stops the copy part way, leaving the fields already assigned overwritten. Every
    ''' caller runs this inside its own Try, so such an error is logged there.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = pyDataRow.Item("ID")
        ProposalId = pyDataRow.Item("ProposalID")
        NoType = pyDataRow.Item("NoType")
        Remarks = pyDataRow.Item("Remarks")
        RemarksDate = pyDataRow.Item("RemarksDate")
        AuthorityId = pyDataRow.Item("AuthorityId")
        ' Written to the field directly because the AuthName property is read-only.
        msAuthName = pyDataRow.Item("AuthName")
        LanguageId = pyDataRow.Item("LanguageId")
        Description = pyDataRow.Item("Description")
        Attachment = pyDataRow.Item("Attachment")
        Status = pyDataRow.Item("Status")
        MessageId = pyDataRow.Item("MessageId")
        Remarks1 = pyDataRow.Item("Remarks1")
        Description1 = pyDataRow.Item("Description1")
        FlowId = pyDataRow.Item("FlowId")
    End Sub

    ''' <summary>
    ''' Overwrites the editable columns of every row that shares this instance's ProposalId and
    ''' NoType, so it can change more than one row. ID, ProposalId and NoType are left as they are.
    ''' Errors are logged and then rethrown.
    ''' </summary>
    Public Function Update(Optional ByVal iAuthorityId As Integer = -1)
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Update B_ScrutinyRemarks set  ") _
                        .Append(" Remarks = N").Append(GetQuote(msRemarks)).Append(",") _
                        .Append(" Description = N").Append(GetQuote(msDescription)).Append(",") _
                        .Append(" Attachment = ").Append(GetQuote(msAttachment)).Append(",") _
                        .Append(" Status = ").Append(miStatus).Append(",") _
                        .Append(" MessageId = ").Append(miMessageId).Append(",") _
                        .Append(" FlowId = ").Append(miFlowId).Append(",") _
                        .Append(" Remarks1 = N").Append(GetQuote(msRemarks1)).Append(",") _
                        .Append(" Description1 = N").Append(GetQuote(msDescription1)).Append(",") _
                        .Append(" RemarksDate = ").Append(GetQuote(mdtRemarksDate)).Append(",") _
                        .Append(" LanguageId = ").Append(miLanguageId).Append(",")
            ' The SET clause writes the current AuthorityId, while the WHERE clause below filters
            ' on iAuthorityId. For example, AuthorityId = 7 with iAuthorityId = 5 moves the rows
            ' of authority 5 over to authority 7.
            lsSQL.Append(" AuthorityId = ").Append(AuthorityId)
            lsSQL.Append(" where  ProposalId= ").Append(ProposalId)
            ' CInt makes the enum's numeric value explicit when it is appended to the
            ' StringBuilder.
            lsSQL.Append(" And  NoType= ").Append(CInt(NoType))
            If iAuthorityId <> -1 Then
                lsSQL.Append(" And  AuthorityId= ").Append(iAuthorityId)
            End If
            UpdateData(lsSQL.ToString, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ScrutinyRemarks", "Update", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes the current Status to the single row with the given ID, so Status must be set first.
    ''' The parameter shadows the Id property, so the instance's own Id is not used.
    ''' </summary>
    Public Function UpdateStatusById(ByVal Id As Integer)
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Update B_ScrutinyRemarks set  ") _
                        .Append(" Status = ").Append(miStatus)
            lsSQL.Append(" WHERE  ID= ").Append(Id)
            UpdateData(lsSQL.ToString, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ScrutinyRemarks", "UpdateStatus", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Rewrites one row by ID from the current field values. LanguageId is changed only when
    ''' piLandId is not -1, and RemarksDate, AuthorityId and NoType are never touched here.
    ''' </summary>
    Public Function UpdateById(Optional ByVal iId As Integer = -1, Optional ByVal piLandId As Integer = -1)
        Dim lsSQL As New StringBuilder
        Try
            If piLandId = -1 Then
                lsSQL.Append(" Update B_ScrutinyRemarks set  ") _
                            .Append(" Remarks = N").Append(GetQuote(msRemarks)).Append(",") _
                            .Append(" Attachment = ").Append(GetQuote(msAttachment)).Append(",") _
                            .Append(" Status = ").Append(miStatus).Append(",") _
                            .Append(" MessageId = ").Append(miMessageId).Append(",") _
                            .Append(" FlowId = ").Append(miFlowId).Append(",") _
                            .Append(" Remarks1 = N").Append(GetQuote(msRemarks1)).Append(",") _
                            .Append(" Description1 = N").Append(GetQuote(msDescription1)).Append(",") _
                            .Append(" Description = N").Append(GetQuote(msDescription))
                lsSQL.Append(" where  Id= ").Append(iId)
                UpdateData(lsSQL.ToString, "TCDataSource")
                ' Exit Function keeps the second statement below from also running when no
                ' language is given.
                Exit Function
            End If
            ' Same statement as above, with LanguageId added and set from piLandId.
            lsSQL.Append(" Update B_ScrutinyRemarks set  ") _
                            .Append(" Remarks = N").Append(GetQuote(msRemarks)).Append(",") _
                            .Append(" Attachment = ").Append(GetQuote(msAttachment)).Append(",") _
                            .Append(" Status = ").Append(miStatus).Append(",") _
                            .Append(" LanguageId = ").Append(piLandId).Append(",") _
                            .Append(" MessageId = ").Append(miMessageId).Append(",") _
                            .Append(" FlowId = ").Append(miFlowId).Append(",") _
                            .Append(" Remarks1 = N").Append(GetQuote(msRemarks1)).Append(",") _
                            .Append(" Description1 = N").Append(GetQuote(msDescription1)).Append(",") _
                            .Append(" Description = N").Append(GetQuote(msDescription))
            lsSQL.Append(" where  Id= ").Append(iId)
            UpdateData(lsSQL.ToString, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ScrutinyRemarks", "UpdateById", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the first row matching type, proposal and message into this instance, and returns no
    ''' value. No FlowId filter and no ORDER BY are applied, so when several rows match, the
    ''' database decides which one comes first.
    ''' </summary>
    Public Function GetScrutinyRemarksByFlowID(ByVal piProposalID As Integer, ByVal piMessageId As Integer, Optional ByVal menNoType As clsEnums.enRemarksType = clsEnums.enRemarksType.Dcouemnt_Submission)
        Dim lsSQL As String
        Dim ldtblTemp As DataTable
        Try
            lsSQL = "SELECT ID, ProposalId, NoType, Remarks, RemarksDate, AuthorityId, AuthName," & _
                    "LanguageId, Description, Description, Attachment," & _
                    "Status, MessageId, Remarks1, Description1,FlowId " & _
                    " From B_ScrutinyRemarks" & _
                    " where 1 = 1 "
            ' The type is appended through GetHashCode here, whereas the other methods concatenate
            ' the enum directly.
            lsSQL += " AND   NoType = " & menNoType.GetHashCode
            lsSQL += " AND   ProposalID = " & piProposalID
            lsSQL += " AND MessageId = " & piMessageId


            ldtblTemp = (GetData(lsSQL, , , "TCDataSource")).Tables(0)

            If ldtblTemp.Rows.Count > 0 Then
                Ini_Process(ldtblTemp.Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ScrutinyRemarks", "GetScrutinyRemarksByAuthorityId", ex.Message)
        Finally
            lsSQL = Nothing
            ldtblTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes every row matching all five values inside a transaction on "TCDataSource". No ID is
    ''' used as a filter, so several rows can go at once.
    ''' </summary>
    Public Function DeleteById(ByVal piProposalId As Integer, ByVal piMessageId As Integer, ByVal psType As clsEnums.enRemarksType, ByVal piStatus As Integer, ByVal piAuthorityId As Integer)
        Dim lnTrans As Boolean = False
        Dim lsSQL As String
        Try
            ' The flag returned by BeginTrans is passed to CommitTrans or RollBackTrans so that
            ' both act on the same transaction.
            lnTrans = BeginTrans("TCDataSource")
            lsSQL = " Delete From B_ScrutinyRemarks Where ProposalId  = " & piProposalId & " And MessageId=" & piMessageId
            lsSQL += " And NoType=" & psType & " And Status=" & piStatus & " And AuthorityId=" & piAuthorityId
            DeleteData(lsSQL.ToString, "TCDataSource")
            CommitTrans(lnTrans, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ScrutinyRemarks", "DeleteById", ex.Message)
            ' After logging, the delete is rolled back and the error is not rethrown, so the
            ' caller cannot tell that it failed.
            RollBackTrans(lnTrans, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets the status on every row of the proposal, narrowed by MessageId and Id only when they
    ''' are above 0. For example, (10, 3) updates all rows of proposal 10, while (10, 3, 4) updates
    ''' only those with message 4. Errors are logged and rethrown.
    ''' </summary>
    Public Function UpdateStatusById(ByVal iProposalId As Integer, ByVal piStatus As Integer, Optional ByVal piMessageId As Integer = 0, Optional ByVal piId As Integer = 0)
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Update B_ScrutinyRemarks set  ") _
                        .Append(" Status = ").Append(piStatus)
            lsSQL.Append(" where  ProposalId= ").Append(iProposalId)
            If piMessageId > 0 Then
                lsSQL.Append(" And  MessageId= ").Append(piMessageId)
            End If
            If piId > 0 Then
                lsSQL.Append(" And  Id= ").Append(piId)
            End If
            UpdateData(lsSQL.ToString, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ScrutinyRemarks", "UpdateStatusById", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
#End Region
End Class
