''' <summary>
''' Holds one ULD record and moves it to and from the NT_ULDDATA table through the TCDataSource
''' connection. create builds an INSERT from the fields. GetULDDataByID reads the rows for a
''' ULCDocID and fills a new instance from each row through Ini_NTULDDATA. Delete removes every row
''' that shares this instance's ULCDocID. Every failure is written to ErrorLog; create and Delete
''' rethrow the exception, while the lookup keeps it.
''' </summary>
Public Class NTULDDATA
	Private mlULDID As Long = 0
	Private msCaseNo As String
	Private miULDYear As Integer = 0
	Private msName As String
	Private msVillage As String
	Private msSGatNo As String
	Private msArea As String
	Private mlULCDocID As Long = 0
	Private miDocType As Integer = 0

	Public Property ULDID() As Long
		Set(ByVal Value As Long)
			mlULDID = Value
		End Set
		Get
			Return mlULDID
		End Get
	End Property

	Public Property CaseNo() As String
		Set(ByVal Value As String)
			msCaseNo = Value
		End Set
		Get
			Return msCaseNo
		End Get
	End Property

	Public Property ULDYear() As Integer
		Set(ByVal Value As Integer)
			miULDYear = Value
		End Set
		Get
			Return miULDYear
		End Get
	End Property

	Public Property Name() As String
		Set(ByVal Value As String)
			msName = Value
		End Set
		Get
			Return msName
		End Get
	End Property

	Public Property Village() As String
		Set(ByVal Value As String)
			msVillage = Value
		End Set
		Get
			Return msVillage
		End Get
	End Property

	Public Property SGatNo() As String
		Set(ByVal Value As String)
			msSGatNo = Value
		End Set
		Get
			Return msSGatNo
		End Get
	End Property

	Public Property Area() As String
		Set(ByVal Value As String)
			msArea = Value
		End Set
		Get
			Return msArea
		End Get
	End Property

	Public Property ULCDocID() As Long
		Set(ByVal Value As Long)
			mlULCDocID = Value
		End Set
		Get
			Return mlULCDocID
		End Get
	End Property

	Public Property DocType() As Integer
		Set(ByVal Value As Integer)
			miDocType = Value
		End Set
		Get
			Return miDocType
		End Get
	End Property

	Public Function create()
		Dim lsql As New System.Text.StringBuilder
		Try
			' String fields pass through GetQuote and numeric fields are concatenated as they are.
			' ULDID is not in the column list, so the value it holds is not written.
			lsql.Append("Insert Into NT_ULDDATA ").Append("(CaseNo, ULDYear, Name, ").Append(" Village, SGatNo, Area, ULCDocID, DocType ) ").Append(" Values (").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msCaseNo) & ", ").Append(miULDYear & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msName) & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msVillage) & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msSGatNo) & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msArea) & "," & mlULCDocID & "," & miDocType & ")")
			Return RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsql.ToString, "NT_ULDDATA", "TCDataSource")
		Catch lException As Exception
			Create = -1
			' The error is logged before the rethrow, so each failure is recorded here and still
			' reaches the caller.
			RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULDDATA", "Create", lException.Message)
			Throw lException
		Finally
			lsql = Nothing
		End Try
	End Function

	''' <summary>
	''' Rows are selected by plULCDocID alone; with the default of -1 the filter becomes ULCDocID =
	''' -1.
	''' </summary>
	Public Function GetULDDataByID(Optional ByVal plULCDocID As Long = -1, Optional ByVal plULDID As Long = -1)
		Dim lDS As System.Data.DataSet
		Dim lsql As New System.Text.StringBuilder
		Dim lULDData As New NTULDDATA
		Try
			lsql.Append(" Select ULDID,CaseNo,ULDYear,Name, ").Append("  Village, SGatNo, Area, ULCDocID, DocType ").Append(" From NT_ULDDATA where 1 = 1 ")
			lsql.Append(" AND ULCDocID = ").Append(plULCDocID)
			lDS = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsql.ToString, "", Nothing, "TCDataSource")
			If lDS.Tables(0).Rows.Count <> 0 Then
				Dim li As Integer
				' Each row replaces lULDData with a new instance, so when several rows match, the
				' returned object holds the last row; three rows give the third.
				For li = 0 To lDS.Tables(0).Rows.Count - 1
					lULDData = New NTULDDATA
					Ini_NTULDDATA(lDS.Tables(0).Rows(li), lULDData)
				Next
			Else
				' With no rows, the caller gets the empty instance created at declaration (ULDID
				' 0), and this instance's own ULDID is also reset to 0.
				mlULDID = 0
			End If
			Return lULDData


		Catch lException As Exception
			' The error is only logged here; the function then ends without a Return and yields
			' Nothing.
			RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULDDATA", "GetULDDataByID", lException.Message)
		Finally
			If Not lDS Is Nothing Then
				lDS.Dispose()
			End If
			lDS = Nothing
			lsql = Nothing
		End Try
	End Function
	Friend Sub Ini_NTULDDATA(ByVal pyDataRow As System.Data.DataRow, ByVal ayULDData As NTULDDATA)

		With ayULDData
			' Every column is assigned with implicit conversion, so a DBNull in any of them raises
			' a cast error for these String and numeric properties.
			.ULDID = pyDataRow("ULDID")
			.CaseNo = pyDataRow("CaseNo")
			.ULDYear = pyDataRow("ULDYear")
			.Name = pyDataRow("Name")
			.Village = pyDataRow("Village")
			.SGatNo = pyDataRow("SGatNo")
			.Area = pyDataRow("Area")
			.ULCDocID = pyDataRow("ULCDocID")
			.DocType = pyDataRow("DocType")
		End With
	End Sub
	Function Delete()
		Dim lsql As New System.Text.StringBuilder
		Try
			' Rows are matched on ULCDocID, not ULDID, so one call removes every row linked to
			' that document.
			lsql.Append(" Delete From NT_ULDDATA Where ULCDocID = ").Append(ULCDocID)
			RALNETEC.DataAccess.clsDataAccessFunctions.DeleteData(lsql.ToString, "TCDataSource")
		Catch lException As Exception
			RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCNOC", "Delete", lException.Message)
			Throw lException
		Finally
			lsql = Nothing
		End Try
	End Function
End Class
