' Reads and writes rows of ELLANO_RECONCILCHALLAN by building SQL text from the instance's private
' fields. CreateReconciliationChallan inserts the current field values inside a transaction.
' UpdateReconciliationChallan writes them to the rows picked by a criteria flag.
' GetReconciliationChallan loads one row back into the same instance through
' Ini_ReconciliationChallan. GetReconciliationChallanRecord returns new instances instead. The
' update and the record lookup both get their WHERE clause from
' GetReconcilitionChallanSQLCondition, so callers must set the properties before calling create or
' update, because the SQL reads the fields at call time.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Data
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Exception
Imports System.Data.SqlClient
Imports CoUtility
Imports HRMS

''' <summary>
''' Holds one row of ELLANO_RECONCILCHALLAN. The fields map one to one onto its columns and are
''' what the insert and update statements write.
''' </summary>
Public Class LORRETORReconChallan

#Region "Class Member Declarations"
    ''' <summary>
    ''' Nothing here generates the ChallanId: the insert writes whatever the caller set, and
    ''' CreateReconciliationChallan returns that same value.
    ''' </summary>
    Private mlChallanId As Long = 0
    Private mlProposalID As Long = 0
    Private msChallanNo As String = Nothing
    Private msPaymentMode As String = Nothing
    Private msDraftChqNo As String = Nothing
    Private msBankName As String = Nothing
    Private msBranchName As String = Nothing
    Private msDeptType As String = Nothing
    Private mdChallanAmount As Double = 0
    ''' <summary>
    ''' If the caller never sets the dates, #1/1/1900# is what the insert and update write.
    ''' </summary>
    Private mdtPaymentDate As Date = #1/1/1900#
    Private mdtReconcileDate As Date = #1/1/1900#

#End Region

#Region "Properties"

    Public Property ChallanId() As Long
        Get
            Return mlChallanId
        End Get
        Set(ByVal Value As Long)
            mlChallanId = Value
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
    Public Property ChallanNo() As String
        Get
            ChallanNo = msChallanNo
        End Get
        Set(ByVal Value As String)
            msChallanNo = Value
        End Set
    End Property

    Public Property PaymentMode() As String
        Get
            PaymentMode = msPaymentMode
        End Get
        Set(ByVal Value As String)
            msPaymentMode = Value
        End Set
    End Property

    Public Property DraftChqNo() As String
        Get
            DraftChqNo = msDraftChqNo
        End Get
        Set(ByVal Value As String)
            msDraftChqNo = Value
        End Set
    End Property
    Public Property BankName() As String
        Get
            BankName = msBankName
        End Get
        Set(ByVal Value As String)
            msBankName = Value
        End Set
    End Property

    Public Property BranchName() As String
        Get
            BranchName = msBranchName
        End Get
        Set(ByVal Value As String)
            msBranchName = Value
        End Set
    End Property
    Public Property ChallanAmount() As Double
        Get
            ChallanAmount = mdChallanAmount
        End Get
        Set(ByVal Value As Double)
            mdChallanAmount = Value
        End Set
    End Property
    Public Property PaymentDate() As Date
        Get
            PaymentDate = mdtPaymentDate
        End Get
        Set(ByVal Value As Date)
            mdtPaymentDate = Value
        End Set
    End Property
    Public Property ReconcileDate() As Date
        Get
            ReconcileDate = mdtReconcileDate
        End Get
        Set(ByVal Value As Date)
            mdtReconcileDate = Value
        End Set
    End Property
    Public Property DeptType() As String
        Get
            DeptType = msDeptType
        End Get
        Set(ByVal Value As String)
            msDeptType = Value
        End Set
    End Property
#End Region

#Region "Create Reconciliation Challan"
    ''' <summary>
    ''' No return type is declared, so with Option Strict Off this returns Object: the ChallanId on
    ''' success and 0 after a failure. The error is logged but not rethrown, so the caller has to
    ''' check for 0. If ChallanId was left at 0, success and failure give the same result.
    ''' </summary>
    Public Function CreateReconciliationChallan()

        Dim mbCommitflag As Boolean
        Dim msSQLQuery As String
        Try

            ' The flag returned here is kept so that the same value reaches CommitTrans on success
            ' or RollBackTrans in the Catch.
            mbCommitflag = BeginTrans("DataSource")

            'Generating Query
            '----------------
            msSQLQuery = "INSERT INTO ELLANO_RECONCILCHALLAN( ChallanId, ProposalID, ChallanNo, PaymentMode, " & vbCrLf & _
                            " DraftChqNo, BankName, BranchName, ChallanAmount, PaymentDate, " & vbCrLf & _
                            " ReconcileDate, DeptType"


            ' The values follow the column order above. The numeric fields are concatenated bare
            ' and the text and date fields go through GetQuote. For example, ChallanId 5 and
            ' ProposalID 12 start the list as "VALUES(5,12,".
            msSQLQuery = msSQLQuery & ")" & vbCrLf & _
                                "VALUES(" & mlChallanId & "," & mlProposalID & "," & vbCrLf & _
                                GetQuote(msChallanNo, False) & "," & vbCrLf & _
                                GetQuote(msPaymentMode, False) & "," & GetQuote(msDraftChqNo, False) & "," & vbCrLf & _
                                GetQuote(msBankName, False) & "," & GetQuote(msBranchName, False) & "," & vbCrLf & _
                                mdChallanAmount & "," & GetQuote(mdtPaymentDate, False) & "," & vbCrLf & _
                                GetQuote(mdtReconcileDate, False) & "," & GetQuote(msDeptType, False)

            msSQLQuery = msSQLQuery & ")" & vbCrLf

            'Executing Query
            '----------------

            AddData(msSQLQuery, "ELLANO_RECONCILCHALLAN", "TCDataSource", Nothing)

            CommitTrans(mbCommitflag, "DataSource")
            Return mlChallanId
        Catch objException As Exception
            RollBackTrans(mbCommitflag, "DataSource")
            ' Assigning to the function name sets the result, and the Catch ends without a Return,
            ' so the caller receives 0.
            CreateReconciliationChallan = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
                  "LORRETORReconciliationChallan ", "CreateReconiliationChallan", objException.Message)
        Finally
        End Try
    End Function
#End Region

#Region "Read Reconcile Challan"
    ''' <summary>
    ''' No result is ever assigned, so the call returns Nothing; its effect is to overwrite this
    ''' instance's fields. mliProposalID is a Long, so only a number can reach the WHERE clause.
    ''' </summary>
    Public Function GetReconciliationChallan(ByVal mliProposalID As Long, Optional ByVal SortOrder As String = "", Optional ByVal Orderby As SortOrderEnum = SortOrderEnum.ASCENDING)

        Dim objDataset As DataSet
        Dim msSQLString As String

        msSQLString = "SELECT  [Sr.No], ChallanId, ProposalID, ChallanNo, PaymentMode, " & vbCrLf & _
                           " DraftChqNo, BankName, BranchName, ChallanAmount, PaymentDate, " & vbCrLf & _
                           " ReconcileDate, DeptType"

        msSQLString = msSQLString & " FROM ELLANO_RECONCILCHALLAN WHERE ProposalID = " & mliProposalID

        'Only column names are accepted as the sort order
        If Not Regex.IsMatch(Trim(SortOrder), "^[\w\.\[\]]+(\s*,\s*[\w\.\[\]]+)*$") Then
            ' Example: "ChallanNo, PaymentDate" matches and is used as given. "ChallanNo DESC"
            ' fails because two names separated only by a space are not allowed, so the sort falls
            ' back to ChallanId. Trim is applied only for the test, and the untrimmed text is what
            ' gets appended.
            SortOrder = ""
        End If

        ' If Orderby equals neither ASCENDING nor DESCENDING, no ORDER BY is added and the row
        ' order is left to the database.
        If Len(Trim(SortOrder)) <> 0 Then
            If Orderby = SortOrderEnum.ASCENDING Then
                msSQLString = msSQLString & " order by " & SortOrder & " ASC"
            ElseIf Orderby = SortOrderEnum.DESCENDING Then
                msSQLString = msSQLString & " order by " & SortOrder & " DESC"
            End If
        Else
            If Orderby = SortOrderEnum.ASCENDING Then
                msSQLString = msSQLString & " order by ChallanId" & " ASC"
            ElseIf Orderby = SortOrderEnum.DESCENDING Then
                msSQLString = msSQLString & " order by ChallanId" & " DESC"
            End If
        End If

        Try
            objDataset = GetData(msSQLString, "", Nothing, "TCDataSource", Nothing)
            ' Only the first row is loaded into this instance. With the default sort that is
            ' the lowest ChallanId when ascending and the highest when descending. When no row
            ' matches, Rows(0) throws, and that error, like a failed query, is logged and passed
            ' on to the caller.
            Ini_ReconciliationChallan(objDataset.Tables(0).Rows(0))

        Catch objException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
                  "LORRETORReconciliationChallan ", "GetReconciliationChallan", objException.Message)
            Throw objException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The return type depends on the row count. Two or more rows give an array of
    ''' LORRETORReconChallan and exactly one row gives a single LORRETORReconChallan. With no rows,
    ''' Rows(0) throws, and nothing here catches it.
    ''' </summary>
    Public Function GetReconciliationChallanRecord(ByVal plFlag As Long, ByVal ParamArray pvFlagValue() As Object)
        Dim objDataset As DataSet
        Dim dtRow As DataRow
        Dim msSQLString As String
        Dim liCntr As Long

        Dim objReconciliationChallan As LORRETORReconChallan
        Dim objReconciliationChallans() As LORRETORReconChallan

        msSQLString = "SELECT  [Sr.No], ChallanId, ProposalID, ChallanNo, PaymentMode, " & vbCrLf & _
                            " DraftChqNo, BankName, BranchName, ChallanAmount, PaymentDate, " & vbCrLf & _
                            " ReconcileDate, DeptType"

        ' The ParamArray reaches the helper as a single array in its Object parameter, which
        ' indexes it late bound.
        msSQLString = msSQLString & " FROM ELLANO_RECONCILCHALLAN WHERE " & GetReconcilitionChallanSQLCondition(plFlag, pvFlagValue)

        objDataset = GetData(msSQLString, "", Nothing, "TCDataSource", Nothing)

        ' ReDim Preserve grows the array by one slot per row. liCntr starts at its default of 0,
        ' so three rows fill indices 0 to 2.
        If objDataset.Tables(0).Rows.Count > 1 Then
            For Each dtRow In objDataset.Tables(0).Rows
                ReDim Preserve objReconciliationChallans(liCntr)
                objReconciliationChallans(liCntr) = New LORRETORReconChallan

                With objReconciliationChallans(liCntr)
                    ' Columns are looked up by name; DataRow falls back to a case-insensitive
                    ' match, so "ChallanID" finds ChallanId. A DBNull in any column makes the
                    ' implicit conversion throw. The selected [Sr.No] column is never read.
                    .ChallanId = dtRow("ChallanID")
                    .ProposalID = dtRow("ProposalID")
                    .ChallanNo = dtRow("ChallanNo")
                    .PaymentMode = dtRow("PaymentMode")
                    .DraftChqNo = dtRow("DraftChqNo")
                    .BankName = dtRow("BankName")
                    .BranchName = dtRow("BranchName")
                    .DeptType = dtRow("DeptType")
                    .ChallanAmount = dtRow("ChallanAmount")
                    .PaymentDate = dtRow("PaymentDate")
                    .ReconcileDate = dtRow("ReconcileDate")
                End With
                liCntr = liCntr + 1
            Next
            dtRow = Nothing
            GetReconciliationChallanRecord = objReconciliationChallans
        Else
            ' This branch covers exactly one row, and that single object is returned rather than a
            ' one-element array.
            objReconciliationChallan = New LORRETORReconChallan
            dtRow = objDataset.Tables(0).Rows(0)
            With objReconciliationChallan
                .ChallanId = dtRow("ChallanID")
                .ProposalID = dtRow("ProposalID")
                .ChallanNo = dtRow("ChallanNo")
                .PaymentMode = dtRow("PaymentMode")
                .DraftChqNo = dtRow("DraftChqNo")
                .BankName = dtRow("BankName")
                .BranchName = dtRow("BranchName")
                .DeptType = dtRow("DeptType")
                .ChallanAmount = dtRow("ChallanAmount")
                .PaymentDate = dtRow("PaymentDate")
                .ReconcileDate = dtRow("ReconcileDate")
            End With
            dtRow = Nothing
            GetReconciliationChallanRecord = objReconciliationChallan
        End If
    End Function
#End Region

#Region "Initialize"
    ''' <summary>
    ''' Uses the same column-to-field mapping as GetReconciliationChallanRecord, but fills this
    ''' instance in place. It overwrites every field, and a DBNull in any column throws before the
    ''' remaining fields are set.
    ''' </summary>
    Friend Sub Ini_ReconciliationChallan(ByVal ayDataRow As DataRow)
        mlChallanId = ayDataRow("ChallanID")
        mlProposalID = ayDataRow("ProposalID")
        msChallanNo = ayDataRow("ChallanNo")
        msPaymentMode = ayDataRow("PaymentMode")
        msDraftChqNo = ayDataRow("DraftChqNo")
        msBankName = ayDataRow("BankName")
        msBranchName = ayDataRow("BranchName")
        msDeptType = ayDataRow("DeptType")
        mdChallanAmount = ayDataRow("ChallanAmount")
        mdtPaymentDate = ayDataRow("PaymentDate")
        mdtReconcileDate = ayDataRow("ReconcileDate")
    End Sub

#End Region

#Region "Update Reconciliation Challan"

    ''' <summary>
    ''' Every column, including ChallanId and ProposalID, is set from this instance's fields. With
    ''' the ProposalID flag, every challan of that proposal receives the same values. A failure
    ''' rolls back, logs, and rethrows. The function returns Nothing.
    ''' </summary>
    Public Function UpdateReconciliationChallan(ByVal plFlag As Long, ByVal ParamArray pvFlagValue() As Object)
        Dim mbCommitflag As Boolean
        Dim msSQLString As String

        Try

            mbCommitflag = BeginTrans("DataSource")
            msSQLString = "UPDATE ELLANO_RECONCILCHALLAN SET "
            msSQLString = msSQLString & _
                                           " ChallanId = " & CStr(mlChallanId) & "," & vbCrLf & _
                                           " ProposalID = " & CStr(mlProposalID) & "," & vbCrLf & _
                                           " ChallanNo = " & GetQuote(msChallanNo, False) & "," & vbCrLf & _
                                           " PaymentMode = " & GetQuote(msPaymentMode, False) & "," & vbCrLf & _
                                           " DraftChqNo = " & GetQuote(msDraftChqNo, False) & "," & vbCrLf & _
                                           " BankName = " & GetQuote(msBankName, False) & "," & vbCrLf & _
                                           " BranchName = " & GetQuote(msBranchName, False) & "," & vbCrLf & _
                                           " ChallanAmount = " & CStr(mdChallanAmount) & "," & vbCrLf & _
                                           " PaymentDate = " & GetQuote(mdtPaymentDate, False) & "," & vbCrLf & _
                                           " ReconcileDate = " & GetQuote(mdtReconcileDate, False) & "," & vbCrLf & _
                                           " DeptType = " & GetQuote(msDeptType, False)

            ' Example: flag 1 with values 7 and 3 gives "WHERE ProposalID = 7 AND ChallanID = 3".
            msSQLString = msSQLString & " WHERE " & GetReconcilitionChallanSQLCondition(plFlag, pvFlagValue)
            UpdateData(msSQLString, "TCDataSource", Nothing)
            CommitTrans(mbCommitflag, "DataSource")
        Catch objException As Exception
            RollBackTrans(mbCommitflag, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
                                  "LORRETORReconciliationChallan ", "UpdateReconiliationChallan", objException.Message)
            Throw objException
        Finally
        End Try

    End Function

#End Region

#Region "Condition Generator For Reconcile Challan Tables"
    ''' <summary>
    ''' Callers must pass one of the two FetchReconciliationChallanListbyCriteria values. For any
    ''' other flag, msSQLCondition stays Nothing and the statement ends with an empty WHERE.
    ''' </summary>
    Private Function GetReconcilitionChallanSQLCondition(ByVal plFlag As Long, ByVal pvFlagValue As Object) As String
        Dim msSQLCondition As String
        Select Case plFlag
            Case FetchReconciliationChallanListbyCriteria.ProposalIDwithChallanID
                ' CLng makes only whole numbers reach the SQL. It rounds halves to even, so 2.5
                ' becomes 2 and 3.5 becomes 4, and non-numeric text throws. Flag 1 needs at least
                ' two values, and fewer makes the indexing throw.
                msSQLCondition = "ProposalID = " & CLng(pvFlagValue(0))
                msSQLCondition = msSQLCondition & " AND ChallanID = " & CLng(pvFlagValue(1))
            Case FetchReconciliationChallanListbyCriteria.ProposalID
                msSQLCondition = "ProposalID = " & CLng(pvFlagValue(0))
        End Select
        GetReconcilitionChallanSQLCondition = msSQLCondition
    End Function
#End Region
    ''' <summary>
    ''' These numbers are what callers pass as plFlag; the Long parameter is compared against them
    ''' in the Select Case.
    ''' </summary>
    Public Enum FetchReconciliationChallanListbyCriteria
        ProposalIDwithChallanID = 1
        ProposalID = 2
    End Enum
End Class
