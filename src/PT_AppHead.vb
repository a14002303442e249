' Maps PT_AppHead rows to a set of properties and moves them to and from the database as SQL text
' built from those properties. Save inserts the values and keeps AddData's return value in Id.
' GetPTDetail fills the properties from one row through Initialize_Data, and Update writes them
' back to the row matched by Id, so Id must be set by Save or a successful load first.
' GetPTDetailByProposalId returns the raw DataSet instead of filling properties, and Delete works
' on a proposal rather than on Id; Update and Delete run inside BeginTrans/CommitTrans and roll
' back on failure.
Imports RALNETEC.DataAccess

Public Class PT_AppHead

#Region "Constants"

#End Region

#Region "Variables and Enumerations and HashMaps"
	Private miId As Integer
	Private miProposalId As Integer
	Private msPropertyTaxNo As String
	''' <summary>
	''' Written into the SQL as a bare number and read back with CShort, so the column is expected
	''' to hold a small integer rather than text.
	''' </summary>
	Private miIsCurrentYearBillPaid As Int16
	Private msReceiptNo As String
	Private mdtReceiptDate As DateTime
	Private msOwnerName As String
	Private mdDues As Double
	Private msPaymentMode As String
	Private msPaymentStatus As String
#End Region

#Region "Properties"

	Public Property Id() As Integer
		Get
			Return miId
		End Get
		Set(ByVal value As Integer)
			miId = value
		End Set
	End Property
	Public Property ProposalId() As Integer
		Get
			Return miProposalId
		End Get
		Set(ByVal value As Integer)
			miProposalId = value
		End Set
	End Property
	Public Property PropertyTaxNo() As String
		Get
			Return msPropertyTaxNo
		End Get
		Set(ByVal value As String)
			msPropertyTaxNo = value
		End Set
	End Property
	Public Property IsCurrentYearBillPaid() As Int16
		Get
			Return miIsCurrentYearBillPaid
		End Get
		Set(ByVal value As Int16)
			miIsCurrentYearBillPaid = value
		End Set
	End Property
	Public Property ReceiptNo() As String
		Get
			Return msReceiptNo
		End Get
		Set(ByVal value As String)
			msReceiptNo = value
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
	Public Property OwnerName() As String
		Get
			Return msOwnerName
		End Get
		Set(ByVal value As String)
			msOwnerName = value
		End Set
	End Property
	Public Property Dues() As Double
		Get
			Return mdDues
		End Get
		Set(ByVal value As Double)
			mdDues = value
		End Set
	End Property
	Public Property PaymentMode() As String
		Get
			Return msPaymentMode
		End Get
		Set(ByVal value As String)
			msPaymentMode = value
		End Set
	End Property
	Public Property PaymentStatus() As String
		Get
			Return msPaymentStatus
		End Get
		Set(ByVal value As String)
			msPaymentStatus = value
		End Set
	End Property

#End Region

#Region "Public Methods "

#Region "Save"
	''' <summary>
	''' Id is left out of the column list and filled from AddData's return value afterwards. Text
	''' columns and ReceiptDate go through clsFunctions.GetQuote, while ProposalId,
	''' IsCurrentYearBillPaid and Dues are appended as bare numbers. With no As clause and no
	''' Return, the function yields Nothing to callers.
	''' </summary>
	Public Function Save()
		Dim msSQLInsertString As String
		Try

			msSQLInsertString = "Insert Into PT_AppHead (ProposalId, PropertyTaxNo, IsCurrentYearBillPaid, ReceiptNo, ReceiptDate, OwnerName, Dues, PaymentMode, PaymentStatus ) " & _
								" Values (" & ProposalId & "," & clsFunctions.GetQuote(PropertyTaxNo) & "," & IsCurrentYearBillPaid & "," & clsFunctions.GetQuote(ReceiptNo) & "," & clsFunctions.GetQuote(ReceiptDate) & "," & clsFunctions.GetQuote(OwnerName) & "," & Dues & "," & clsFunctions.GetQuote(PaymentMode) & "," & clsFunctions.GetQuote(PaymentStatus) & ")"
			miId = clsDataAccessFunctions.AddData(msSQLInsertString.ToString, "PT_AppHead", "DataSource")
		Catch ex As Exception
			clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "PT_AppHead", "Save", ex.Message)
			' Entering the Catch loads ex into the Err object, so Raise passes on its number,
			' source and description after logging; the caught exception object itself is not
			' rethrown.
			Err().Raise(Err().Number, Err().Source, Err().Description)
		Finally
		End Try
	End Function
#End Region

	''' <summary>
	''' Loads one record into the properties. When no row matches or the load fails, Id is set to 0
	''' so callers can test for "not found". The other properties keep their earlier values.
	''' </summary>
	Public Function GetPTDetail(piId As Integer)
		Dim msSQLSelectString As String
		Dim dsdataset As DataSet
		Try
			msSQLSelectString = "Select  Id, ProposalId, PropertyTaxNo, IsCurrentYearBillPaid, ReceiptNo, ReceiptDate, OwnerName, Dues, PaymentMode, PaymentStatus  From PT_AppHead Where Id=" & piId
			dsdataset = clsDataAccessFunctions.GetData(msSQLSelectString, , , "TCDataSource")
			' Only the first matching row is used, and any further rows with the same Id are
			' ignored.
			If dsdataset.Tables(0).Rows.Count > 0 Then
				Initialize_Data(dsdataset.Tables(0).Rows(0))
			Else
				Id = 0
			End If
		Catch ex As Exception
			Id = 0
			' The error is logged but not rethrown, so the only sign of failure a caller gets is
			' Id = 0.
			clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "PT_AppHead", "GetPTDetail", ex.Message)
		Finally
			msSQLSelectString = Nothing
			dsdataset = Nothing
		End Try
	End Function

	''' <summary>
	''' Each column is converted with CInt, CStr, CShort, CDate or CDbl, so a DBNull in any column
	''' throws InvalidCastException. Assignments run in column order, so a NULL ReceiptNo leaves Id,
	''' ProposalId, PropertyTaxNo and IsCurrentYearBillPaid already set from the row before the
	''' throw; GetPTDetail's Catch then resets Id to 0.
	''' </summary>
	Friend Sub Initialize_Data(ByVal pyDataRow As DataRow)
		Id = CInt(pyDataRow("Id"))
		ProposalId = CInt(pyDataRow("ProposalId"))
		PropertyTaxNo = CStr(pyDataRow("PropertyTaxNo"))
		IsCurrentYearBillPaid = CShort(pyDataRow("IsCurrentYearBillPaid"))
		ReceiptNo = CStr(pyDataRow("ReceiptNo"))
		ReceiptDate = CDate(pyDataRow("ReceiptDate"))
		OwnerName = CStr(pyDataRow("OwnerName"))
		Dues = CDbl(pyDataRow("Dues"))
		PaymentMode = CStr(pyDataRow("PaymentMode"))
		PaymentStatus = CStr(pyDataRow("PaymentStatus"))
	End Sub

	''' <summary>
	''' A proposal may have several rows, so the whole DataSet is returned. On an error, this logs
	''' and rethrows.
	''' </summary>
	Public Function GetPTDetailByProposalId(ByVal piProposalId As Integer) As DataSet
		Dim msSQLSelectString As String
		Dim dsDataSet As DataSet
		Try
			msSQLSelectString = "Select  Id, ProposalId, PropertyTaxNo, IsCurrentYearBillPaid, ReceiptNo, ReceiptDate, OwnerName, Dues, PaymentMode, PaymentStatus From PT_AppHead Where ProposalId=" & piProposalId
			dsDataSet = clsDataAccessFunctions.GetData(msSQLSelectString, , , "TCDataSource")
			Return dsDataSet
		Catch ex As Exception
			clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "FR_AppHead", "GetPTDetailByProposalId", ex.Message)
			Throw
		Finally
			msSQLSelectString = Nothing
			' The Return value was taken before Finally runs, so clearing the local here does not
			' clear the DataSet the caller receives.
			dsDataSet = Nothing
		End Try
	End Function

	''' <summary>
	''' Writes every column except Id and ProposalId back to the row whose Id equals the current Id
	''' property, so ProposalId cannot be changed through this method. Failures roll back, log, and
	''' rethrow.
	''' </summary>
	Public Function Update()
		Dim bCommitted As Boolean
		Dim msSQLUpdateString As String
		Try
			bCommitted = clsDataAccessFunctions.BeginTrans("TCDataSource")
			msSQLUpdateString = "UPDATE PT_AppHead SET "
			msSQLUpdateString = msSQLUpdateString & " PropertyTaxNo = " & clsFunctions.GetQuote(PropertyTaxNo) & "," & ControlChars.CrLf & " IsCurrentYearBillPaid = " & IsCurrentYearBillPaid & "," & ControlChars.CrLf & " ReceiptNo = " & clsFunctions.GetQuote(ReceiptNo) & "," & ControlChars.CrLf & " OwnerName = " & clsFunctions.GetQuote(OwnerName) & "," & ControlChars.CrLf & " Dues = " & Dues & "," & ControlChars.CrLf & " PaymentMode = " & clsFunctions.GetQuote(PaymentMode) & "," & ControlChars.CrLf & " PaymentStatus = " & clsFunctions.GetQuote(PaymentStatus) & "," & ControlChars.CrLf & " ReceiptDate = " & clsFunctions.GetQuote(ReceiptDate)
			msSQLUpdateString = msSQLUpdateString & " WHERE Id = " & Id & ""
			clsDataAccessFunctions.UpdateData(msSQLUpdateString, "TCDataSource")
			clsDataAccessFunctions.CommitTrans(bCommitted, "TCDataSource")
		Catch ex As Exception
			clsDataAccessFunctions.RollBackTrans(bCommitted, "TCDataSource")
			clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "PT_AppHead", "Update", ex.Message)
			Throw
		Finally
		End Try
	End Function

	''' <summary>
	''' Removes every PT_AppHead row for the given proposal, not just this object's row, and leaves
	''' this object's properties untouched.
	''' </summary>
	Public Function Delete(piProposalId As Integer)
		Dim bCommitted As Boolean, msSQLDeleteString As String
		Try
			bCommitted = clsDataAccessFunctions.BeginTrans("TCDataSource")
			msSQLDeleteString = " Delete From PT_AppHead Where ProposalId = " & piProposalId
			clsDataAccessFunctions.DeleteData(msSQLDeleteString.ToString, "TCDataSource")
			' As in Update, bCommitted is exactly what BeginTrans returned and is passed unchanged to
			' both commit and rollback.
			clsDataAccessFunctions.CommitTrans(bCommitted, "TCDataSource")
		Catch ex As Exception
			clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "PT_AppHead", "Delete", ex.Message)
			' Here the error is logged before the rollback, the reverse of Update's order; both
			' then rethrow.
			clsDataAccessFunctions.RollBackTrans(bCommitted, "TCDataSource")
			Throw
		Finally
			msSQLDeleteString = Nothing
		End Try
	End Function

#End Region

End Class
