Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Public Class NTJointCheifNTFireNOC
#Region "Class level variables"
    ''' <summary>
    ''' A zero mlJCFireNOCID marks a record not yet saved, and Save relies on it to choose between
    ''' insert and update.
    ''' </summary>
    Private mlProposalID As Long = 0
    Private mlJCFireNOCID As Long = 0
    Private msOutwardNo As String = ""
    Private msJCFireNOCRemarks As String = ""
    ''' <summary>
    ''' A date never assigned stays at 1 January 1900 and is written to the database as such.
    ''' </summary>
    Private mdJCFireNOCDate As Date = #1/1/1900#
#End Region


#Region "Class level properties"

    Public Property JCFireNOCID() As Long
        Get
            Return mlJCFireNOCID
        End Get
        Set(ByVal Value As Long)
            mlJCFireNOCID = Value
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

    Public Property OutwardNo() As String
        Get
            Return msOutwardNo
        End Get
        Set(ByVal Value As String)
            msOutwardNo = Value
        End Set
    End Property

    Public Property JCFireNOCDate() As Date
        Get
            Return mdJCFireNOCDate
        End Get
        Set(ByVal Value As Date)
            mdJCFireNOCDate = Value
        End Set
    End Property
    Public Property JCFireNOCRemarks() As String
        Get
            Return msJCFireNOCRemarks
        End Get
        Set(ByVal Value As String)
            msJCFireNOCRemarks = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Inserts the current values into NT_JointChiefNOC inside a TCDataSource transaction. It keeps
    ''' AddData's return value as the new JCFireNOCID, so a second Save on the same object updates
    ''' instead of inserting again.
    ''' </summary>
    Private Function CreateNTJointCheifFireNOC()
        Dim loTransaction As Boolean
        Dim lsSQL As New StringBuilder

        Try
            lsSQL.Append("INSERT INTO NT_JointChiefNOC ").Append("(ProposalID, OutwardNo,").Append("JCFireNOCDate, JCFireNOCRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(GetQuote(msOutwardNo, False) & ", ").Append(GetQuote(mdJCFireNOCDate, False) & ", ").Append(GetQuote(msJCFireNOCRemarks, False) & ")")

            'Begin Transaction
            loTransaction = BeginTrans("TCDataSource")
            mlJCFireNOCID = AddData(lsSQL.ToString, "NT_JointChiefNOC", "TCDataSource", Nothing)
            CreateNTJointCheifFireNOC = mlJCFireNOCID
            'Commit Transaction
            CommitTrans(loTransaction, "TCDataSource")

        Catch ex As Exception
            ' On any failure the id goes back to 0, so the object still counts as unsaved. The
            ' transaction is rolled back and the error is logged but not rethrown, so callers
            ' simply receive 0.
            CreateNTJointCheifFireNOC = 0
            mlJCFireNOCID = 0
            'Rollback Transction
            RollBackTrans(loTransaction, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTJointCheifNTFireNOC", "CreateNTJointCheifFireNOC", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a new object with ProposalID set even when no row matches; in that case its other
    ''' fields keep their defaults. A plJCFireNOCID of 0 leaves the id filter off, and only the
    ''' first returned row is used.
    ''' </summary>
    Public Function GetNTJointCheifFireNOCByID(ByVal plProposalID As Long, Optional ByVal plJCFireNOCID As Long = 0)
        Dim lsSQL As New StringBuilder
        Dim ldt As DataTable
        Dim lyJCFireNOC As NTJointCheifNTFireNOC
        Try
            lsSQL.Append("SELECT JCFireNOCID, ProposalID,").Append("OutwardNo, JCFireNOCDate,").Append("JCFireNOCRemarks").Append(" FROM NT_JointChiefNOC").Append(" WHERE ProposalID = ").Append(plProposalID)
            If plJCFireNOCID <> 0 Then
                lsSQL.Append(" AND JCFireNOCID = ").Append(plJCFireNOCID)
            End If
            ldt = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            lyJCFireNOC = New NTJointCheifNTFireNOC()
            lyJCFireNOC.ProposalID = plProposalID
            If ldt.Rows.Count <> 0 Then
                Initialise_NTJointCheifFireNOC(lyJCFireNOC, ldt.Rows(0))
            End If
            Return lyJCFireNOC
        Catch ex As Exception
            ' Exceptions are logged and swallowed, so the caller gets Nothing instead of an
            ' object.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTJointCheifNTFireNOC", "GetNTJointCheifFireNOCByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the five columns of one row onto the target, converting OutwardNo and
    ''' JCFireNOCRemarks explicitly with CStr.
    ''' </summary>
    Private Sub Initialise_NTJointCheifFireNOC(ByRef pyNTJCFireNOC As NTJointCheifNTFireNOC, ByVal pdtNTJCFireNOC As DataRow)
        With pyNTJCFireNOC
            .JCFireNOCID = pdtNTJCFireNOC("JCFireNOCID")
            .ProposalID = pdtNTJCFireNOC("ProposalID")
            .JCFireNOCDate = pdtNTJCFireNOC("JCFireNOCDate")
            .OutwardNo = CStr(pdtNTJCFireNOC("OutwardNo"))
            .JCFireNOCRemarks = CStr(pdtNTJCFireNOC("JCFireNOCRemarks"))
        End With

    End Sub

    ''' <summary>
    ''' Rewrites the proposal, outward number, date and remarks of the row keyed by mlJCFireNOCID
    ''' within a transaction and returns UpdateData's result. On failure it rolls back, logs and
    ''' returns Nothing.
    ''' </summary>
    Private Function UpdateNTJointCheifFireNOC()
        Dim loTransaction As Boolean
        Dim lsSQL As New StringBuilder

        Try
            lsSQL.Append("UPDATE NT_JointChiefNOC ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("OutwardNo = ").Append(GetQuote(msOutwardNo, False) & ", ").Append("JCFireNOCDate = ").Append(GetQuote(mdJCFireNOCDate, False) & ", ").Append("JCFireNOCRemarks= ").Append(GetQuote(msJCFireNOCRemarks, False)).Append(" WHERE JCFireNOCID  = ").Append(mlJCFireNOCID)

            'Begin Transaction
            loTransaction = BeginTrans("TCDataSource")
            UpdateNTJointCheifFireNOC = UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            'Commit Transaction
            CommitTrans(loTransaction, "TCDataSource")

        Catch ex As Exception
            'Rollback Transction
            RollBackTrans(loTransaction, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTJointCheifNTFireNOC", "UpdateNTJointCheifFireNOC", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Single public way to persist this record: a positive JCFireNOCID takes the update path,
    ''' while 0 or a negative value inserts a new row.
    ''' </summary>
    Public Function Save()
        If mlJCFireNOCID > 0 Then
            Return UpdateNTJointCheifFireNOC()
        Else
            Return CreateNTJointCheifFireNOC()
        End If
    End Function

End Class
