' Holds the program's numeric error codes and turns any code into display text. It also puts a
' data-access layer and a security helper behind short module-level calls. GetErrorMessage is a
' plain lookup: named codes 1 to 46 and bare numbers in the 6001 to 6151 range each map to a fixed
' sentence, and anything else gets the generic unknown text. The three transaction functions all
' pass the same "DataSource" name, so a begin, commit or rollback made through them acts on one
' source. Encrypt and Decrypt share a single Security instance held at module level.
Option Strict Off
Option Explicit On
Imports RALNETEC.DataAccess
Module ModVariables
	
	''' <summary>
	''' Each code must keep a distinct value, because GetErrorMessage takes the first Case that
	''' matches and a second constant with the same value would make its message unreachable. The
	''' named codes run without gaps from 1 to 46 across the groups below, so a new code should take
	''' the next free number and get its own Case.
	''' </summary>
	Public Const ERROR_UNKNOWN As Integer = 1
	Public Const ERROR_NO_SUCH_LOCATION_EXIST As Integer = 2
	Public Const ERROR_NO_SUCH_ORGANISATION As Integer = 3
	Public Const ERROR_NO_SUCH_CONSTITUENCYTYPE As Integer = 4
	Public Const ERROR_DUPLICATE_NAME As Integer = 5
	Public Const ERROR_DUPLICATE_SHORTNAME As Integer = 6
	Public Const ERROR_NO_SUCH_BUDGET As Integer = 7
	Public Const ERROR_NO_SUCH_CATEGORY_EXIST As Integer = 8
	Public Const ERROR_NO_SUCH_DEPARTMENT_EXIST As Integer = 9
	Public Const ERROR_NO_SUCH_DESIGNATION_EXIST As Integer = 10
	Public Const ERROR_NO_SUCH_PERSON_EXIST As Integer = 11
	Public Const ERROR_NO_SUCH_USER As Integer = 12
	Public Const ERROR_REFERENCE_WITH_EXISTING_DEPARTMENT As Integer = 13
	Public Const ERROR_REFERENCE_WITH_EXISTING_PERSON As Integer = 14
	Public Const ERROR_NO_SUCH_PARENT_DEPARTMENT_EXIST As Integer = 15
	Public Const ERROR_WRONG_USERNAME As Integer = 16
	Public Const ERROR_WRONG_PASSWORD As Integer = 17
	Public Const ERROR_DUPLICATE_RELIGIONNAME As Integer = 18
	Public Const ERROR_NO_SUCH_ROLE As Integer = 19
	Public Const ERROR_NO_SUCH_OFFICE As Integer = 20
	Public Const ERROR_NO_SUCH_CLASS As Integer = 21
	Public Const ERROR_NO_SUCH_PAYCOMMISSION As Integer = 22
	Public Const ERROR_REFERENCE_WITH_DEPARTMENTEXAM As Integer = 23
	Public Const ERROR_REFERENCE_WITH_DESIGNATION As Integer = 24
	Public Const ERROR_REFERENCE_WITH_PARENTRECORD As Integer = 25
	Public Const ERROR_REFERENCE_WITH_DEPUTATION As Integer = 26
	Public Const ERROR_REFERENCE_WITH_PARENTCATEGORY As Integer = 27
	Public Const ERROR_REFERENCE_WITH_GIS As Integer = 28
	Public Const ERROR_REFERENCE_WITH_GPFSeries As Integer = 29
	Public Const ERROR_REFERENCE_WITH_HOLIDAY As Integer = 30
	Public Const ERROR_REFERENCE_WITH_PAYCOMMISSION As Integer = 31
	Public Const ERROR_REFERENCE_WITH_QUALIFICATION As Integer = 32
	Public Const ERROR_REFERENCE_WITH_RELIGION As Integer = 33
	Public Const ERROR_REFERENCE_WITH_SCALE As Integer = 34
	Public Const ERROR_REFERENCE_WITH_EXISTING_STREAM As Integer = 35
	Public Const ERROR_REFERENCE_WITH_CONSOLEGROUP As Integer = 36
	Public Const ERROR_REFERENCE_WITH_CONSTITUENCYMEMBER As Integer = 37
    Public Const ERROR_REFERENCE_WITH_EXISTING_LOCATION As Integer = 38
    Public Const ERROR_REFERENCE_WITH_EXAMDETAILS As Integer = 39
    Public Const ERROR_REFERENCE_WITH_BUDGETTYPE As Integer = 40
    Public Const ERROR_REFERENCED_EITH_RELEGION_CASTE As Integer = 41


    ''' <summary>
    ''' These four continue the numbering at 42, straight after 41. Code 42 returns nearly the same
    ''' sentence as code 34, differing only by a final full stop, so the two cannot be told apart
    ''' from the text alone.
    ''' </summary>
    Public Const ERROR_REFFERED_WITH_SCALE As Integer = 42
    Public Const ERROR_REFFERED_WITH_COURTENAME As Integer = 43
    Public Const ERROR_REFFERED_WITH_EMPLOYEE As Integer = 44
    Public Const ERROR_REFFERED_WITH_DEPARTMENTHEAD As Integer = 45

    ''' <summary>
    ''' Code 46 is the highest named value. The 6000-range codes handled in GetErrorMessage have no
    ''' constants and are matched by literal number.
    ''' </summary>
    Public Const ERROR_DUPLICATE_CODE As Integer = 46

	''' <summary>
	''' Created once for the module and shared by Encrypt and Decrypt, so both go through the same
	''' helper object rather than each building its own.
	''' </summary>
	Dim ayCoUtility As New CoUtility.Security
	
	''' <summary>
	''' The Long argument is compared with the Integer constants by widening, so any whole number
	''' can be passed. For example, 5 returns "Name already exist", while 47 or 6015 match no Case
	''' and fall to Case Else, returning the same "UnKnown Error" text as code 1. If anything inside
	''' the Try throws, the empty Catch swallows it and the function returns Nothing instead of a
	''' string.
	''' </summary>
	Public Function GetErrorMessage(ByVal ErrNo As Long) As String
		Try
		
		Select Case ErrNo
			
			Case ERROR_UNKNOWN 
				GetErrorMessage = "UnKnown Error"
				
			Case ERROR_NO_SUCH_LOCATION_EXIST
				GetErrorMessage = "No Such Location exist"
				
			Case ERROR_NO_SUCH_ORGANISATION
				GetErrorMessage = "No Such Organisation Present"
				
			Case ERROR_NO_SUCH_CONSTITUENCYTYPE
				GetErrorMessage = "No such Constituency type present"
				
			Case ERROR_DUPLICATE_NAME
				GetErrorMessage = "Name already exist"
				
			Case ERROR_DUPLICATE_SHORTNAME
				GetErrorMessage = "Shortname already exist"
				
			Case ERROR_NO_SUCH_BUDGET
				GetErrorMessage = "No such budget type present"
				
			Case ERROR_NO_SUCH_CATEGORY_EXIST
				GetErrorMessage = "No such category exist"
				
			Case ERROR_NO_SUCH_DEPARTMENT_EXIST
				GetErrorMessage = "No such department exist"
				
			Case ERROR_NO_SUCH_DESIGNATION_EXIST
				GetErrorMessage = "No such designation exist"
				
			Case ERROR_NO_SUCH_PERSON_EXIST
				GetErrorMessage = "No such person exist"
				
			Case ERROR_NO_SUCH_USER
				GetErrorMessage = "No such user exist"
				
			Case ERROR_REFERENCE_WITH_EXISTING_DEPARTMENT
				GetErrorMessage = "Reference with department"
				
			Case ERROR_REFERENCE_WITH_EXISTING_PERSON
				GetErrorMessage = "Reference with Person"
				
			Case ERROR_NO_SUCH_PARENT_DEPARTMENT_EXIST
				GetErrorMessage = "No Such Parent Department"
				
			Case ERROR_WRONG_USERNAME
				GetErrorMessage = "Invalid user"
				
			Case ERROR_WRONG_PASSWORD
				GetErrorMessage = "Invalid Password"
				
			Case ERROR_DUPLICATE_RELIGIONNAME
				GetErrorMessage = "Duplicate Religion Name"
				
			Case ERROR_NO_SUCH_ROLE
				GetErrorMessage = "No such Role Present"
				
			Case ERROR_NO_SUCH_OFFICE
				GetErrorMessage = "No such Office Present"
				
			Case ERROR_NO_SUCH_CLASS
				GetErrorMessage = "No such Class Present"
				
			Case ERROR_NO_SUCH_PAYCOMMISSION
				GetErrorMessage = "No such Pay Commission Present"
				
			Case ERROR_REFERENCE_WITH_DEPARTMENTEXAM
				GetErrorMessage = "Cannot delete desiganation as there is a Reference with the DepartmentExam"
				
			Case ERROR_REFERENCE_WITH_DESIGNATION
				GetErrorMessage = "Cannot delete desiganation as there is aReference with the existing designation"
				
			Case ERROR_REFERENCE_WITH_PARENTRECORD
				GetErrorMessage = "Cannot delete department as there is a reference with parent department"
				
			Case ERROR_REFERENCE_WITH_DEPUTATION
				GetErrorMessage = "Cannot delete department as there is a reference with deputation"
				
			Case ERROR_REFERENCE_WITH_PARENTCATEGORY
				GetErrorMessage = "Cannot delete category as there is a reference with parent category"
				
			Case ERROR_REFERENCE_WITH_GIS
				GetErrorMessage = "Cannot delete record as there is a reference with GIS"
				
			Case ERROR_REFERENCE_WITH_GPFSeries
				GetErrorMessage = "Cannot delete record as there is a reference with GPFSeries"
				
			Case ERROR_REFERENCE_WITH_HOLIDAY
				GetErrorMessage = "Cannot delete record as there is a reference with Holiday"
				
			Case ERROR_REFERENCE_WITH_PAYCOMMISSION
				GetErrorMessage = "Cannot delete record as there is a reference with PayCommission"
				
			Case ERROR_REFERENCE_WITH_QUALIFICATION
				GetErrorMessage = "Cannot delete record as there is a reference with Qualification"
				
			Case ERROR_REFERENCE_WITH_RELIGION
				GetErrorMessage = "Cannot delete record as there is a reference with Religion"
				
			Case ERROR_REFERENCE_WITH_SCALE
				GetErrorMessage = "Cannot delete record as there is a reference with Scale"
				
			Case ERROR_REFERENCE_WITH_EXISTING_STREAM
				GetErrorMessage = "Cannot delete record as there is a reference with Stream"
				
			Case ERROR_REFERENCE_WITH_CONSOLEGROUP
				GetErrorMessage = "Cannot delete record as there is a reference with ConsoleGroup"
				
			Case ERROR_REFERENCE_WITH_CONSTITUENCYMEMBER
				GetErrorMessage = "Cannot delete record as there is a refernce with Constituency Member"
			Case ERROR_REFERENCE_WITH_EXISTING_LOCATION
				GetErrorMessage = "Cannot delete record as there is a refernce with Existing Location"
				
			Case ERROR_REFERENCE_WITH_EXAMDETAILS
				GetErrorMessage = "Cannot delete record as there is a reference with ExamDetails"
			Case ERROR_REFERENCE_WITH_BUDGETTYPE
				GetErrorMessage = "Cannot delete record as there is a reference with BudgetType"
				
				
			' Code 41 returns the sentence about a reference with Employee, the same subject as
			' code 44 but with different wording.
			Case ERROR_REFERENCED_EITH_RELEGION_CASTE
				GetErrorMessage = "Cannot delete record as there is a reference with Employee."
				
			Case ERROR_REFFERED_WITH_SCALE
				GetErrorMessage = "Cannot delete record as there is a reference with Scale."
			Case ERROR_REFFERED_WITH_COURTENAME
				GetErrorMessage = "Cannot delete record as there is a reference with courtename."
			Case ERROR_REFFERED_WITH_EMPLOYEE
				GetErrorMessage = "Cannot delete this post. There is a reference with Employee."
			Case ERROR_REFFERED_WITH_DEPARTMENTHEAD
				GetErrorMessage = "Cannot delete this post. There is a reference with Department Head."
			Case ERROR_DUPLICATE_CODE
				GetErrorMessage = "Code already exist"
			' Codes from 6001 onward are bare literals. The listed values are not contiguous, so
			' numbers in the gaps, such as 6015 to 6028, fall through to the unknown text. Several
			' of these messages end with a tab character, which is part of the returned string and
			' affects any comparison or length check a caller makes.
			Case 6001
				GetErrorMessage = "Cannot add Application. Invalid Applilcation Data."
			Case 6002
				GetErrorMessage = "KeyWord cannot be left blank" & vbTab
			Case 6003
				GetErrorMessage = "KeyWord already exists"
			Case 6004
				GetErrorMessage = "Cannot remove KeyWord"
			Case 6005
				GetErrorMessage = "Cannot add Message Target. Invalid Data." & vbTab
			Case 6006
				GetErrorMessage = "Cannot add Product. Invalid Product Data."
			Case 6007
				GetErrorMessage = "Cannot add Service. Invalid Service Data."
			Case 6008
				GetErrorMessage = "Cannot Sort Messages. Invalid Data."
			Case 6009
				GetErrorMessage = "Cannot retrieve Target Agent Information" & vbTab
			Case 6010
				GetErrorMessage = "Cannot retrieve Message Information. ID is required." & vbTab
			Case 6011
				GetErrorMessage = "Cannot retrieve Related Objects Information." & vbTab
			Case 6012
				GetErrorMessage = "Cannot specify Message Owener. Invalid Agent Data" & vbTab
			Case 6013
				GetErrorMessage = "Cannot specify Message Thread Originator. Invalid Data."
			Case 6014
				GetErrorMessage = "Cannot set Inbox State."
			Case 6029
				GetErrorMessage = "Message Type is Required to Create a Message of Specific Type" & vbTab
			Case 6030
				GetErrorMessage = "Cannot Create Products Object. Invalid Data." & vbTab
			Case 6031
				GetErrorMessage = "Cannot Create Project. Project Name is required." & vbTab
			Case 6032
				GetErrorMessage = "Cannot Create Project." & vbTab
			Case 6033
				GetErrorMessage = "Cannot Create Services Object. Invalid Data." & vbTab
			Case 6034
				GetErrorMessage = "Task ID is required to search a task." & vbTab
			Case 6087
				GetErrorMessage = "Could not Delete Output Link." & vbTab
			Case 6088
				GetErrorMessage = "Could not Update Output Link." & vbTab
			Case 6144
				GetErrorMessage = "Please pass the Fact Data to add." & vbTab
			Case 6145
				GetErrorMessage = "Please note that this fact already exists." & vbTab
			Case 6146
				GetErrorMessage = "Please specify the Fact Data to remove." & vbTab
			Case 6147
				GetErrorMessage = "Could not add ObservedBy. Invalid Data." & vbTab
			Case 6148
				GetErrorMessage = "Could not remove ObservedBy. Invalid Data." & vbTab
			Case 6149
				GetErrorMessage = "Please pass the Symptom Data to add." & vbTab
			Case 6150
				GetErrorMessage = "Please note that this Symptom already exists." & vbTab
			Case 6151
				GetErrorMessage = "Please specify the symptom data to remove." & vbTab
			Case Else
				GetErrorMessage = "UnKnown Error"
		End Select
		
		Catch ex As Exception
		End Try
	End Function
	''' <summary>
	''' Returns the Boolean that BeginTrans reports for the "DataSource" name. That name must match
	''' the one used by CommitTransaction and RollBackTransaction so that all three act on the same
	''' source.
	''' </summary>
	Public Function BeginTransaction() As Boolean
		
		BeginTransaction = clsDataAccessFunctions.BeginTrans("DataSource")
		
	End Function
	''' <summary>
	''' Declared without a return type, so under Option Strict Off it returns Object, and since no
	''' result is ever assigned it gives back Nothing. pbIsBegin is passed by reference, so any
	''' change CommitTrans makes to it is seen by the caller.
	''' </summary>
	Public Function CommitTransaction(ByRef pbIsBegin As Boolean)
		
		clsDataAccessFunctions.CommitTrans(pbIsBegin, "DataSource")
		
	End Function
	''' <summary>
	''' Mirrors CommitTransaction: it has the same untyped return that is always Nothing, hands on
	''' the same ByRef flag and uses the same "DataSource" name.
	''' </summary>
	Public Function RollBackTransaction(ByRef pbIsBegin As Boolean)
		
		clsDataAccessFunctions.RollBackTrans(pbIsBegin, "DataSource")
		
	End Function
	
	''' <summary>
	''' This and Decrypt both use the one ayCoUtility instance, so any settings that object holds
	''' apply to both directions.
	''' </summary>
	Public Function Encrypt(ByVal psString As String) As String
		Encrypt = ayCoUtility.Encrypt(psString)
	End Function
	
	Public Function Decrypt(ByVal psString As String) As String
		Decrypt = ayCoUtility.Decrypt(psString)
	End Function
End Module
