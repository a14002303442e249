' Holds one complaint record and moves it to and from the B_ComplainRegister table through the
' imported data-access helpers, which receive SQL text built here by concatenation. Save inserts
' the current property values and stores the returned key in Id. Update writes every column back
' to the row whose ID matches Id. GetMyDetail loads a row by key and hands it to Ini, which copies
' each column into the properties. GetComplainByStatus builds a filtered query from optional
' comma-separated lists, each checked by LiteralList before it reaches an IN clause; errors are
' logged through ErrorLog, and only Save rethrows them.
Imports RALNETEC.DataAccess
Imports System.Text.RegularExpressions


Public Class B_ComplainRegister

#Region "Data Members"
    Private miId As Integer
    Private msRefNumber As String
    Private msName As String
    Private msAddress As String
    Private msMobileNo As String
    Private msEmailID As String
    ''' <summary>
    ''' Date fields are value types, so a CreatedOn or ResolvedOn that is never assigned stays at
    ''' the default Date value and is still written by Save and Update.
    ''' </summary>
    Private mdtCreatedOn As Date
    Private msIssueDescription As String
    Private msCity As String
    Private mdtResolvedOn As Date
    Private miStatus As Integer
    Private msResolvedBy As String
    Private msRemarks As String
    Private miLocationId As Integer
#End Region

#Region "Constructor"
    Sub New()

    End Sub
#End Region

#Region "Public Properties"

    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property RefNumber() As String
        Get
            Return msRefNumber
        End Get
        Set(ByVal Value As String)
            msRefNumber = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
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


    Public Property MobileNo() As String
        Get
            Return msMobileNo
        End Get
        Set(ByVal Value As String)
            msMobileNo = Value
        End Set
    End Property


    Public Property EmailID() As String
        Get
            Return msEmailID
        End Get
        Set(ByVal Value As String)
            msEmailID = Value
        End Set
    End Property
    Public Property CreatedOn() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdtCreatedOn = Value
        End Set
    End Property

    Public Property IssueDescription() As String
        Get
            Return msIssueDescription
        End Get
        Set(ByVal Value As String)
            msIssueDescription = Value
        End Set
    End Property


    Public Property City() As String
        Get
            Return msCity
        End Get
        Set(ByVal Value As String)
            msCity = Value
        End Set
    End Property

    Public Property ResolvedOn() As Date
        Get
            Return mdtResolvedOn
        End Get
        Set(ByVal Value As Date)
            mdtResolvedOn = Value
        End Set
    End Property

    ''' <summary>
    ''' Status is held as an integer with no range check here; Save writes it bare into the insert,
    ''' while Update converts it to text and passes it through GetQuote.
    ''' </summary>
    Public Property Status() As Integer
        Get
            Return miStatus


        End Get
        Set(ByVal Value As Integer)
            miStatus = Value
        End Set
    End Property

    Public Property ResolvedBy() As String
        Get
            Return msResolvedBy


        End Get
        Set(ByVal Value As String)
            msResolvedBy = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return msRemarks


        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property
    Public Property LocationId() As Integer
        Get
            Return miLocationId
        End Get
        Set(ByVal Value As Integer)
            miLocationId = Value
        End Set
    End Property

#End Region

#Region "Save Update"
    ''' <summary>
    ''' Save builds one INSERT whose thirteen columns are listed in the same order as the values
    ''' that follow, with Id left out, so adding a column means adding its value at the matching
    ''' position.
    ''' </summary>
    Public Function Save()
        Dim lsSQL As String
        Try
            lsSQL = "Insert Into B_ComplainRegister(RefNumber, Name, Address, MobileNo, EmailID, CreatedOn, " & vbCrLf & _
                    "IssueDescription, City, ResolvedOn, Status, ResolvedBy, Remarks, LocationId ) " & _
            "Values (" & GetQuote(RefNumber, False) & "," & _
                   GetQuote(Name, False) & "," & _
                   GetQuote(Address, False) & "," & _
                   GetQuote(MobileNo, False) & "," & _
                   GetQuote(EmailID, False) & "," & _
                   GetQuote(CreatedOn, False) & "," & _
                   GetQuote(IssueDescription, False) & "," & _
                   GetQuote(City, False) & "," & _
                   GetQuote(ResolvedOn, False) & "," & _
                   Status & "," & _
                   GetQuote(ResolvedBy, False) & "," & _
                   GetQuote(Remarks, False) & "," & _
                   LocationId & ")"
            ' Id is set from the value AddData returns. If anything throws, the error is logged
            ' and passed on to the caller, and Id keeps its previous value.
            Me.Id = AddData(lsSQL, "B_ComplainRegister", "DataSource", Nothing)
        Catch lopexp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS ", "B_ComplainRegister", "Save", lopexp.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Update rewrites every column except Id, so any property left unset overwrites the stored
    ''' value; load the row with GetMyDetail first when changing only some fields. Exceptions are
    ''' logged and not rethrown, so the caller cannot tell that the update failed.
    ''' </summary>
    Public Function Update()
        Dim lsSQL As String
        Try
            lsSQL = "Update B_ComplainRegister Set "
            lsSQL = lsSQL & "RefNumber = " & GetQuote(RefNumber, False) & "," & vbCrLf & _
                "Name = " & GetQuote(Name, False) & "," & vbCrLf & _
                "Address = " & GetQuote(Address, False) & "," & vbCrLf & _
                "MobileNo = " & GetQuote(MobileNo, False) & "," & vbCrLf & _
                "EmailID = " & GetQuote(EmailID, False) & "," & vbCrLf & _
                "CreatedOn = " & GetQuote(CreatedOn, False) & "," & vbCrLf & _
                "IssueDescription = " & GetQuote(IssueDescription, False) & "," & vbCrLf & _
                "City = " & GetQuote(City, False) & "," & vbCrLf & _
                "ResolvedOn = " & GetQuote(ResolvedOn, False) & "," & vbCrLf & _
                "Status = " & GetQuote(CStr(Status), False) & "," & vbCrLf & _
                "Remarks = " & GetQuote(Remarks, False) & "," & vbCrLf & _
                "LocationId = " & LocationId & "," & vbCrLf & _
                "ResolvedBy = " & GetQuote(ResolvedBy, False)

            ' The target row comes from Id, which is 0 on a fresh object, so Save or GetMyDetail
            ' must run first to point at an existing row.
            lsSQL = lsSQL & " Where ID = " & Id
            UpdateData(lsSQL, "DataSource", Nothing)
        Catch lopexp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS ", "B_ComplainRegister", "Update", lopexp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills this object from the row with ID piId; when no row matches, or the query throws
    ''' (logged, not rethrown), the properties keep their previous values.
    ''' </summary>
    Public Function GetMyDetail(ByVal piId As Integer)
        Dim lsSQL As String
        Dim lodstData As DataSet
        Try
            lsSQL = "Select Id, RefNumber, Name, Address, MobileNo, EmailID, CreatedOn,IssueDescription, City, ResolvedOn, Status, ResolvedBy, Remarks, LocationId From B_ComplainRegister Where ID = " & piId

            lodstData = GetData(lsSQL, "", Nothing, "DataSource", Nothing)
            ' Only the first row of the first table is copied.
            If (lodstData.Tables(0).Rows.Count > 0) Then
                Me.Ini(lodstData.Tables(0).Rows(0))
            End If
        Catch lexp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_AutoDCRRelease", "GetMyDetail", lexp.Message)
        Finally
            lodstData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies columns by name with implicit conversion to each property's type, so the row must
    ''' carry all fourteen named columns, and a DBNull value in a String or Date column raises
    ''' InvalidCastException. Being Friend, it can also fill instances from rows queried elsewhere
    ''' in the assembly.
    ''' </summary>
    Friend Sub Ini(ByVal pyDataRow As DataRow)
        Id = pyDataRow.Item("Id")
        RefNumber = pyDataRow.Item("RefNumber")
        Name = pyDataRow.Item("Name")
        Address = pyDataRow.Item("Address")
        MobileNo = pyDataRow.Item("MobileNo")
        EmailID = pyDataRow.Item("EmailID")
        CreatedOn = pyDataRow.Item("CreatedOn")
        IssueDescription = pyDataRow.Item("IssueDescription")
        City = pyDataRow.Item("City")
        ResolvedOn = pyDataRow.Item("ResolvedOn")
        ResolvedOn = pyDataRow.Item("ResolvedOn")
        Status = pyDataRow.Item("Status")
        ResolvedBy = pyDataRow.Item("ResolvedBy")
        Remarks = pyDataRow.Item("Remarks")
        LocationId = pyDataRow.Item("LocationId")
    End Sub

    ''' <summary>
    ''' Each argument is a comma-separated list of SQL literals rather than a single value, and
    ''' piLocationId is also a String list; for example "1, 4" yields LocationId IN (1, 4). Blank or
    ''' omitted arguments add no condition, so a call with none returns every complaint.
    ''' </summary>
    Public Function GetComplainByStatus(Optional ByVal msStatus As String = "", Optional ByVal msCity As String = "", Optional ByVal piLocationId As String = "") As DataSet
        Dim lsSQL As String
        Dim lodstData As DataSet

        Try
            ' "Where 1 = 1" lets each optional filter be appended the same way with " And ...".
            lsSQL = "Select Id, RefNumber, Name, Address, MobileNo, EmailID, CreatedOn,IssueDescription, City, ResolvedOn, Status, ResolvedBy, Remarks, LocationId From B_ComplainRegister Where 1 = 1"

            If Trim(msStatus) <> "" Then
                lsSQL = lsSQL & " And Status IN (" & LiteralList(msStatus) & ")"
            End If

            If Trim(msCity) <> "" Then
                lsSQL = lsSQL & " And City IN (" & LiteralList(msCity) & ")"
            End If

            If Trim(piLocationId) <> "" Then
                lsSQL = lsSQL & " And LocationId IN (" & LiteralList(piLocationId) & ")"
            End If
            lodstData = GetData(lsSQL, "", Nothing, "DataSource", Nothing)
            ' The Finally block clears only the local variable after the DataSet has been
            ' returned. On an exception the error is logged and the function ends without a
            ' Return, so the caller receives Nothing.
            Return lodstData
        Catch lexp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_AutoDCRRelease", "GetComplainByStatus", lexp.Message)
        Finally
            lodstData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Accepts the string only when it holds one or more comma-separated items, each either a
    ''' single-quoted string (optionally N-prefixed, with embedded quotes doubled) or a signed
    ''' integer or decimal, with spaces allowed around commas and at both ends. For example "'A',
    ''' 'B''C'" and "-3, 4.5" pass unchanged, while "3.", "1;2" or an empty string throw.
    ''' </summary>
    Private Function LiteralList(ByVal psList As String) As String
        Const lsItem As String = "(?:N?'(?:[^']|'')*'|[+-]?\d+(?:\.\d+)?)"
        ' \z anchors at the very end of the input, so a trailing newline is rejected, which $
        ' would have allowed.
        If Not Regex.IsMatch(psList, "^\s*" & lsItem & "(?:\s*,\s*" & lsItem & ")*\s*\z") Then
            ' Within GetComplainByStatus this exception is caught and logged, so that caller gets
            ' Nothing instead of the exception.
            Throw New ArgumentException("Invalid list value.")
        End If
        Return psList
    End Function

#End Region
End Class
