Imports RALNETEC.DataAccess

''' <summary>
''' Holds one event for a person and process, and saves, updates or lists rows of tbl_Events.
''' </summary>
Public Class tbl_Events

#Region " Class Variables "

    Private miId As Integer
    Private miPersonId As Integer
    Private msDescription As String
    Private miEventType As enEventType
    Private mdtEventDate As Date
    Private miStatus As enEventStatus
    Private miProcessId As Integer

    ''' <summary>
    ''' Complete takes the value 2 implicitly, and this number is what gets written to the Status
    ''' column.
    ''' </summary>
    Public Enum enEventStatus
        Pending = 1
        Complete
    End Enum
    Public Enum enEventType
        General = 1
    End Enum

#End Region

#Region " Properties "
    Public Property ID() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property
    Public Property PersonId() As Integer
        Get
            Return miPersonId
        End Get
        Set(ByVal Value As Integer)
            miPersonId = Value
        End Set
    End Property
    Public Property EventType() As enEventType
        Get
            Return miEventType
        End Get
        Set(ByVal Value As enEventType)
            miEventType = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property
    Public Property EventDate() As Date
        Get
            Return mdtEventDate
        End Get
        Set(ByVal Value As Date)
            mdtEventDate = Value
        End Set
    End Property
    Public Property Status() As enEventStatus
        Get
            Return miStatus
        End Get
        Set(ByVal Value As enEventStatus)
            miStatus = Value
        End Set
    End Property
    Public Property ProcessId() As Integer
        Get
            Return miProcessId
        End Get
        Set(ByVal Value As Integer)
            miProcessId = Value
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' The insert runs between BeginTrans and CommitTrans on "DataSource". On any exception the
    ''' transaction is rolled back, the error is logged and the exception is rethrown, so Commit is
    ''' reached only when AddData succeeds.
    ''' </summary>
    Public Function Save()
        Try
            Dim lb As Boolean
            lb = BeginTrans("DataSource")
            Dim sSQL As String
            ' Enum values are joined in as their numbers, so EventType General is written as 1. Id
            ' is left out and comes from the insert.
            sSQL = "INSERT INTO tbl_Events(PresonId, EventType,EventDate, Description, Status, ProcessId )" & _
                " VALUES (" & PersonId & "," & EventType & "," & GetQuote(mdtEventDate, False) & _
                "," & GetQuote(msDescription, False) & "," & miStatus & "," & miProcessId & ")"
            ' The value AddData returns is stored in miId, which Update later uses in its WHERE
            ' clause.
            miId = clsDataAccessFunctions.AddData(sSQL, "tbl_Events", "TCDataSource", Nothing)
            CommitTrans(True, "DataSource")
        Catch ex As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "tbl_Events", "Save", ex.Message)
            Throw
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Update changes only EventType, Description and Status. PersonId, EventDate and ProcessId
    ''' stay as they were first saved.
    ''' </summary>
    Public Function Update()
        Dim lb As Boolean
        Dim sSource As String
        Try
            lb = BeginTrans("DataSource")
            sSource = "UPDATE tbl_Events SET "
            sSource = sSource & " EventType = " & EventType & "," & vbCrLf & _
                                " Description = " & GetQuote(msDescription, False) & "," & vbCrLf & _
                                " Status = " & Status
            ' The row is chosen only by miId, so ID must first be set, either by Save or from a
            ' row returned by GetEventList. With the default of 0, the WHERE clause targets ID =
            ' 0.
            sSource = sSource & " WHERE ID = " & miId
            clsDataAccessFunctions.UpdateData(sSource, "TCDataSource", Nothing)
            CommitTrans(True, "DataSource")
        Catch ex As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "tbl_Events", "Update", ex.Message)
            Throw
        Finally
            sSource = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both filters are exact matches. Passing enEventStatus.Pending, which is 1, returns only that
    ''' person's pending events.
    ''' </summary>
    Public Function GetEventList(ByVal piPersonId As Integer, ByVal piStatus As Integer) As DataSet
        Dim sSQL As String
        Dim oDs As DataSet
        Try
            sSQL = "SELECT Id, PresonId, EventType,EventDate, Description, Status, ProcessId " & _
                " From tbl_Events Where PresonId = " & piPersonId & " And  Status=" & piStatus
            oDs = clsDataAccessFunctions.GetData(sSQL, "", Nothing, "TCDataSource", Nothing)

            Return oDs


        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "tbl_Events", "GetEventList", ex.Message)
            Throw
        Finally
            ' The Finally block runs after Return, so the caller still receives the DataSet even
            ' though the local is cleared.
            oDs = Nothing
        End Try
    End Function

#End Region

End Class
