' Keeps a backup status row per proposal in BP_Backuphistory and lists the proposals still waiting
' for backup. Add creates the row or updates its status. PendingFilesForBackup reads proposals
' whose row has Status 0, and Update or UpdateByProposalId then record a new status and backup
' date. Only Add runs inside a transaction, and each method logs its errors instead of raising
' them.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions


Public Class BP_BackupHistory
#Region " MEMBER VARIABLES"
    Private miSrNo As Integer
    Private miProposalId As Integer
    Private miStatus As Integer
    Private mdtBackupDate As Date
#End Region
#Region " PROPERTIES"
    Public Property SrNo() As Integer
        Get
            Return miSrNo
        End Get
        Set(ByVal Value As Integer)
            miSrNo = Value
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
    Public Property Status() As Integer
        Get
            Return miStatus
        End Get
        Set(ByVal Value As Integer)
            miStatus = Value
        End Set
    End Property
    Public Property BackupDate() As Date
        Get
            Return mdtBackupDate
        End Get
        Set(ByVal Value As Date)
            mdtBackupDate = Value
        End Set
    End Property
#End Region
#Region " PUBLIC FUNCTIONS"
    ''' <summary>
    ''' Inserts or updates by ProposalId. If any row exists for the proposal, only its Status
    ''' changes and its BackupDate is kept. Otherwise, a new row is inserted with the status and
    ''' date, and its new key goes to SrNo. For example, calling Add for proposal 5 with Status 0
    ''' and then with Status 1 leaves one row with Status 1 and the first date.
    ''' </summary>
    Public Function Add()

        Dim sSQL As String
        Dim blnIsTrans As Boolean
        Dim iProposalId As Integer
        Dim dsTemp As New DataSet

        Try

            blnIsTrans = BeginTrans("DataSource")

            sSQL = "select * from BP_Backuphistory where ProposalId=" & miProposalId

            dsTemp = GetData(sSQL.ToString, "", Nothing, "DataSource", Nothing)
            If dsTemp.Tables(0).Rows.Count > 0 Then
                sSQL = "UPDATE BP_Backuphistory SET "
                sSQL = sSQL & " Status = " & miStatus & " WHERE ProposalID = " & miProposalId
                UpdateData(sSQL, "TCDataSource", Nothing)
            Else
                sSQL = "INSERT INTO BP_Backuphistory (ProposalID, Status,BackupDate "
                sSQL = sSQL & ")" & vbCrLf & "VALUES(" & miProposalId & "," & miStatus & "," & GetQuote(mdtBackupDate, False) & ")"
                miSrNo = AddData(sSQL, "BP_Backuphistory", "TCDataSource", Nothing)
            End If

            CommitTrans(True, "DataSource")
        Catch ex As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Backuphistory", "Add", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets Status and BackupDate on every row of the proposal given by ProposalId, outside any
    ''' transaction.
    ''' </summary>
    Public Function Update()

        Dim sSQL As String
        Try
            sSQL = "UPDATE BP_Backuphistory SET "
            sSQL = sSQL & " Status = " & miStatus & ",BackupDate= " & GetQuote(mdtBackupDate, False) & " WHERE ProposalID = " & miProposalId
            UpdateData(sSQL, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Backuphistory", "Update", ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' this function will return those proposalId and folderName which are pending for backup
    ''' </summary>
    ''' <returns>datase which contains proposalId and FolderName for which backup is pending</returns>
    ''' <remarks></remarks>
    Public Function PendingFilesForBackup() As DataSet
        Dim sSqlQuery As String

        Dim dsTemp As New DataSet
        Try
            ' Status 0 marks a pending backup. The inner join returns only proposals that have
            ' such a row, along with their FolderName and AutodcrRunKey.
            sSqlQuery = "Select BP.ProposalId, BP.FolderName, BP.AutodcrRunKey, BH.Status From ELLANO_TemplateProposals BP Inner Join BP_Backuphistory BH On BH.ProposalId=BP.ProposalID And BH.Status=0"
            ' Assigning to the function name sets the return value. If GetData throws, the error
            ' is logged and Nothing is returned.
            PendingFilesForBackup = GetData(sSqlQuery, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Backuphistory", "PendingFilesForBackup", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' piProposalId is a comma-separated list such as "3,7". All the listed proposals get the
    ''' current Status and BackupDate in one statement.
    ''' </summary>
    Public Function UpdateByProposalId(ByVal piProposalId As String)
        Dim sSQL As String
        Try
            sSQL = "UPDATE BP_BackupHistory SET Status = " & miStatus & ",BackupDate= " & GetQuote(mdtBackupDate, False) & " WHERE ProposalID In (" & SafeIdList(piProposalId) & ")"
            UpdateData(sSQL, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_Backuphistory", "UpdateByProposalId", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Returns the list unchanged when it is Nothing or made only of digits, whitespace, commas and
    ''' hyphens, and an empty string otherwise.
    ''' </summary>
    Private Shared Function SafeIdList(ByVal psList As String) As String
        If psList Is Nothing OrElse Regex.IsMatch(psList, "^[\d\s,\-]*$") Then
            Return psList
        End If
        Return String.Empty
    End Function
End Class
