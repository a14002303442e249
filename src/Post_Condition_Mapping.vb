' Reads and writes rows of the Post_Condition_Mapping table, each linking an organisation,
' department, designation and post to a condition text, with one instance holding a single row in
' its six private fields. GetMyDetail fetches a row by ID and copies it into the fields through
' Ini_Process, while GetList returns a filtered DataSet without touching the instance. Save
' inserts the current fields and keeps the value returned by AddData as ID. Update writes the
' fields back to the row whose key is the current ID, so ID must be set first, by GetMyDetail,
' Save or the property. Delete works from its argument alone.
Imports System
Imports System.Data

Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsDataAccessDAL
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.HRMS.Payroll
Public Class Post_Condition_Mapping
    ''' <summary>
    ''' Row key, filled by Ini_Process or Save and used by Update in its WHERE clause, while Save
    ''' leaves it out of the INSERT column list.
    ''' </summary>
    Private miID As Integer
    Private miOrgID As Integer
    Private miDeptID As Integer
    Private miDesignID As Integer
    Private miPostID As Integer
    ''' <summary>
    ''' Condition text: unlike the numeric fields it passes through clsFunctions.GetQuote before it
    ''' is placed into any SQL here.
    ''' </summary>
    Private msCondition As String

    ' *********************************************************************************
    ' Properties
    ' *********************************************************************************		
    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal Value As Integer)
            miID = Value
        End Set
    End Property
    Public Property OrgID() As Integer
        Get
            Return miOrgID
        End Get
        Set(ByVal Value As Integer)
            miOrgID = Value
        End Set
    End Property
    Public Property DeptID() As Integer
        Get
            Return miDeptID
        End Get
        Set(ByVal Value As Integer)
            miDeptID = Value
        End Set
    End Property
    Public Property DesignID() As Integer
        Get
            Return miDesignID
        End Get
        Set(ByVal Value As Integer)
            miDesignID = Value
        End Set
    End Property
    Public Property PostID() As Integer
        Get
            Return miPostID
        End Get
        Set(ByVal Value As Integer)
            miPostID = Value
        End Set
    End Property
    Public Property Condition() As String
        Get
            Return msCondition
        End Get
        Set(ByVal Value As String)
            msCondition = Value
        End Set
    End Property


    ' ********************************************************************************************
    'Description: loads the Post_Condition_Mapping record with the given ID into the properties
    'Parameters: piID
    '********************************************************************************************
    Public Function GetMyDetail(ByVal piID As Integer)
        Dim sFields, sSql As String
        Dim oDataSet As DataSet
        Try
            sFields = "ID, OrgID, DeptID, DesignID,PostID, Condition "
            ' The integer ID is concatenated directly, and only the first returned row is used.
            sSql = "select " & sFields & " from Post_Condition_Mapping where ID=" & piID
            oDataSet = GetData(sSql, , , "TCDataSource")
            ' When no row matches, the properties keep whatever values they held before, and the
            ' caller gets no sign of it since the function returns Nothing either way.
            If oDataSet.Tables(0).Rows.Count > 0 Then
                Ini_Process(oDataSet.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "Post_Condition_Mapping", "GetMyDetail", ex.Message)
            ' Throw without an argument rethrows the same exception after logging, so the caller
            ' still sees the failure with its original stack trace.
            Throw
        Finally
            sSql = Nothing
            oDataSet = Nothing
        End Try
    End Function
    ' ********************************************************************************************
    'Description: This function returns  records from the Post_Condition_Mapping table
    'Returns    : a dataset
    'Arguments  : piOrgID, and optional filters on department, designation, post and condition
    '********************************************************************************************
    Public Function GetList(ByVal piOrgID As Integer, Optional ByVal piDeptID As Integer = 0, Optional ByVal piDesignID As Integer = 0, Optional ByVal piPostID As Integer = 0, Optional ByVal psCondition As String = "") As DataSet
        Dim sSql As String
        Dim pdsPost_Condition_Mappings As New DataSet
        Try
            sSql = "select ID, OrgID, DeptID, DesignID,PostID, Condition  " & _
                "from Post_Condition_Mapping  where OrgID = " & piOrgID
            ' OrgID is always filtered, even when it is 0, but the other numeric filters are added
            ' only for values above 0, so 0 or a negative number means no filter on that column.
            If piDeptID > 0 Then sSql = sSql & " AND DeptID = " & piDeptID
            If piDesignID > 0 Then sSql = sSql & " AND DesignID = " & piDesignID
            If piPostID > 0 Then sSql = sSql & " AND PostID = " & piPostID
            ' A condition of only spaces counts as empty. Otherwise the quoted text is placed
            ' inside an IN list rather than compared with =.
            If Trim(psCondition) <> "" Then
                sSql = sSql & " AND Condition in (" & clsFunctions.GetQuote(psCondition) & ")"
            End If
            pdsPost_Condition_Mappings = GetData(sSql, , , "TCDataSource")
            GetList = pdsPost_Condition_Mappings
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "Post_Condition_Mapping", "GetList", ex.Message)
            Throw
        Finally
            ' Clearing the local in Finally leaves the return value intact, because GetList was
            ' already assigned its own reference to the DataSet.
            pdsPost_Condition_Mappings = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The row must carry all six columns under these names. A DBNull in any of them makes the
    ''' conversion throw. When called from GetMyDetail, that exception is logged and rethrown
    ''' there, and some properties may already have been set.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        ID = pyDataRow("ID")
        OrgID = pyDataRow("OrgID")
        DeptID = pyDataRow("DeptID")
        DesignID = pyDataRow("DesignID")
        PostID = pyDataRow("PostID")
        Condition = pyDataRow("Condition")
    End Sub
    ' ********************************************************************************************
    'Description:Save in Post_Condition_Mapping data 
    '********************************************************************************************
    Public Function Save()
        Dim bTrans As Boolean
        Dim sSql As String

        Try
            ' bTrans receives the result of BeginTrans, but the commit and rollback calls below
            ' pass True instead of it.
            bTrans = BeginTrans("DataSource")
            ' For New Post_Condition_Mapping insert data    
            sSql = "INSERT INTO Post_Condition_Mapping(OrgID, DeptID, DesignID, PostID, Condition)"
            sSql = sSql & " VALUES ("
            sSql = sSql & "" & miOrgID & ","
            sSql = sSql & "" & miDeptID & ","
            sSql = sSql & "" & miDesignID & ","
            sSql = sSql & "" & miPostID & ","
            ' Only the condition is quoted; the four numeric fields go in as bare numbers.
            sSql = sSql & "" & clsFunctions.GetQuote(msCondition) & ""
            sSql = sSql & ")"
            miID = AddData(sSql.ToString, "Post_Condition_Mapping", "TCDataSource")
            CommitTrans(True, "DataSource")
            Return miID
        Catch ex As Exception
            ' If AddData throws, miID keeps its previous value. If the commit throws afterwards,
            ' miID already holds the new key even though 0 is returned.
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "Post_Condition_Mapping", "Save", ex.Message)
            ' A failed save is reported by returning 0 rather than by an exception, so callers
            ' have to test the result.
            Return 0
        Finally
        End Try
    End Function


    ' ********************************************************************************************
    'Description:update the Post_Condition_Mapping record with the current ID
    '********************************************************************************************
    Public Function Update()
        Dim sSql As String
        Try
            ' The result of BeginTrans is discarded here, and CommitTrans and RollBackTrans get
            ' True.
            BeginTrans("DataSource")
            sSql = "UPDATE Post_Condition_Mapping SET "
            sSql = sSql & " OrgID = " & miOrgID & "," & vbCrLf
            sSql = sSql & " DeptID = " & miDeptID & "," & vbCrLf
            sSql = sSql & " DesignID = " & miDesignID & "," & vbCrLf
            sSql = sSql & " PostID = " & miPostID & "," & vbCrLf
            sSql = sSql & " Condition = " & clsFunctions.GetQuote(msCondition)
            ' Every column is rewritten from the fields, so any numeric property never set writes
            ' 0. With ID still 0, the WHERE clause targets ID 0.
            sSql = sSql & " WHERE ID = " & miID
            UpdateData(sSql, "TCDataSource")
            CommitTrans(True, "DataSource")
            Return True
        Catch ex As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "Post_Condition_Mapping", "Update", ex.Message)
            ' Failure is reported as False after rollback and logging, without rethrowing.
            Return False
        Finally
            sSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes by the given key, not by the instance's ID, and runs without a transaction. On
    ''' failure it only logs, so the caller cannot tell a failed delete from a successful one
    ''' because the function returns Nothing in both cases.
    ''' </summary>
    Public Function Delete(ByVal piId As Integer)
        Dim sSql As String
        Try
            sSql = "Delete FROM Post_Condition_Mapping Where ID = " & piId
            DeleteData(sSql, "DataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS ", "Post_Condition_Mapping", "Delete", ex.Message)
        End Try
    End Function
End Class
