Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsFunctions

''' <summary>
''' Holds one row of the MeetingDetails table as typed properties, with its own load, save, delete
''' and list queries. Every query runs on the "DataSource" connection and puts
''' clsDataAccessFunctions.DBUser in front of the table name. Enum-typed values go to and from the
''' table as their integer values, so the number given to each enum member is what the table stores.
''' </summary>
Public Class MeetingDetails
	Private mAL As New ArrayList
	''' <summary>
	''' Zero or negative means the record has not been inserted yet, and SaveData uses this to
	''' choose between INSERT and UPDATE.
	''' </summary>
	Private miID As Integer
	Private msMeetingNumber As String
	Private mdtMeetingDate As Date
	Private msSubject As String
	Private msLocation As String
	Private menMeetingStatus As enMeetingStatus
	Private menNoticeStatus As enNoticeStatus
	Private msAgendaSubject As String
	Private miAttachmentID As Integer
	Private msNoticeNumber As String
	Private mdtNoticeDate As Date
    Private mdMeetingHeldOnDate As Date
    Private miIsSubmitted As Integer
    Private menSentToChairman As enSentToChairman
	Private menIsPreApprovalAgenda As enIsPreApprovalAgenda
	Private msChairmanRemarks As String
	Private menIsCancelled As enIsCancelled
    Private menMeetingType As enMeetingType

#Region "private data"
	''' <summary>
	''' Stored as numbers in the NoticeStatus column, so Published is written as 5. None is -1, not
	''' the default 0, so a newly constructed object, whose field starts at 0, reads as Draft.
	''' </summary>
	Public Enum enNoticeStatus As Integer
		None = -1
		Draft = 0
		SignaturePending = 1
		DispatchPending = 2
		Dispatched = 3
		PublishPending = 4
		Published = 5
	End Enum
	''' <summary>
	''' A new object starts at 0, which reads as Pending. None (-1) must be set explicitly.
	''' </summary>
	Public Enum enMeetingStatus As Integer
		None = -1
		Pending = 0
		Completed = 1
    End Enum
    ''' <summary>
    ''' NotSent (-1) and NotSentToChairman (0) are separate stored values, and a new object starts
    ''' at 0.
    ''' </summary>
    Public Enum enSentToChairman As Integer
        NotSent = -1
        NotSentToChairman = 0
        SentToChairman = 1
        RejectByChairman = 2
        ApproveByChairman = 3
    End Enum
	Public Enum enIsPreApprovalAgenda As Integer
		No = 0
		Yes = 1
	End Enum
	Public Enum enIsCancelled As Integer
		No = 0
		Yes = 1
    End Enum
    Public Enum enMeetingType As Integer
        Building = 0
        Layout = 1
        MSB = 2
    End Enum
#End Region

	Public Property ID() As Integer
		Get
			Return miID
		End Get
		Set(ByVal Value As Integer)
			miID = Value
		End Set
	End Property
	Public Property MeetingNumber() As String
		Get
			Return msMeetingNumber
		End Get
		Set(ByVal Value As String)
			msMeetingNumber = Value
		End Set
	End Property
	Public Property MeetingDate() As Date
		Get
			Return mdtMeetingDate
		End Get
		Set(ByVal Value As Date)
			mdtMeetingDate = Value
		End Set
	End Property
	Public Property Subject() As String
		Get
			Return msSubject
		End Get
		Set(ByVal Value As String)
			msSubject = Value
		End Set
	End Property
	Public Property Location() As String
		Get
			Return msLocation
		End Get
		Set(ByVal Value As String)
			msLocation = Value
		End Set
	End Property
	Public Property MeetingStatus() As enMeetingStatus
		Get
			Return menMeetingStatus
		End Get
		Set(ByVal Value As enMeetingStatus)
			menMeetingStatus = Value
		End Set
	End Property
	Public Property NoticeStatus() As enNoticeStatus
		Get
			Return menNoticeStatus
		End Get
		Set(ByVal Value As enNoticeStatus)
			menNoticeStatus = Value
		End Set
	End Property
	Public Property AgendaSubject() As String
		Get
			Return msAgendaSubject
		End Get
		Set(ByVal Value As String)
			msAgendaSubject = Value
		End Set
	End Property
	Public Property AttachmentID() As Integer
		Get
			Return miAttachmentID
		End Get
		Set(ByVal Value As Integer)
			miAttachmentID = Value
		End Set
	End Property
	Public Property NoticeNumber() As String
		Get
			Return msNoticeNumber
		End Get
		Set(ByVal Value As String)
			msNoticeNumber = Value
		End Set
	End Property
	Public Property NoticeDate() As Date
		Get
			Return mdtNoticeDate
		End Get
		Set(ByVal Value As Date)
			mdtNoticeDate = Value
		End Set
    End Property
    Public Property MeetingHeldOnDate() As Date
        Get
            Return mdMeetingHeldOnDate
        End Get
        Set(ByVal Value As Date)
            mdMeetingHeldOnDate = Value
        End Set
    End Property
    ''' <summary>
    ''' A plain Integer, written to the table as-is with no enum conversion.
    ''' </summary>
    Public Property IsSubmitted() As Integer
        Get
            Return miIsSubmitted
        End Get
        Set(ByVal Value As Integer)
            miIsSubmitted = Value
        End Set
    End Property
    Public Property SentToChairman() As enSentToChairman
        Get
            Return menSentToChairman
        End Get
        Set(ByVal Value As enSentToChairman)
            menSentToChairman = Value
        End Set
    End Property
	Public Property IsPreApprovalAgenda() As enIsPreApprovalAgenda
		Get
			Return menIsPreApprovalAgenda
		End Get
		Set(ByVal Value As enIsPreApprovalAgenda)
			menIsPreApprovalAgenda = Value
		End Set
	End Property
	Public Property ChairmanRemarks() As String
		Get
			Return msChairmanRemarks
		End Get
		Set(ByVal Value As String)
			msChairmanRemarks = Value
		End Set
	End Property
	Public Property IsCancelled() As enIsCancelled
		Get
			Return menIsCancelled
		End Get
		Set(ByVal Value As enIsCancelled)
			menIsCancelled = Value
		End Set
    End Property
    Public Property MeetingType() As enMeetingType
        Get
            Return menMeetingType
        End Get
        Set(ByVal Value As enMeetingType)
            menMeetingType = Value
        End Set
    End Property
#Region "Methods"

	''' <summary>
	''' Copies columns by name into properties, relying on implicit conversion from each column's
	''' Object value. A DBNull or a missing column name raises an exception that the caller's Catch
	''' logs, and any properties assigned before the failing column stay changed. Enum properties
	''' accept any integer, even one with no named member.
	''' </summary>
	Friend Sub FillMe(ByVal lDataRow As DataRow)
		ID = lDataRow("ID")
		MeetingNumber = lDataRow("MeetingNumber")
		MeetingDate = lDataRow("MeetingDate")
		Subject = lDataRow("Subject")
		Location = lDataRow("Location")
		MeetingStatus = lDataRow("MeetingStatus")
		NoticeStatus = lDataRow("NoticeStatus")
		AgendaSubject = lDataRow("AgendaSubject")
		AttachmentID = lDataRow("AttachmentID")
		NoticeNumber = lDataRow("NoticeNumber")
		NoticeDate = lDataRow("NoticeDate")
        MeetingHeldOnDate = lDataRow("MeetingHeldOnDate")
        IsSubmitted = lDataRow("IsSubmitted")
        SentToChairman = lDataRow("SentToChairman")
		IsPreApprovalAgenda = lDataRow("IsPreApprovalAgenda")
		ChairmanRemarks = lDataRow("ChairmanRemarks")
		IsCancelled = lDataRow("IsCancelled")
        MeetingType = lDataRow("MeetingType")
	End Sub

	Public Sub GetMyDetail(ByVal piID As Integer)
		Dim lyDt As DataTable
		Dim lySQL As String
		Dim lDataRow As DataRow
		Try
            ' The ID is joined in as an Integer, so only digits and an optional minus sign reach
            ' the WHERE clause.
            lySQL = "SELECT * FROM  " & clsDataAccessFunctions.DBUser & "MeetingDetails WHERE ID =" & piID
            lyDt = clsDataAccessFunctions.GetData(lySQL, "", Nothing, "DataSource", Nothing).Tables(0)
			' When no row matches, the object keeps whatever values it already had, so a miss can
			' only be told from a hit by checking the properties.
			If lyDt.Rows.Count > 0 Then
				lDataRow = lyDt.Rows(0)
				Call FillMe(lDataRow)
			End If
		Catch lEx As Exception
			' The exception is logged and swallowed, so callers never see a failure from this
			' method.
			clsFunctions.ErrorLog(DateTime.Now, "seMeetingManagement", "clsMeetingDetails", "GetMyDetails", lEx.Message)
		End Try
	End Sub

	''' <summary>
	''' Returns True only when the insert produces a positive ID or UpdateData reports success. If
	''' an exception is logged, the function falls back to its default of False.
	''' </summary>
	Public Function SaveData() As Boolean
		Dim lySQL As String
		Try
			' A new object (ID 0 from construction) is inserted, and a loaded one is updated by
			' its key.
			If ID <= 0 Then
                ' Strings and dates pass through GetQuote. Enum values are written through
                ' GetHashCode, which for an Integer-based enum returns its numeric value, so
                ' Dispatched becomes 3 and MeetingStatus None becomes -1. The column list and the
                ' VALUES list must stay in the same order.
                lySQL = "INSERT INTO " & clsDataAccessFunctions.DBUser & _
                        "MeetingDetails (" & _
                        "MeetingNumber," & _
                        "MeetingDate," & _
                        "Subject," & _
                        "Location," & _
                        "MeetingStatus," & _
                        "NoticeStatus," & _
                        "AgendaSubject," & _
                        "AttachmentID," & _
                        "NoticeNumber," & _
                        "NoticeDate," & _
                        "MeetingHeldOnDate," & _
                        "IsSubmitted," & _
                        "SentToChairman," & _
                        "IsPreApprovalAgenda," & _
                        "ChairmanRemarks," & _
                        "IsCancelled," & _
                        "MeetingType" & _
                        ")" & vbCrLf & _
						" VALUES(" & _
						GetQuote(MeetingNumber, False) & "," & _
						GetQuote(MeetingDate, False) & "," & _
						GetQuote(Subject, False) & "," & _
						GetQuote(Location, False) & "," & _
						MeetingStatus.GetHashCode & "," & _
						NoticeStatus.GetHashCode & "," & _
						GetQuote(AgendaSubject, False) & "," & _
						AttachmentID & "," & _
						GetQuote(NoticeNumber, False) & "," & _
						GetQuote(NoticeDate, False) & "," & _
                        GetQuote(MeetingHeldOnDate, False) & "," & _
                        IsSubmitted & "," & _
                        SentToChairman.GetHashCode & "," & _
						IsPreApprovalAgenda.GetHashCode & "," & _
						GetQuote(ChairmanRemarks, False) & "," & _
                        IsCancelled.GetHashCode & "," & _
                        MeetingType.GetHashCode() & _
						")"
                ' AddData's return value becomes the new ID, so a second SaveData call after a
                ' successful insert issues an UPDATE instead of inserting another row.
                ID = clsDataAccessFunctions.AddData(lySQL, "MeetingDetails", "DataSource", Nothing)
                SaveData = ID > 0
            Else
                ' Every column except ID is rewritten from the current properties, so a partly
                ' filled object overwrites stored values with its defaults. Load the row with
                ' GetMyDetail first when changing only some fields.
                lySQL = "UPDATE " & clsDataAccessFunctions.DBUser & "MeetingDetails " & _
                    vbCrLf & " SET MeetingNumber=" & GetQuote(MeetingNumber, False) & _
                    vbCrLf & " ,MeetingDate=" & GetQuote(MeetingDate, False) & _
                    vbCrLf & " ,Subject=" & GetQuote(Subject, False) & _
                    vbCrLf & " ,Location=" & GetQuote(Location, False) & _
                    vbCrLf & " ,MeetingStatus=" & MeetingStatus.GetHashCode & _
                    vbCrLf & " ,NoticeStatus=" & NoticeStatus.GetHashCode & _
                    vbCrLf & " ,AgendaSubject=" & GetQuote(AgendaSubject, False) & _
                    vbCrLf & " ,AttachmentID=" & AttachmentID & _
                    vbCrLf & " ,NoticeNumber=" & GetQuote(NoticeNumber, False) & _
                    vbCrLf & " ,NoticeDate=" & GetQuote(NoticeDate, False) & _
                    vbCrLf & " ,MeetingHeldOnDate=" & GetQuote(MeetingHeldOnDate, False) & _
                    vbCrLf & " ,IsSubmitted=" & IsSubmitted & _
                    vbCrLf & " ,SentToChairman=" & SentToChairman.GetHashCode & _
                    vbCrLf & " ,IsPreApprovalAgenda=" & IsPreApprovalAgenda.GetHashCode & _
                    vbCrLf & " , ChairmanRemarks=" & GetQuote(ChairmanRemarks, False) & _
                    vbCrLf & " ,IsCancelled=" & IsCancelled.GetHashCode & _
                    vbCrLf & " ,MeetingType=" & MeetingType.GetHashCode() & _
                    vbCrLf & " WHERE ID=" & ID
                SaveData = clsDataAccessFunctions.UpdateData(lySQL, "DataSource", Nothing)
            End If

		Catch lEx As Exception
			clsFunctions.ErrorLog(DateTime.Now, "seMeetingManagement", "clsMeetingDetails", "SaveData", lEx.Message)
		End Try
	End Function

	''' <summary>
	''' Works from the piID argument, not the object's own ID, and leaves the properties untouched.
	''' Returns DeleteData's result, or False after a logged exception.
	''' </summary>
	Public Function Delete(ByVal piID As Integer) As Boolean
		Dim lySQL As String
		Try
			lySQL = "DELETE FROM " & clsDataAccessFunctions.DBUser & "MeetingDetails WHERE ID=" & piID
			Delete = clsDataAccessFunctions.DeleteData(lySQL, "DataSource", Nothing)
		Catch lEx As Exception
			clsFunctions.ErrorLog(DateTime.Now, "seMeetingManagement", "clsMeetingDetails", "Delete", lEx.Message)
		End Try
	End Function
	''' <summary>
	''' Returns the meetings with the given AttachmentID, highest ID first. On an exception it logs
	''' and returns Nothing, so callers should check for Nothing before reading rows.
	''' </summary>
	Public Function GetMeetingList(ByVal piAttachId As Integer) As DataTable
		Dim lsSql As String = String.Empty
		Dim lyRs As DataTable = Nothing
		Try

            lsSql = "SELECT * FROM  " & clsDataAccessFunctions.DBUser & "MeetingDetails WHERE AttachmentID=" & piAttachId
			' The leading line break is only whitespace. The ORDER BY clause must follow the WHERE
			' condition built above.
			lsSql = vbCrLf & lsSql & "  ORDER BY ID DESC "
            lyRs = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "DataSource", Nothing).Tables(0)
			Return lyRs
		Catch lEx As Exception
			clsFunctions.ErrorLog(DateTime.Now, "seMeetingManagement", "clsMeetingDetails", "GetMeetingList", lEx.Message)
		End Try
	End Function
#End Region
End Class
