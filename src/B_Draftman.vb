' Holds one row of the B_Draftman table and reads or writes it through clsDataAccessFunctions,
' using SQL assembled as strings. Save and Update persist the fields, GetMyDetail fills them from
' one row via Ini_Process, and GetAllDraftMan lists rows joined to BP_MISC for a location name. A
' mobile number together with an authentication code is the lookup key for CheckAuthentication and
' UpdateAuthentication, while CheckForUniqueDraftMan uses the mobile number alone. Text arguments
' have their single quotes doubled before they are embedded. Status filters given as
' comma-separated strings pass through ToIntegerList, which re-emits them as parsed integers or
' throws.
Imports RALNETEC.DataAccess
Imports System.Data.OracleClient
Public Class B_Draftman
#Region "Variable Declaration"
    Private miId As Integer
    Private msName As String
    Private msAddress As String
    Private msCity As String
    Private miLocationId As Integer
    Private msState As String
    Private msEmailId As String
    ''' <summary>
    ''' CheckAuthentication and UpdateAuthentication match this value together with MobileNo.
    ''' </summary>
    Private msAuthenticationCode As String
    Private msMobileNo As String
    ''' <summary>
    ''' The read methods compare this against status lists such as "0" or "0,1", and their default
    ''' of "0" means only rows whose IsActive is 0 are considered.
    ''' </summary>
    Private miIsActive As Short
    Private miPinCode As Integer

#End Region

#Region "Property Declaration"
    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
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
    Public Property City() As String
        Get
            Return msCity
        End Get
        Set(ByVal Value As String)
            msCity = Value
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
    Public Property State() As String
        Get
            Return msState
        End Get
        Set(ByVal Value As String)
            msState = Value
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
    Public Property AuthenticationCode() As String
        Get
            Return msAuthenticationCode
        End Get
        Set(ByVal Value As String)
            msAuthenticationCode = Value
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
    Public Property IsActive() As Short
        Get
            Return miIsActive
        End Get
        Set(ByVal Value As Short)
            miIsActive = Value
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
#End Region

#Region "Save Draftman"


#Region "Save Function"
    ''' <summary>
    ''' Every column except Id goes into the insert, and afterwards Id holds what AddData returns
    ''' for the B_Draftman table name. Text goes through GetQuote and numbers go in bare, so
    ''' LocationId 4 and PinCode 12345 appear as 4 and 12345.
    ''' </summary>
    Public Function Save()
        Dim lsSql As String
        Try
            lsSql = "Insert Into B_Draftman (Name, Address, City, LocationId, State, EmailId, AuthenticationCode, MobileNo, IsActive, PinCode ) " & _
                    " Values (" & GetQuote(msName) & "," & _
                    GetQuote(msAddress) & "," & _
                    GetQuote(msCity) & "," & _
                    miLocationId & "," & _
                    GetQuote(msState) & "," & _
                    GetQuote(msEmailId) & "," & _
                    GetQuote(msAuthenticationCode) & "," & _
                    GetQuote(msMobileNo) & "," & _
                    miIsActive & "," & _
                    miPinCode & ")"

            miId = clsDataAccessFunctions.AddData(lsSql.ToString, "B_Draftman")


        Catch Excep As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Draftman", "Save", Excep.Message)
            ' After logging, the failure is raised again from the Err object, so the caller still
            ' sees the save fail.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function
#End Region

#Region "Update Function"
    ''' <summary>
    ''' Rewrites all the columns of the row whose Id equals the current Id, so Id must be filled
    ''' first, by Save or GetMyDetail; while Id is still 0 the filter reads Where Id=0.
    ''' </summary>
    Public Function Update()
        Dim lsSql As String
        Try
            lsSql = " Update B_Draftman Set Name= " & GetQuote(msName) & ", Address=" & GetQuote(msAddress) & _
                ", City=" & GetQuote(msCity) & _
                ", LocationId=" & GetQuote(miLocationId) & _
                ", State=" & GetQuote(msState) & _
                ", EmailId=" & GetQuote(msEmailId) & _
                ", AuthenticationCode=" & GetQuote(msAuthenticationCode) & _
                ", IsActive=" & miIsActive & _
                ", PinCode=" & miPinCode & _
                ", MobileNo=" & GetQuote(msMobileNo)
            lsSql = lsSql & " Where Id=" & (miId)
            clsDataAccessFunctions.UpdateData(lsSql.ToString)

        Catch Excep As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Draftman", "Update", Excep.Message)
            Throw Excep
        Finally
            lsSql = Nothing

        End Try
    End Function
#End Region

#End Region
    ''' <summary>
    ''' The left join keeps draftsmen whose LocationId has no BP_MISC row, and Isnull turns their
    ''' missing Description into an empty LocationName. ToIntegerList runs inside the Try, so a
    ''' status string such as "0,x" fails there; that failure and any query error are only logged,
    ''' and the function then returns Nothing.
    ''' </summary>
    Public Function GetAllDraftMan(Optional ByVal piIsActive As String = "0") As DataSet
        Dim lsSql As String
        Dim loDataSet As DataSet
        Try
            lsSql = "Select  DM.Id, Name, Address, City, LocationId, State, EmailId, AuthenticationCode, MobileNo, IsActive, PinCode, Isnull(Description,'') as LocationName " & _
                    " From B_Draftman DM Left Outer Join BP_MISC MC ON MC.Id=DM.LocationId" & _
                    " Where IsActive IN (" & ToIntegerList(piIsActive) & ")"
            ' Ascending order puts status 0 rows ahead of status 1 rows when both are requested.
            lsSql = lsSql & " order by IsActive Asc "
            loDataSet = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")
            GetAllDraftMan = loDataSet
        Catch Excep As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_Draftman", "GetAllDraftMan", Excep.Message)
        Finally
            lsSql = Nothing
            loDataSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Results reach the caller only through the properties that Ini_Process fills, because nothing
    ''' is assigned as the function's return value. When no row has this Id the fields stay as they
    ''' were, and errors are logged and thrown again.
    ''' </summary>
    Public Function GetMyDetail(ByVal piId As Integer) As DataSet
        Dim lsSql As String
        Dim loDataSet As DataSet
        Try
            lsSql = "Select  Id, Name, Address, City, LocationId , State, EmailId, AuthenticationCode, MobileNo, PinCode, IsActive " & _
                     " From B_Draftman Where Id=" & piId

            loDataSet = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")
            If loDataSet.Tables(0).Rows.Count > 0 Then
                Ini_Process(loDataSet.Tables(0).Rows(0))
            End If
        Catch Excep As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_Draftman", "GetMyDetail", Excep.Message)
            Throw Excep
        Finally
            lsSql = Nothing
            loDataSet = Nothing
        End Try
    End Function

#Region "Load from data row"
    ''' <summary>
    ''' Each column is assigned through its property with implicit conversion, so the row must
    ''' contain these eleven columns, and a DBNull in any of them raises InvalidCastException; the
    ''' SELECT in GetMyDetail supplies them.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = pyDataRow("Id")
        Name = pyDataRow("Name")
        Address = pyDataRow("Address")
        LocationId = pyDataRow("LocationId")
        City = pyDataRow("City")
        State = pyDataRow("State")
        EmailId = pyDataRow("EmailId")
        AuthenticationCode = pyDataRow("AuthenticationCode")
        MobileNo = pyDataRow("MobileNo")
        IsActive = pyDataRow("IsActive")
        PinCode = pyDataRow("PinCode")
    End Sub

    ''' <summary>
    ''' The code changes only when a row matches the mobile number, the old code and the status. The
    ''' SELECT checks for such a row and returns False when there is none. The UPDATE repeats the
    ''' same filter, so every matching row receives the new code. For example, mobile 98, old code
    ''' A1, new code B2 and status 1 finds a row, sets AuthenticationCode='B2' and returns True.
    ''' </summary>
    Public Function UpdateAuthentication(ByVal psMobileNo As String, ByVal psOldAuthenticationCode As String, ByVal psNewAuthenticationCode As String, ByVal piIsActive As Short) As Boolean
        Dim lsSql As String
        Dim loDataTable As DataTable
        Dim liId As Integer
        Try
            ' lsSql starts as Nothing, which concatenation treats as an empty string.
            lsSql = lsSql & "Select Id From  B_Draftman Where MobileNo='" & Replace(psMobileNo, "'", "''") & "' And AuthenticationCode='" & Replace(psOldAuthenticationCode, "'", "''") & "' And IsActive=" & piIsActive
            loDataTable = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource").Tables(0)
            If loDataTable.Rows.Count > 0 Then
                lsSql = " Update B_Draftman Set AuthenticationCode= '" & Replace(psNewAuthenticationCode, "'", "''") & "'"
                lsSql = lsSql & " Where MobileNo='" & Replace(psMobileNo, "'", "''") & "' And AuthenticationCode='" & Replace(psOldAuthenticationCode, "'", "''") & "' And IsActive=" & piIsActive
                clsDataAccessFunctions.UpdateData(lsSql.ToString)
                Return True
            Else
                Return False

            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "UpdateAuthentication", "Update", ex.Message)
            Throw ex
        Finally
            lsSql = Nothing
        End Try
    End Function

#End Region
#Region "Update Draftman"
    ''' <summary>
    ''' Sets the status of the row with this Id, and also its code when the given code is not blank
    ''' after trimming, then reads back the mobile number for the caller. UpdateDraftman(7, 1) runs
    ''' Update B_Draftman Set IsActive= 1 Where Id=7, and the result is "" when no row has Id 7.
    ''' </summary>
    Public Function UpdateDraftman(ByVal piId As Integer, ByVal piIsActive As Short, Optional ByVal psAuthenticationCode As String = "") As String
        Dim lsSql As String
        Dim lsMobNo As String
        Dim loDataTable As DataTable
        Try
            lsSql = " Update B_Draftman Set IsActive= " & piIsActive
            If Trim(psAuthenticationCode) <> "" Then
                lsSql = lsSql & " , AuthenticationCode='" & Replace(psAuthenticationCode, "'", "''") & "'"
            End If
            lsSql = lsSql & " Where Id=" & piId
            clsDataAccessFunctions.UpdateData(lsSql.ToString)

            ' The mobile number is read only after the update, so it comes from the same row whose
            ' status was just changed.
            lsSql = "Select  MobileNo From B_Draftman Where Id=" & piId
            loDataTable = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource").Tables(0)
            If loDataTable.Rows.Count > 0 Then
                Return loDataTable.Rows(0).Item("MobileNo")

            Else
                Return ""
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "UpdateDraftman", "Update", ex.Message)
            Throw ex
        Finally
            lsSql = Nothing
        End Try
    End Function
#End Region

#Region "Check For Unique"
    ''' <summary>
    ''' Returns True when a row with this mobile number and one of the listed statuses already
    ''' exists, so True means the number is taken rather than unique. There is no Try block, so a
    ''' bad status string or a query error reaches the caller.
    ''' </summary>
    Public Function CheckForUniqueDraftMan(ByVal psMobileNo As String, Optional ByVal piIsActive As String = "0") As Boolean
        Dim lsSql As String
        Dim loDataTable As DataTable

        lsSql = " Select MobileNo From B_Draftman Where MobileNo='" & Replace(psMobileNo, "'", "''") & "' And IsActive In (" & ToIntegerList(piIsActive) & ")"
        loDataTable = clsDataAccessFunctions.GetData(lsSql.ToString, , , ).Tables(0)
        lsSql = Nothing
        If loDataTable.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the Id of the first row matching the mobile number, code and status list, or 0 when
    ''' none matches; with no handler here, errors reach the caller.
    ''' </summary>
    Public Function CheckAuthentication(ByVal psMobileNo As String, ByVal psAuthenticationCode As String, Optional ByVal piIsActive As String = "0") As Integer
        Dim lsSql As String
        Dim loDataTable As DataTable

        lsSql = " Select Id, MobileNo From B_Draftman Where MobileNo='" & Replace(psMobileNo, "'", "''") & "' And AuthenticationCode='" & Replace(psAuthenticationCode, "'", "''") & "' And IsActive In (" & ToIntegerList(piIsActive) & ")"
        loDataTable = clsDataAccessFunctions.GetData(lsSql.ToString, , , ).Tables(0)
        lsSql = Nothing
        If loDataTable.Rows.Count > 0 Then
            Return loDataTable.Rows(0).Item("Id")
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Rewrites a comma-separated list as integers so it can be placed inside IN ( ). Each part is
    ''' trimmed and parsed with the invariant culture, so " 0, 1" becomes "0,1" and "+2" becomes
    ''' "2". A non-numeric part, an empty part such as the middle one in "1,,2", or an empty input
    ''' throws FormatException, and a value outside the Integer range throws OverflowException.
    ''' </summary>
    Private Shared Function ToIntegerList(ByVal psValues As String) As String
        Dim laParts() As String = Split(psValues, ",")
        For liIndex As Integer = 0 To laParts.Length - 1
            laParts(liIndex) = Integer.Parse(Trim(laParts(liIndex)), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", laParts)
    End Function

#End Region
End Class
