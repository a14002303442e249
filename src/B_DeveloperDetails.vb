' Holds one developer record from table B_DeveloperDetails in private fields exposed as
' properties, and moves it to and from the database as SQL text built by string concatenation.
' Save checks that the PAN number is not already stored, inserts the row and keeps the key that
' AddData returns in DeveloperId; Update writes every field back to the row matching DeveloperId.
' The Get methods that load a record fill these same fields from the first row found through
' Ini_Process, so a caller loads first and then reads the properties, while GetFirmMemberDetails
' hands back its rows as a table. Failures are logged through clsFunctions.ErrorLog; Save and
' Update raise them again, the Get methods only log them.
Imports System
Imports System.Data.OleDb
Imports System.String
Imports RALNETEC.DataAccess
Imports System.Data.SqlClient

Public Class B_DeveloperDetails
   ''' <summary>
   ''' Key of the database row, filled by Save, by Ini_Process or through the property; Update uses
   ''' it in its Where clause, so it must be set before Update is called.
   ''' </summary>
   Private miDeveloperId As Int32
   Private msFirstName As String
   Private msMiddleName As String
   Private msLastName As String
   Private msPANCardNo As String
   Private msEmailId As String
   Private msAAdhaarCardNo As String
   Private msMobileNo As String
   Private msAddress As String
   ''' <summary>
   ''' Kept as an Integer and written into the SQL as bare digits, without quotes.
   ''' </summary>
   Private miPinCode As Integer
   Private msBankName As String
   Private msBranchName As String
   Private msAccountNo As String
   ''' <summary>
   ''' Written into the SQL unquoted, like the other numeric fields, and read back through
   ''' Ini_Process as the developer table's own Status column.
   ''' </summary>
   Private miStatus As Short
   Private miMemberType As Integer
   Private miSignOn As Integer

#Region "Public Properties"
   Public Property DeveloperId() As Int32
      Get
         Return miDeveloperId
      End Get
      Set(ByVal Value As Int32)
         miDeveloperId = Value
      End Set
   End Property

   Public Property FirstName() As String
      Get
         Return msFirstName
      End Get
      Set(ByVal Value As String)
         msFirstName = Value
      End Set
   End Property

   Public Property MiddleName() As String
      Get
         Return msMiddleName
      End Get
      Set(ByVal Value As String)
         msMiddleName = Value
      End Set
   End Property

   Public Property LastName() As String
      Get
         Return msLastName
      End Get
      Set(ByVal Value As String)
         msLastName = Value
      End Set
   End Property

   Public Property PANCardNo() As String
      Get
         Return msPANCardNo
      End Get
      Set(ByVal Value As String)
         msPANCardNo = Value
      End Set
   End Property

   Public Property AAdhaarCardNo() As String
      Get
         Return msAAdhaarCardNo
      End Get
      Set(ByVal Value As String)
         msAAdhaarCardNo = Value
      End Set
   End Property


   Public Property MobileNo() As String
      Get
         Return msMobileNo
      End Get
      Set(ByVal Value As String)
         msMobileNo = Value
      End Set
   End Property

   Public Property EmailId() As String
      Get
         Return msEmailId
      End Get
      Set(ByVal Value As String)
         msEmailId = Value
      End Set
   End Property

   Public Property Address() As String
      Get
         Return msAddress
      End Get
      Set(ByVal Value As String)
         msAddress = Value
      End Set
   End Property

   Public Property PinCode() As Integer
      Get
         Return miPinCode
      End Get
      Set(ByVal Value As Integer)
         miPinCode = Value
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


   Public Property BranchName() As String
      Get
         Return msBranchName
      End Get
      Set(ByVal Value As String)
         msBranchName = Value
      End Set
   End Property

   Public Property AccountNo() As String
      Get
         Return msAccountNo
      End Get
      Set(ByVal Value As String)
         msAccountNo = Value
      End Set
   End Property

   Public Property Status() As Short
      Get
         Return miStatus
      End Get
      Set(ByVal Value As Short)
         miStatus = Value
      End Set
   End Property

   Public Property MemberType() As Integer
      Get
         Return miMemberType
      End Get
      Set(ByVal Value As Integer)
         miMemberType = Value
      End Set
   End Property

   Public Property SignOn() As Integer
      Get
         Return miSignOn
      End Get
      Set(ByVal Value As Integer)
         miSignOn = Value
      End Set
   End Property

#End Region

#Region "Public Methods"

   ''' <summary>
   ''' Inserts the current field values as a new row. The PAN check runs first, so a duplicate
   ''' raises before any insert happens. It has no Return statement, so as an untyped Function it
   ''' gives back Nothing.
   ''' </summary>
   Public Function Save()
      Dim lsSQL As String
      Dim lblnValue As Boolean
      Try
         ' CheckForUnique compares PANCardNo without UPPER, unlike CheckPANUniqueKey, so whether
         ' letter case matters here depends on the database comparison rules.
         lblnValue = CheckForUnique("B_DeveloperDetails", "PANCardNo", Me.PANCardNo)
         If lblnValue = True Then
            Throw New Exception("'Unique Key PANCardNo")
         End If
         ' The column list and the value list must stay in the same order. For example, AccountNo
         ' comes before BankName in both, even though the fields are declared the other way round.
         ' Strings go through GetQuote, while the three numeric fields and the pin code are
         ' appended as digits.
         lsSQL = "Insert Into B_DeveloperDetails (" & _
                      "FirstName, " & _
                      "MiddleName, " & _
                      "LastName, " & _
                      "PANCardNo, " & _
                      "AAdhaarCardNo, " & _
                      "MobileNo, " & _
                      "EmailId, " & _
                      "Address, " & _
                      "PinCode, " & _
                      "AccountNo, " & _
                      "BankName, " & _
                      "BranchName, " & _
                      "Status, " & _
                      "MemberType, " & _
                      "SignOn ) " & _
                      " Values (" & _
                      clsFunctions.GetQuote(Me.msFirstName, False) & "," & _
                      clsFunctions.GetQuote(Me.msMiddleName, False) & "," & _
                      clsFunctions.GetQuote(Me.msLastName, False) & "," & _
                      clsFunctions.GetQuote(Me.msPANCardNo, False) & "," & _
                      clsFunctions.GetQuote(Me.msAAdhaarCardNo, False) & "," & _
                      clsFunctions.GetQuote(Me.msMobileNo, False) & "," & _
                      clsFunctions.GetQuote(Me.msEmailId, False) & "," & _
                      clsFunctions.GetQuote(Me.msAddress, False) & "," & _
                      Me.miPinCode & "," & _
                      clsFunctions.GetQuote(Me.msAccountNo, False) & "," & _
                      clsFunctions.GetQuote(Me.msBankName, False) & "," & _
                      clsFunctions.GetQuote(Me.msBranchName, False) & "," & _
                      Me.miStatus & "," & _
                      Me.miMemberType & "," & _
                      Me.miSignOn & _
                   ")"

         ' The value AddData returns is converted with CInt and kept as this object's DeveloperId,
         ' so a later Update targets the row just inserted.
         miDeveloperId = CInt(clsDataAccessFunctions.AddData(lsSQL.ToString, "B_DeveloperDetails", "DataSource", Nothing))
      Catch ex As Exception
         clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_DeveloperDetails", "Save", ex.Message)
         ' The Err object is filled from the caught exception, so this raises a new error with the
         ' same number, source and description for the caller.
         Err.Raise(Err.Number, Err.Source, Err.Description)
      End Try
   End Function

   ''' <summary>
   ''' Overwrites every column of the row whose DeveloperId equals miDeveloperId with the current
   ''' field values. It does not run the PAN check that Save does. If no id was ever set, the Where
   ''' clause reads DeveloperId=0.
   ''' </summary>
   Public Function Update()
      Dim lsSQL As String
      Try
         lsSQL = " Update B_DeveloperDetails Set " & _
                 "FirstName= " & clsFunctions.GetQuote(msFirstName, False) & ", " & _
                 "MiddleName=" & clsFunctions.GetQuote(msMiddleName, False) & ", " & _
                 "LastName=" & clsFunctions.GetQuote(msLastName, False) & ", " & _
                 "PANCardNo=" & clsFunctions.GetQuote(msPANCardNo, False) & ", " & _
                 "AAdhaarCardNo=" & clsFunctions.GetQuote(msAAdhaarCardNo, False) & ", " & _
                 "MobileNo=" & clsFunctions.GetQuote(msMobileNo, False) & ", " & _
                 "EmailId=" & clsFunctions.GetQuote(msEmailId, False) & ", " & _
                 "Address=" & clsFunctions.GetQuote(msAddress, False) & ", " & _
                 "PinCode=" & miPinCode & ", " & _
                 "AccountNo=" & clsFunctions.GetQuote(msAccountNo, False) & ", " & _
                 "BankName=" & clsFunctions.GetQuote(msBankName, False) & ", " & _
                 "BranchName=" & clsFunctions.GetQuote(msBranchName, False) & ", " & _
                 "MemberType=" & miMemberType & ", " & _
                 "SignOn=" & miSignOn & ", " & _
                 "Status=" & miStatus
         ' The filter is appended on its own; without it the statement would change every row in
         ' the table.
         lsSQL = lsSQL & " Where DeveloperId=" & miDeveloperId
         clsDataAccessFunctions.UpdateData(lsSQL.ToString, "DataSource", Nothing)
      Catch ex As Exception
         clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_DeveloperDetails", "Update", ex.Message)
         ' Passes the caught exception on to the caller after logging it.
         Throw ex
      Finally
         lsSQL = Nothing
      End Try

   End Function


   ''' <summary>
   ''' Fills this object's fields from the row with the given id. If no row matches, or the query
   ''' fails, the fields keep their previous values and the caller cannot tell which of these
   ''' happened. The result is always Nothing.
   ''' </summary>
   Public Function GetDeveloperDetailById(ByVal piDeveloperId As Integer)
      Dim lsSQL As String
      Dim lotempDataRow As DataTable
      Try
         lsSQL = "Select  DeveloperId, FirstName, MiddleName, LastName, PANCardNo, AAdhaarCardNo, MobileNo, EmailId, Address, PinCode, AccountNo, BankName, BranchName, Status, MemberType, SignOn  From B_DeveloperDetails Where DeveloperId=" & piDeveloperId
         ' If several rows share the id, this ordering decides which one Ini_Process reads: the
         ' first by name.
         lsSQL += " order by FirstName, MiddleName, LastName Asc "

         ' GetData returns a DataSet, and only its first table is used.
         lotempDataRow = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", Nothing).Tables(0)
         ' Guards the empty result, since Rows(0) on an empty table would throw.
         If lotempDataRow.Rows.Count > 0 Then
            Ini_Process(lotempDataRow.Rows(0))
         End If
      Catch ex As Exception
         clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_DeveloperDetails", "GetFirmDetailById", ex.Message)
      Finally
         lsSQL = Nothing
         lotempDataRow = Nothing
      End Try

   End Function

   Public Function GetDeveloperDetailByPAN(ByVal psPanNo As String)
      Dim lsSQL As String
      Dim lotempDataRow As DataTable
      Try
         ' UPPER on both sides makes the match ignore letter case, so "ab12" finds a stored
         ' "AB12". Single quotes are doubled so the value stays inside the literal: x'y becomes
         ' x''y.
         lsSQL = "Select  DeveloperId, FirstName, MiddleName, LastName, PANCardNo, AAdhaarCardNo, MobileNo, EmailId, Address, PinCode, AccountNo, BankName, BranchName, Status, MemberType, SignOn  From B_DeveloperDetails Where UPPER(PANCardNo)= UPPER('" & Microsoft.VisualBasic.Strings.Replace(psPanNo, "'", "''") & "')"
         lotempDataRow = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", Nothing).Tables(0)
         If lotempDataRow.Rows.Count > 0 Then
            Ini_Process(lotempDataRow.Rows(0))
         End If
      Catch ex As Exception
         clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_DeveloperDetails", "GetFirmDetailById", ex.Message)
      Finally
         lsSQL = Nothing
         lotempDataRow = Nothing
      End Try

   End Function
   ''' <summary>
   ''' Returns every developer linked to the firm through B_Firm_DeveloperMapping, ordered by
   ''' DeveloperId. Both tables have a Status column, so the developer's is returned as Status and
   ''' the mapping's as MemberFirmStatus. On failure the error is logged and the function result,
   ''' never assigned, is Nothing.
   ''' </summary>
   Public Function GetFirmMemberDetails(ByVal piFirmId As Integer) As DataTable
      Dim lsSQL As String
      Dim lotempDataRow As DataTable
      Try
         lsSQL = "Select  FD.DeveloperId as DeveloperId, FirstName, MiddleName, LastName, PANCardNo, AAdhaarCardNo, MobileNo, EmailId, Address, PinCode, AccountNo, BankName, BranchName, FD.Status as Status , DM.Status as MemberFirmStatus, MemberType, SignOn  From B_DeveloperDetails FD Inner join  B_Firm_DeveloperMapping DM On DM.DeveloperId=FD.DeveloperId Where DM.FirmId=" & piFirmId
         lsSQL += " order by FD.DeveloperId Asc "

         lotempDataRow = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", Nothing).Tables(0)
         ' The table is assigned to the function name before the Finally block clears the local,
         ' so the caller still receives it.
         GetFirmMemberDetails = lotempDataRow
      Catch ex As Exception
         clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_DeveloperDetails", "GetFirmMemberDetails", ex.Message)
      Finally
         lsSQL = Nothing
         lotempDataRow = Nothing
      End Try
   End Function

   ''' <summary>
   ''' Runs the same join as GetFirmMemberDetails, narrowed to one SignOn value. Instead of
   ''' returning rows, it loads only the match with the lowest DeveloperId into this object. With no
   ''' match, the fields stay unchanged.
   ''' </summary>
   Public Function GetAuthorizeFirmMember(ByVal piFirmId As Integer, ByVal piSignOn As Integer)
      Dim lsSQL As String
      Dim lotempDataRow As DataTable
      Try
         ' The row passed to Ini_Process carries the developer's Status under the alias Status,
         ' which is the column Ini_Process reads.
         lsSQL = "Select  FD.DeveloperId as DeveloperId, FirstName, MiddleName, LastName, PANCardNo, AAdhaarCardNo, MobileNo, EmailId, Address, PinCode, AccountNo, BankName, BranchName, FD.Status as Status , DM.Status as MemberFirmStatus, MemberType, SignOn  From B_DeveloperDetails FD Inner join  B_Firm_DeveloperMapping DM On DM.DeveloperId=FD.DeveloperId Where DM.FirmId=" & piFirmId & " And SignOn=" & piSignOn
         lsSQL += " order by FD.DeveloperId Asc "

         lotempDataRow = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", Nothing).Tables(0)
         If lotempDataRow.Rows.Count > 0 Then
            Ini_Process(lotempDataRow.Rows(0))
         End If
      Catch ex As Exception
         clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_DeveloperDetails", "GetAuthorizeFirmMember", ex.Message)
      Finally
         lsSQL = Nothing
         lotempDataRow = Nothing
      End Try
   End Function

#End Region

#Region "Private Methods"
   ''' <summary>
   ''' Copies the columns by name into the properties through implicit conversion from Object. Every
   ''' listed column must be present in the row. A DBNull value cannot be converted to String or
   ''' Integer, so each column must hold a value. Callers here pass only the first row of a result.
   ''' </summary>
   Friend Sub Ini_Process(ByVal pyDataRow As DataRow)

      DeveloperId = pyDataRow("DeveloperId")
      FirstName = pyDataRow("FirstName")
      MiddleName = pyDataRow("MiddleName")
      LastName = pyDataRow("LastName")
      PANCardNo = pyDataRow("PANCardNo")
      AAdhaarCardNo = pyDataRow("AAdhaarCardNo")
      MobileNo = pyDataRow("MobileNo")
      EmailId = pyDataRow("EmailId")
      Address = pyDataRow("Address")
      PinCode = pyDataRow("PinCode")
      BankName = pyDataRow("BankName")
      BranchName = pyDataRow("BranchName")
      AccountNo = pyDataRow("AccountNo")
      Status = pyDataRow("Status")
      MemberType = pyDataRow("MemberType")
      SignOn = pyDataRow("SignOn")

   End Sub

   ''' <summary>
   ''' Returns True when any stored PAN equals the given one, ignoring letter case. It has no Try
   ''' block, so database errors reach the caller directly.
   ''' </summary>
   Public Function CheckPANUniqueKey(ByVal psPanCardNo As String) As Boolean
      Dim lsSQL As String
      lsSQL = " Select PANCardNo From B_DeveloperDetails Where UPPER(PANCardNo)=UPPER('" & Microsoft.VisualBasic.Strings.Replace(psPanCardNo, "'", "''") & "')"
      Dim lrsFirmData As DataTable
      lrsFirmData = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0)
      lsSQL = Nothing
      If lrsFirmData.Rows.Count > 0 Then
         Return True
      Else
         Return False
      End If
   End Function

   ''' <summary>
   ''' Returns True when the value already exists in the column, meaning it is taken. The table and
   ''' column names are inserted as given, and only the value is quoted with its single quotes
   ''' doubled. For example, ("B_DeveloperDetails", "PANCardNo", "AB'1") produces Select PANCardNo
   ''' From B_DeveloperDetails Where PANCardNo='AB''1'.
   ''' </summary>
   Private Function CheckForUnique(ByVal psTableName As String, ByVal psColumnNames As String, ByVal psValues As String) As Boolean
      Dim lrsData As DataTable
      Dim lsSQL As String
      lsSQL = " Select " & psColumnNames & " From " & psTableName & " Where " & psColumnNames & "='" & Microsoft.VisualBasic.Strings.Replace(psValues, "'", "''") & "'"
      lrsData = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0)
      lsSQL = Nothing
      If lrsData.Rows.Count > 0 Then
         Return True
      Else
         Return False
      End If
   End Function

#End Region

#Region "End"

#End Region
End Class
