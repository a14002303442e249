' Stores and reads architect history rows in the BP_ArchitectHistory table, each row tying an
' architect to a proposal with a date range, a history type, a status and reference file details.
' Callers fill the properties first and then call Create, Update or Delete. Those methods build
' SQL text from the fields and run it inside a transaction that BeginTrans opens and that
' CommitTrans or RollBackTrans closes. GetList and GetBlockedArchitectList take their filters as
' arguments rather than from the properties and return a DataTable, or Nothing when the query
' throws. Each comma-separated filter passes through SafeIdList before it goes into the SQL.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class BP_ArchitectHistory

#Region " Member Variables "
    ''' <summary>
    ''' Identity of the row. Create sets it from the value AddData returns, and Update and Delete
    ''' use it as the key.
    ''' </summary>
    Private mlId As Long
    Private mlProposalID As Long = 0
    Private mlArchitectID As Long = 0
    ''' <summary>
    ''' Both dates start at 1 January 1900, so a record saved without setting them carries that date
    ''' rather than an empty value.
    ''' </summary>
    Private mdtFromDate As Date = #1/1/1900#
    Private mdtToDate As Date = #1/1/1900#
    ''' <summary>
    ''' New instances default to Change_Architect, which is stored as 0.
    ''' </summary>
    Private menHistoryType As enHistoryType = enHistoryType.Change_Architect
    Private miStatus As Integer
    Private msFileNo As String
    Private msRemarks As String
    Private miMsgId As Integer
    Private msRefFileName As String
    Private msRefFilePath As String
#End Region

#Region "Enumerations"
    ''' <summary>
    ''' Saved in the HistoryType column as its integer value, 0 or 1, which is what the
    ''' psHistoryType filters match against.
    ''' </summary>
    Enum enHistoryType
        Change_Architect = 0
        Blocked_Architect = 1
    End Enum
#End Region

#Region " Properties "
    Public Property ID() As Long
        Get
            Return mlId
        End Get
        Set(ByVal Value As Long)
            mlId = Value
        End Set
    End Property
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property ArchitectID() As Long
        Get
            Return mlArchitectID
        End Get
        Set(ByVal Value As Long)
            mlArchitectID = Value
        End Set
    End Property
    Public Property FromDate() As Date
        Get
            Return mdtFromDate
        End Get
        Set(ByVal Value As Date)
            mdtFromDate = Value
        End Set
    End Property
    Public Property ToDate() As Date
        Get
            Return mdtToDate
        End Get
        Set(ByVal Value As Date)
            mdtToDate = Value
        End Set
    End Property
    Public Property HistoryType() As enHistoryType
        Get
            Return menHistoryType
        End Get
        Set(ByVal Value As enHistoryType)
            menHistoryType = Value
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
    Public Property FileNo() As String
        Get
            Return msFileNo
        End Get
        Set(ByVal Value As String)
            msFileNo = Value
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
    Public Property MsgId() As Integer
        Get
            Return miMsgId
        End Get
        Set(ByVal Value As Integer)
            miMsgId = Value
        End Set
    End Property
    Public Property RefFileName() As String
        Get
            Return msRefFileName
        End Get
        Set(ByVal Value As String)
            msRefFileName = Value
        End Set
    End Property
    Public Property RefFilePath() As String
        Get
            Return msRefFilePath
        End Get
        Set(ByVal Value As String)
            msRefFilePath = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Returns history rows newest first by ID. A zero plProposalID or plArchitectID skips that
    ''' filter, and so does a piMsgId of zero or less. psHistoryType and psStatus are
    ''' comma-separated number lists. For example, psHistoryType "0,1" with psStatus "" gives
    ''' HistoryType In ( 0,1) and no Status clause. If an exception is thrown, the error is logged
    ''' and the function returns Nothing.
    ''' </summary>
    Public Function GetList(Optional ByVal plProposalID As Long = 0, Optional ByVal plArchitectID As Long = 0, Optional ByVal psHistoryType As String = "0", Optional ByVal psStatus As String = "", Optional ByVal piMsgId As Integer = 0) As DataTable
        Dim sSQL As String
        Dim tmpDt As DataTable

        Try
            ' The 1 = 1 condition lets each later filter be appended with a leading AND, whether
            ' or not an earlier filter was added.
            sSQL = "SELECT ID, ProposalID, ArchitectID, FromDate, ToDate, HistoryType, Status, FileNo, Remarks, MsgId, RefFileName, RefFilePath  from BP_ArchitectHistory where 1 = 1 "
            If plProposalID <> 0 Then
                sSQL = sSQL & " AND   ProposalID = " & plProposalID
            End If
            If plArchitectID <> 0 Then
                sSQL = sSQL & " AND ArchitectID = " & plArchitectID
            End If
            If piMsgId > 0 Then
                sSQL = sSQL & " AND MsgId = " & piMsgId
            End If
            ' HistoryType is filtered on every call, so with the default "0" only Change_Architect
            ' rows come back.
            sSQL = sSQL & " AND HistoryType In ( " & SafeIdList(psHistoryType) & ")"
            If Trim(psStatus) <> "" Then
                sSQL = sSQL & " AND Status IN (" & SafeIdList(psStatus) & ")"
            End If
            sSQL = sSQL & " order by ID Desc "

            ' Reads through the TCDataSource connection and returns the first table of the
            ' DataSet.
            tmpDt = GetData(sSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return tmpDt

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ArchitectHistory", "GetList", ex.Message)
        Finally
            sSQL = Nothing
            tmpDt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts the current property values as a new row and returns its new ID, which is also
    ''' stored in ID. If anything throws, it rolls back, logs the error and returns 0.
    ''' </summary>
    Public Function Create()
        Dim blnIsTrans As Boolean
        Dim sSQL As String

        Try
            blnIsTrans = BeginTrans("DataSource")

            sSQL = "INSERT INTO BP_ArchitectHistory(ProposalID, ArchitectID, FromDate, ToDate, HistoryType, Status, FileNo, Remarks, MsgId, RefFileName, RefFilePath )"

            sSQL = sSQL & "VALUES("

            ' Values follow the order of the column list. Numbers are appended as they are, while
            ' dates and strings go through GetQuote.
            sSQL = sSQL & mlProposalID & ","
            sSQL = sSQL & mlArchitectID & ","
            sSQL = sSQL & GetQuote(mdtFromDate, False) & ","
            sSQL = sSQL & GetQuote(mdtToDate, False) & ","
            ' The enum is written as its integer value, 0 or 1.
            sSQL = sSQL & CInt(menHistoryType) & ","
            sSQL = sSQL & miStatus & ","
            sSQL = sSQL & GetQuote(msFileNo, False) & ","
            sSQL = sSQL & GetQuote(msRemarks, False) & ","
            sSQL = sSQL & MsgId & ","
            sSQL = sSQL & GetQuote(msRefFileName, False) & ","
            sSQL = sSQL & GetQuote(msRefFilePath, False) & " ) "

            ' AddData's result becomes the ID of this instance, so a later Update or Delete on the
            ' same object targets the new row.
            mlId = AddData(sSQL, "BP_ArchitectHistory", "TCDataSource", Nothing)
            CommitTrans(True, "DataSource")

            Return mlId

        Catch ex As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ArchitectHistory", "Create", ex.Message)
            Return 0
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the dates, status, file number, reference file fields, MsgId and remarks of the row
    ''' whose ID and ProposalID both match the properties. ArchitectID and HistoryType are left
    ''' unchanged. If no row matches both values, nothing changes. Errors are rolled back and
    ''' logged, and nothing is returned to report them.
    ''' </summary>
    Public Function Update()
        Dim blnIsTrans As Boolean
        Dim sSQL As String

        Try
            blnIsTrans = BeginTrans("DataSource")

            sSQL = "UPDATE BP_ArchitectHistory SET "
            sSQL = sSQL & " FromDate = " & GetQuote(mdtFromDate, False) & "," & vbCrLf & _
                          " ToDate = " & GetQuote(mdtToDate, False) & "," & vbCrLf & _
                          " Status = " & miStatus & "," & vbCrLf & _
                          " FileNo = " & GetQuote(msFileNo, False) & "," & vbCrLf & _
                          " RefFileName = " & GetQuote(msRefFileName, False) & "," & vbCrLf & _
                          " RefFilePath = " & GetQuote(msRefFilePath, False) & "," & vbCrLf & _
                          " MsgId = " & MsgId & "," & vbCrLf & _
                          " Remarks = " & GetQuote(msRemarks, False)

            sSQL = sSQL & " WHERE ID = " & mlId & " And ProposalId = " & mlProposalID

            UpdateData(sSQL, "TCDataSource", Nothing)

            CommitTrans(True, "DataSource")

        Catch ex As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ArchitectHistory", "Update", ex.Message)
        Finally
            sSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Removes rows inside a transaction. A positive plProposalID only selects the branch: the
    ''' value placed in the SQL comes from the ProposalID property, and every history row of that
    ''' proposal is removed. Otherwise, only the row whose ID equals the ID property is removed. Set
    ''' the matching property before calling.
    ''' </summary>
    Public Function Delete(Optional ByVal plProposalID As Long = 0, Optional ByVal plID As Long = 0)
        Dim blnIsTrans As Boolean
        Dim sSQL As String

        Try
            blnIsTrans = BeginTrans("DataSource")
            If plProposalID > 0 Then
                sSQL = "DELETE BP_ArchitectHistory WHERE ProposalId = " & mlProposalID
            Else
                sSQL = "DELETE BP_ArchitectHistory WHERE Id = " & mlId
            End If

            DeleteData(sSQL, "TCDataSource", Nothing)
            CommitTrans(True, "DataSource")

        Catch ex As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ArchitectHistory", "Delete", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns distinct history rows joined to the architect's Person record and to the proposal in
    ''' ELLANO_TemplateProposals, newest InwardDate first. Both joins are inner, so rows without a
    ''' matching person or proposal drop out. Status and HistoryType are filtered on every call and
    ''' both default to "0". psPersonStatus filters Person.Status only when it is not blank. If the
    ''' query throws, the error is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetBlockedArchitectList(Optional ByVal plProposalID As Long = 0, Optional ByVal plArchitectID As Long = 0, Optional ByVal psHistoryType As String = "0", Optional ByVal psPersonStatus As String = "", Optional ByVal psStatus As String = "0") As DataTable
        Dim sSQL As String
        Dim tmpDt As DataTable

        Try
            ' Replace turns each $ in the person's name into a space.
            sSQL = "SELECT Distinct AH.ProposalID, AH.ArchitectID, HistoryType, AH.Status, FileNo, CaseType, InwardDate,PersonSubClsID , Replace(P.Name,'$',' ') as Name, MsgId,  RefFileName, RefFilePath From BP_ArchitectHistory AH Inner Join Person P On P.PersonId=AH.ArchitectId Inner Join ELLANO_TemplateProposals BP On BP.ProposalID=AH.ProposalId where 1 = 1 "
            If plProposalID <> 0 Then
                sSQL = sSQL & " AND   AH.ProposalID = " & plProposalID
            End If
            If plArchitectID <> 0 Then
                sSQL = sSQL & " AND AH.ArchitectID = " & plArchitectID
            End If
            ' AH.Status is qualified because the psPersonStatus filter uses P.Status from the
            ' joined Person table.
            sSQL = sSQL & " AND AH.Status In ( " & SafeIdList(psStatus) & ")"
            sSQL = sSQL & " AND HistoryType In ( " & SafeIdList(psHistoryType) & ")"
            If Trim(psPersonStatus) <> "" Then
                sSQL = sSQL & " AND P.Status IN (" & SafeIdList(psPersonStatus) & ")"
            End If
            sSQL = sSQL & " order by InwardDate Desc "

            tmpDt = GetData(sSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return tmpDt

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ArchitectHistory", "GetBlockedArchitectList", ex.Message)
        Finally
            sSQL = Nothing
            tmpDt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the list unchanged when it is Nothing or holds only digits, whitespace, commas and
    ''' hyphens; otherwise it returns an empty string. For example, "1, 2,-3" comes back as it is,
    ''' while "1a" becomes "", which leaves nothing between the IN brackets.
    ''' </summary>
    Private Shared Function SafeIdList(ByVal psList As String) As String
        If psList Is Nothing OrElse Regex.IsMatch(psList, "^[\d\s,\-]*$") Then
            Return psList
        End If
        Return String.Empty
    End Function
End Class
