' Holds the settings of one Proposal_Config row: a prefix, a current count, a location, a type, a
' date range and a department. Create inserts them as a new row inside a transaction. It returns
' the key given back by AddData, or 0 when any step throws.
Imports System
Imports System.Array
Imports System.Enum

Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsDataAccessDAL
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.HRMS.Payroll

Public Class Proposal_Config
	''' <summary>
	''' Row key: Create neither writes it nor stores the returned key here, so ConfigID stays as set
	''' by the caller.
	''' </summary>
	Private mlConfigID As Long = 0
	Private msPrefix As String
	Private mlCurrentIncount As Long = 0
	Private mlLocId As Long = 0
	Private miType As Integer = 0
	''' <summary>
	''' Both dates start at the same fixed literal, so Create writes that date for any bound left
	''' unset.
	''' </summary>
	Private mdtFromDate As Date = #1/1/1900#
	Private mdtToDate As Date = #1/1/1900#
	Private mlDeptID As Long = 0
       Public Property ConfigID() As Long
           Get
               Return mlConfigID
           End Get
           Set(ByVal Value As Long)
               mlConfigID = Value
           End Set
       End Property
       Public Property Prefix() As String
           Get
               Return msPrefix
           End Get
           Set(ByVal Value As String)
               msPrefix = Value
           End Set
       End Property
       Public Property CurrentIncount() As Long
           Get
               Return mlCurrentIncount
           End Get
           Set(ByVal Value As Long)
               mlCurrentIncount = Value
           End Set
       End Property
       Public Property LocId() As Long
           Get
               Return mlLocId
           End Get
           Set(ByVal Value As Long)
               mlLocId = Value
           End Set
       End Property
       Public Property Type() As Integer
           Get
               Return miType
           End Get
           Set(ByVal Value As Integer)
               miType = Value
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
       Public Property DeptID() As Long
           Get
               Return mlDeptID
           End Get
           Set(ByVal Value As Long)
               mlDeptID = Value
           End Set
       End Property

       ''' <summary>
       ''' Returns Object: the value from AddData on success, or 0 after rollback and logging on
       ''' failure, with no exception reaching the caller.
       ''' </summary>
       Public Function Create() As Object
           Dim bTrans As Boolean
           Dim sSql As String
           Try
               ' The flag from BeginTrans is passed on unchanged to CommitTrans and RollBackTrans.
               bTrans = BeginTrans("DataSource")

               sSql = "INSERT INTO Proposal_Config ( " & _
                   "Prefix," & _
                   "CurrentIncount," & _
                   "LocId," & _
                   "Type," & _
                   "FromDate," & _
                   "ToDate," & _
                   "DeptID  "
               sSql = sSql & ")" & vbCrLf & " VALUES ( "
               sSql = sSql & "" & clsFunctions.GetQuote(Prefix) & ", "
               ' CurrentIncount and DeptID go in as bare numbers, while LocId and Type are first
               ' turned into strings with CStr and then quoted; for example, Type 3 reaches
               ' GetQuote as the string "3".
               sSql = sSql & "" & CurrentIncount & ","
               sSql = sSql & "" & clsFunctions.GetQuote(CStr(LocId)) & "," & vbCrLf
               sSql = sSql & "" & clsFunctions.GetQuote(CStr(Type)) & ","
               ' Both dates are handed to GetQuote without any formatting in this method.
               sSql = sSql & "" & clsFunctions.GetQuote(FromDate) & "," & vbCrLf
               sSql = sSql & "" & clsFunctions.GetQuote(ToDate) & ","
               sSql = sSql & "" & DeptID
               sSql = sSql & " ) " & vbCrLf
               ' Assigning to the function name sets the return value. If CommitTrans then throws,
               ' the Catch block overwrites it with 0.
               Create = AddData(sSql, "Proposal_Config", "TCDataSource")
               CommitTrans(bTrans, "DataSource")
           Catch ex As Exception
               RollBackTrans(bTrans, "DataSource")
               Create = 0
               ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Proposal_Config", "Create", ex.Message)
           End Try
       End Function

   End Class
