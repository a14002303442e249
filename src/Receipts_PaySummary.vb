' Maps Receipts_PaySummary rows, each a payment line with mode, instrument, bank, branch, amount
' and date, to properties. Save inserts the current fields and keeps AddData's return value in ID,
' and Update writes all fields back to the row with that ID inside a transaction. GetDetailById
' loads one row through Ini_Process, while GetDetailByChallanId returns matching rows as a
' DataTable with optional filters on a list of payment modes and on the receipt. Amount is always
' formatted with InvariantCulture, and every method logs errors without rethrowing, so failures
' show only as unchanged properties or a Nothing result.
Imports System.Globalization
Imports RALNETEC.DataAccess

Public Class Receipts_PaySummary

#Region "Constants"

#End Region

#Region "Variables and Enumerations and HashMaps"
	Private miId As Integer
	Private miReceiptID As Integer
	Private miChallanID As Integer
	''' <summary>
	''' Stored as the clsEnums.enPaymentMode type but exposed through the PaymentMode property as
	''' Integer.
	''' </summary>
	Private miPaymentMode As clsEnums.enPaymentMode
	Private msInstrumentNo As String
	Private msBankName As String
	Private msBranchName As String
    Private mdAmount As Double
    Private mdtReceiptDate As DateTime

#End Region

#Region "Properties"

	Public Property ID() As Integer
		Get
			Return miId
		End Get
		Set(ByVal value As Integer)
			miId = value
		End Set
	End Property
	Public Property ReceiptID() As Integer
		Get
			Return miReceiptID
		End Get
		Set(ByVal value As Integer)
			miReceiptID = value
		End Set
	End Property
	Public Property ChallanID() As Integer
		Get
			Return miChallanID
		End Get
		Set(ByVal value As Integer)
			miChallanID = value
		End Set
	End Property
	''' <summary>
	''' Get and Set convert implicitly between Integer and the enum field, and no check is made that
	''' the value matches a defined member.
	''' </summary>
	Public Property PaymentMode() As Integer
		Get
			Return miPaymentMode
		End Get
		Set(ByVal value As Integer)
			miPaymentMode = value
		End Set
	End Property
	Public Property InstrumentNo() As String
		Get
			Return msInstrumentNo
		End Get
		Set(ByVal value As String)
			msInstrumentNo = value
		End Set
	End Property
	Public Property BankName() As String
		Get
			Return msBankName
		End Get
		Set(ByVal value As String)
			msBankName = value
		End Set
	End Property
	Public Property BranchName() As String
		Get
			Return msBranchName
		End Get
		Set(ByVal value As String)
			msBranchName = value
		End Set
	End Property
	Public Property Amount() As Double
		Get
			Return mdAmount
		End Get
        Set(ByVal value As Double)
            mdAmount = value
        End Set
    End Property
    Public Property ReceiptDate() As DateTime
        Get
            Return mdtReceiptDate
        End Get
        Set(ByVal value As DateTime)
            mdtReceiptDate = value
        End Set
    End Property

#End Region

#Region "Public Methods (like Save, Delete, GetById, GetAll etc.)"

#Region "Save"

	''' <summary>
	''' Reads the backing fields directly and leaves ID out of the column list, storing AddData's
	''' return value in it afterwards. Amount is formatted with InvariantCulture, so 1234.5 is
	''' written as 1234.5 even where the current culture uses a comma. Errors are logged but not
	''' rethrown, so on failure ID keeps its earlier value.
	''' </summary>
	Public Function Save()
		Try

			Dim msSQLInsertString As String

			msSQLInsertString = "INSERT INTO Receipts_PaySummary(ReceiptID, ChallanID, PaymentMode, InstrumentNo, BankName, BranchName, Amount, ReceiptDate "
			msSQLInsertString += ")" & ControlChars.CrLf & "VALUES ("
			' miPaymentMode is appended through & as its underlying numeric value.
			msSQLInsertString += miReceiptID & "," & miChallanID & "," & miPaymentMode & "," & clsFunctions.GetQuote(msInstrumentNo) & ","
			msSQLInsertString += clsFunctions.GetQuote(msBankName) & "," & clsFunctions.GetQuote(msBranchName) & "," & mdAmount.ToString(CultureInfo.InvariantCulture) & "," & clsFunctions.GetQuote(mdtReceiptDate) & ")"

			miId = clsDataAccessFunctions.AddData(msSQLInsertString, "Receipts_PaySummary", "TCDataSource")

		Catch ex As Exception
			clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Receipts_PaySummary", "Save", ex.Message)
		Finally

		End Try
	End Function

#End Region

#Region "Update"

	''' <summary>
	''' Rewrites every column except ID on the row whose ID equals miId, and as in Save, Amount uses
	''' InvariantCulture. CommitTrans and RollBackTrans receive True because bCommitted is
	''' overwritten before both calls, and errors are logged without rethrowing.
	''' </summary>
	Public Function Update()


		Dim bCommitted As Boolean, msSQLUpdateString As String
		Try
			bCommitted = clsDataAccessFunctions.BeginTrans("DataSource")
			msSQLUpdateString = "UPDATE Receipts_PaySummary SET "
			msSQLUpdateString += " ReceiptID =" & miReceiptID & "," & ControlChars.CrLf & " ChallanID =" & miChallanID & "," & ControlChars.CrLf & " PaymentMode = " & miPaymentMode & "," & ControlChars.CrLf & " InstrumentNo = " & clsFunctions.GetQuote(msInstrumentNo) & "," & ControlChars.CrLf & " BankName = " & clsFunctions.GetQuote(msBankName) & "," & ControlChars.CrLf & " BranchName = " & clsFunctions.GetQuote(msBranchName) & "," & ControlChars.CrLf & " ReceiptDate = " & clsFunctions.GetQuote(mdtReceiptDate) & "," & ControlChars.CrLf & " Amount = " & mdAmount.ToString(CultureInfo.InvariantCulture)
			msSQLUpdateString += " WHERE ID = " & miId

			clsDataAccessFunctions.UpdateData(msSQLUpdateString, "TCDataSource")
			bCommitted = True
			clsDataAccessFunctions.CommitTrans(bCommitted, "DataSource")
		Catch ex As Exception
			bCommitted = True
			clsDataAccessFunctions.RollBackTrans(bCommitted, "DataSource")
			clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "Receipts_PaySummary", "Update", ex.Message)
		Finally
			msSQLUpdateString = Nothing
		End Try
	End Function

#End Region

	Public Function GetDetailById(ByVal piID As Long)
		Dim msSQLSelectString As String
		Dim dtable As DataTable
		Try

			' The fixed "1 = 1" lets the ID condition be appended with a leading AND.
			msSQLSelectString = "Select ID, ReceiptID, ChallanID, PaymentMode, InstrumentNo, BankName, BranchName, Amount, ReceiptDate From Receipts_PaySummary Where 1 = 1  "
			msSQLSelectString = msSQLSelectString & " AND   ID = " & piID

			dtable = clsDataAccessFunctions.GetData(msSQLSelectString, "", Nothing, "TCDataSource").Tables(0)

			' Only the first row is loaded; when nothing matches, the properties keep their
			' earlier values and nothing signals the miss.
			If dtable.Rows.Count > 0 Then
				Ini_Process(dtable.Rows(0))
			End If

		Catch ex As Exception
			clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "Receipts_PaySummary", "GetDetailById", ex.Message)
		Finally

			msSQLSelectString = Nothing
			dtable = Nothing

		End Try
	End Function

	''' <summary>
	''' Returns the rows for a challan, narrowed by two optional filters. A blank or whitespace
	''' psPaymentMode skips the mode filter, and any piReceiptID of 0 or less, including the default
	''' -1, skips the receipt filter. On an error the failure is logged and Nothing is returned.
	''' </summary>
	Public Function GetDetailByChallanId(piChallanID As Long, Optional ByVal psPaymentMode As String = "", Optional ByVal piReceiptID As Long = -1) As DataTable
		Dim msSQLSelectString As String
		Dim dtable As DataTable
		Try

			msSQLSelectString = "Select ID, ReceiptID, ChallanID, PaymentMode, InstrumentNo, BankName, BranchName, Amount, ReceiptDate From Receipts_PaySummary  " & "" &
				" WHERE ChallanID = " & piChallanID
			If Trim(psPaymentMode) <> "" Then
				' psPaymentMode is a comma-separated list, so " 1, 3" becomes "1,3" and yields
				' "And PaymentMode In (1,3)".
				msSQLSelectString += " And PaymentMode In (" & ToIntegerList(psPaymentMode) & ")"
			End If
			If piReceiptID > 0 Then
				msSQLSelectString += " And ReceiptID = " & piReceiptID
			End If

			dtable = clsDataAccessFunctions.GetData(msSQLSelectString, "", Nothing, "TCDataSource").Tables(0)

			Return dtable

		Catch ex As Exception
			clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "Receipts_PaySummary", "GetDetailByChallanId", ex.Message)
		Finally

			msSQLSelectString = Nothing
			' The table was already captured by Return, so clearing the local does not affect what
			' the caller receives.
			dtable = Nothing

		End Try
	End Function

	''' <summary>
	''' Trims each comma-separated piece, parses it as an Int32 and rejoins the pieces. An empty
	''' piece, as in "1,,2" or a trailing comma, throws FormatException, and a value beyond Int32
	''' throws OverflowException; GetDetailByChallanId catches both.
	''' </summary>
	Private Shared Function ToIntegerList(ByVal psValues As String) As String
		Dim parts As String() = psValues.Split(","c)
		For i As Integer = 0 To parts.Length - 1
			parts(i) = Integer.Parse(parts(i).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
		Next
		Return String.Join(",", parts)
	End Function

	' Init all variables to class properties
	Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
		' A DBNull in any column makes its conversion throw, and GetDetailById's Catch logs it.
		' Properties assigned before the failing column keep their new values.
		ID = CInt(pyDataRow.Item("ID"))
		ReceiptID = CInt(pyDataRow.Item("ReceiptID"))
		ChallanID = CInt(pyDataRow.Item("ChallanID"))
		PaymentMode = CInt(pyDataRow.Item("PaymentMode"))
		InstrumentNo = CStr(pyDataRow.Item("InstrumentNo"))
		BankName = CStr(pyDataRow.Item("BankName"))
		BranchName = CStr(pyDataRow.Item("BranchName"))
		Amount = CDbl(pyDataRow.Item("Amount"))
		ReceiptDate = CDate(pyDataRow.Item("ReceiptDate"))
	End Sub

#End Region

End Class
