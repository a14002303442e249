Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class BPMST_BankMaster

#Region "Enum "
    ''' <summary>
    ''' Stored in the BankStatus column as its integer value: CreateBank and UpdateBank write CInt
    ''' of the field, and Ini_Process casts the column back.
    ''' </summary>
    Public Enum enBankStatus As Integer
        UnUsed = 0
        Used = 1
    End Enum
#End Region

#Region "Private Vars"
    ''' <summary>
    ''' Starts at 0 and is set by CreateBank from the id AddData returns, or by Ini_Process from a
    ''' loaded row. UpdateBank and Delete use it as their only WHERE key, so before either of those
    ''' runs this must name the intended row.
    ''' </summary>
    Private mlBankId As Long = 0
    Private msBankName As String
    Private penBankStatus As enBankStatus
    ''' <summary>
    ''' Only CreateBank writes OrgId. UpdateBank has no OrgId in its SET list, so changing this
    ''' property after creation does not reach the table.
    ''' </summary>
    Private miOrgId As Integer
    Private msCode As String
    Private msAlias As String

#End Region

#Region "Public Property"
    Public Property BankId() As Long
        Get
            Return mlBankId
        End Get
        Set(ByVal Value As Long)
            mlBankId = Value
        End Set
    End Property

    Public Property BankName() As String
        Get
            Return msBankName
        End Get
        Set(ByVal Value As String)
            msBankName = Value
        End Set
    End Property

    Public Property BankStatus() As enBankStatus
        Get
            Return penBankStatus
        End Get
        Set(ByVal Value As enBankStatus)
            penBankStatus = Value
        End Set
    End Property

    Public Property OrgId() As Integer
        Get
            Return miOrgId
        End Get
        Set(ByVal Value As Integer)
            miOrgId = Value
        End Set
    End Property

    Public Property Code() As String
        Get
            Return msCode
        End Get
        Set(ByVal Value As String)
            msCode = Value
        End Set
    End Property


    Public Property BankAlias() As String
        Get
            Return msAlias
        End Get
        Set(ByVal Value As String)
            msAlias = Value
        End Set
    End Property

#End Region

#Region "Public Functions"

    'Revision No     :   0.0
    'Name of Function    :   GetListOfBank()
    'Parameters          :   Optional Bank Id and Bank Name filters
    'Return              :   Table containing list of Banks
    'Date                :   12-MAY-2015
    'Purpose             :   Get list of Banks, filtered by plBankId and psBankName when given
    Public Function GetListOfBank(Optional ByVal plBankId As Long = 0, Optional ByVal psBankName As String = "") As DataTable
        Dim lsSelectQry As String
        Dim ldtSelectData As DataTable

        Try

            ' WHERE 1=1 lets each optional filter below be appended with a leading " And" whether
            ' or not the other filter is present.
            lsSelectQry = "SELECT * From BPMST_BankMaster WHERE 1=1"

            ' Zero or a negative id means no id filter. Example: plBankId = 5 and an empty name
            ' give "SELECT * From BPMST_BankMaster WHERE 1=1 And Bank_Id = 5 Order By Bank_Name
            ' ASC ".
            If plBankId > 0 Then lsSelectQry = lsSelectQry & " And Bank_Id = " & plBankId
            ' A name that is empty or only spaces adds no filter. Otherwise the quoted text is
            ' upper-cased and compared with Upper(Bank_Name), so the match ignores letter case.
            If Trim(psBankName) <> "" Then lsSelectQry = lsSelectQry & " And Upper(Bank_Name) like " & GetQuote(psBankName, False).ToUpper
            lsSelectQry = lsSelectQry & " Order By Bank_Name ASC "


            ' The query result is read from the first table of the DataSet that GetData returns.
            ldtSelectData = clsDataAccessFunctions.GetData(lsSelectQry, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' Return captures the table before Finally runs, so setting the local to Nothing there
            ' does not affect what the caller receives.
            Return ldtSelectData
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPMST_BankMaster", "GetListOfBank", ex.Message)
            ' Any failure is logged and yields Nothing instead of a table, so callers must test
            ' for Nothing before reading rows.
            Return Nothing
        Finally
            ldtSelectData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Loads one bank into this object's properties. It returns 1 when the query runs and -1 after
    ''' a logged exception, so the return value alone does not tell whether the id existed.
    ''' </summary>
    Public Function GetMyDetails(ByVal plBankId As Long) As Object
        Dim strSelect As String
        Dim objDs As DataSet

        Try
            '---------------- Get information about the Bank
            strSelect = "SELECT * From BPMST_BankMaster WHERE Bank_Id = " & plBankId
            objDs = clsDataAccessFunctions.GetData(strSelect, "", Nothing, "TCDataSource", Nothing)

            ' When no row matches, the properties keep their earlier values and the method still
            ' returns 1.
            If objDs.Tables(0).Rows.Count > 0 Then
                Ini_Process(objDs.Tables(0).Rows(0))
            End If
            Return 1

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPMST_BankMaster", "GetMyDetails", ex.Message)
            Return -1
        Finally
            objDs = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Copies one BPMST_BankMaster row into the properties. CStr, CLng and CInt throw on a NULL
    ''' column; the exception surfaces in the caller's Catch, e.g. GetMyDetails returns -1. Fields
    ''' assigned before the failing column keep their new values.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        BankId = CLng(pyDataRow("Bank_Id"))
        BankName = CStr(pyDataRow("Bank_Name"))
        ' CType to the enum accepts any integer, so a stored value other than 0 or 1 is kept as an
        ' unnamed enBankStatus value.
        BankStatus = CType(CInt(pyDataRow("BankStatus")), enBankStatus)
        OrgId = CInt(pyDataRow("OrgId"))
        Code = CStr(pyDataRow("Code"))
        BankAlias = CStr(pyDataRow("BankAlias"))

    End Sub

    '   Name of Function    :   CreateBank()
    '   Input Parameters    :   0
    '   Return              :   Bank_Id (>0 if created, 0 if failed)
    '   Date                :   12-MAY-2015
    '   Purpose             :   Insert record in table "BPMST_BankMaster"

    Public Function CreateBank() As Object
        Dim lblnTransStarted As Boolean
        Dim strSqlQuery As String

        Try
            Dim lblnIsSucesfullyExecuted As Boolean

            lblnTransStarted = BeginTrans("DataSource")

            ' Bank_Id is not in the column list; the new id comes back from AddData and is stored
            ' in mlBankId. The column order here must match the value order built on the next
            ' lines.
            strSqlQuery = "INSERT INTO BPMST_BankMaster(Bank_Name, BankStatus,OrgId,Code,BankAlias "
            strSqlQuery &= ")" & vbCrLf & "VALUES("
            strSqlQuery = strSqlQuery & GetQuote(msBankName, False) & "," & CInt(penBankStatus) & "," & miOrgId & "," & GetQuote(Code, False) & "," & GetQuote(BankAlias, False)
            strSqlQuery = strSqlQuery & ")" & vbCrLf

            ' Saving the new id here lets UpdateBank or Delete on the same object target the row
            ' just inserted.
            mlBankId = AddData(strSqlQuery, "BPMST_BankMaster", "TCDataSource", Nothing)
            lblnIsSucesfullyExecuted = True
            CommitTrans(lblnIsSucesfullyExecuted, "DataSource")

            Return mlBankId

        Catch ex As Exception
            Dim lblnIsRolledBack As Boolean = True
            RollBackTrans(lblnIsRolledBack, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPMST_BankMaster", "CreateBank", ex.Message)
            ' 0 tells callers the insert failed. If AddData threw, mlBankId still holds its value
            ' from before the call.
            Return 0
        Finally
        End Try
    End Function

    '   Name of Function    :   UpdateBank()
    '   Input Parameters    :   0
    '   Return              :   1 if updated, -1 if failed
    '   Date                :   12-MAY-2015
    '   Purpose             :   Update record in table "BPMST_BankMaster"

    Public Function UpdateBank() As Object
        Dim lblnTransStarted As Boolean
        Dim lblnIsSucesfullyExecuted As Boolean
        Dim strSqlQuery As String
        Try

            lblnTransStarted = BeginTrans("DataSource")
            ' Writes Bank_Name, BankStatus, Code and BankAlias from the current properties. OrgId
            ' is not part of the SET list.
            strSqlQuery = "UPDATE BPMST_BankMaster SET "
            strSqlQuery = strSqlQuery & " Bank_Name = " & GetQuote(msBankName, False)
            strSqlQuery = strSqlQuery & ",BankStatus=" & CInt(penBankStatus)
            strSqlQuery = strSqlQuery & ",Code=" & GetQuote(msCode, False)
            strSqlQuery = strSqlQuery & ",BankAlias=" & GetQuote(msAlias, False)
            ' The row is chosen by mlBankId alone, so BankId must be set by GetMyDetails,
            ' CreateBank or the property before calling.
            strSqlQuery = strSqlQuery & " WHERE Bank_Id = " & mlBankId

            UpdateData(strSqlQuery, "TCDataSource", Nothing)
            lblnIsSucesfullyExecuted = True
            CommitTrans(lblnIsSucesfullyExecuted, "DataSource")
            ' 1 is returned once UpdateData completes without an exception; -1 is returned after
            ' rollback and logging.
            Return 1


        Catch ex As Exception
            lblnIsSucesfullyExecuted = True
            RollBackTrans(lblnIsSucesfullyExecuted, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPMST_BankMaster", "UpdateBank", ex.Message)
            Return -1

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Removes the row whose Bank_Id equals mlBankId. It returns 1 on success and -1 on a logged
    ''' exception. The object's properties are left as they were.
    ''' </summary>
    Public Function Delete() As Object
        Dim lblnIsSucesfullyExecuted As Boolean
        Dim lsSQL As String

        Try
            ' The value from BeginTrans is kept and handed to both CommitTrans and RollBackTrans.
            lblnIsSucesfullyExecuted = BeginTrans("DataSource")

            lsSQL = "Delete From  BPMST_BankMaster where Bank_Id = " & mlBankId
            DeleteData(lsSQL, "TCDataSource", Nothing)

            CommitTrans(lblnIsSucesfullyExecuted, "DataSource")
            Return 1

        Catch ex As Exception
            RollBackTrans(lblnIsSucesfullyExecuted, "DataSource")
            ' Assigning to the function name sets the return value, so after logging the method
            ' ends and returns -1.
            Delete = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPMST_BankMaster", "Delete", ex.Message)
        Finally
        End Try

    End Function

#End Region

End Class
