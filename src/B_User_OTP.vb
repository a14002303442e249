' Holds one one-time-password record for a person and stores it in the B_User_OTP table through
' shared data-access helpers that take SQL text built from the properties. Save first sets every
' earlier row for the same UniqueNo and device type to Expired, then inserts the current values
' and keeps the new key in Id. Because IsValid and CheckOTP accept only Pending rows, those
' earlier codes can no longer pass either check. The GetUserDetail methods fill only UserId and
' MobileNo from the first matching row.
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class B_User_OTP
    ''' <summary>
    ''' Stored as integers in UserType columns. The GetUserDetail methods branch only on Developer,
    ''' so Employee and Consultant are handled the same way.
    ''' </summary>
    Public Enum enPersonType
        Employee = 1
        Consultant = 2
        Developer = 3
    End Enum
    Public Enum enDeviceType
        Android = 1
        iOS = 2
    End Enum
    ''' <summary>
    ''' Stored as integers in Status. Save writes Expired (3) to older rows, CheckOTP writes
    ''' Verified (2), and IsValid and CheckOTP accept only Pending (1).
    ''' </summary>
    Public Enum enOTPStatus
        Pending = 1
        Verified = 2
        Expired = 3
    End Enum
    Private miId As Integer
    Private menUserType As enPersonType
    Private miUserId As Integer
    Private msUniqueNo As String
    Private msMobileNo As String
    Private msIMEI_No As String
    Private menDevice_Type As enDeviceType
    Private msOTP_No As String
    Private mdtCreatedOn As Date
    ''' <summary>
    ''' IsValid and CheckOTP compare this against the current time, so a code stays usable while
    ''' ValidTill is at or after now.
    ''' </summary>
    Private mdtValidTill As Date
    ''' <summary>
    ''' Save, Update and UpdateByUniqueNo write this field as it stands, so callers must set it
    ''' before saving. Its default of 0 matches no enOTPStatus member.
    ''' </summary>
    Private menStatus As enOTPStatus
#Region "Property"
    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property UserType() As enPersonType
        Get
            Return menUserType
        End Get
        Set(ByVal Value As enPersonType)
            menUserType = Value
        End Set
    End Property

    Public Property UserId() As Integer
        Get
            Return miUserId
        End Get
        Set(ByVal Value As Integer)
            miUserId = Value
        End Set
    End Property

    Public Property UniqueNo() As String
        Get
            Return msUniqueNo
        End Get
        Set(ByVal Value As String)
            msUniqueNo = Value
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

    Public Property IMEI_No() As String
        Get
            Return msIMEI_No
        End Get
        Set(ByVal Value As String)
            msIMEI_No = Value
        End Set
    End Property

    Public Property Device_Type() As enDeviceType
        Get
            Return menDevice_Type
        End Get
        Set(ByVal Value As enDeviceType)
            menDevice_Type = Value
        End Set
    End Property

    Public Property OTP_No() As String
        Get
            Return msOTP_No
        End Get
        Set(ByVal Value As String)
            msOTP_No = Value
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

    Public Property ValidTill() As Date
        Get
            Return mdtValidTill
        End Get
        Set(ByVal Value As Date)
            mdtValidTill = Value
        End Set
    End Property

    Public Property Status() As enOTPStatus
        Get
            Return menStatus
        End Get
        Set(ByVal Value As enOTPStatus)
            menStatus = Value
        End Set
    End Property
#End Region

    Public Function Save()
        Dim lsSql As String
        Try
            ' All rows with this UniqueNo and device type are expired, whichever user owns them.
            ' Single quotes are doubled so the value stays inside the SQL literal: ab'c becomes
            ' ab''c.
            lsSql = " Update B_User_OTP Set Status=" & enOTPStatus.Expired & " Where UniqueNo='" & Replace(UniqueNo, "'", "''") & "' And  Device_Type=" & Device_Type

            UpdateData(lsSql.ToString, "DataSource", Nothing)
            ' Dates and strings pass through GetQuote. Enums and UserId are concatenated as
            ' integers, so UserType Consultant writes 2 and device type iOS writes 2.
            lsSql = "Insert Into B_User_OTP (UserType, UserId, UniqueNo, MobileNo, IMEI_No, Device_Type, OTP_No, CreatedOn, ValidTill, Status ) " & _
             " Values (" & UserType & "," & UserId & "," & GetQuote(UniqueNo, False) & "," & GetQuote(MobileNo, False) & "," & GetQuote(IMEI_No, False) & "," & Device_Type & "," & GetQuote(OTP_No, False) & "," & GetQuote(CreatedOn, False) & "," & GetQuote(ValidTill, False) & "," & menStatus & ")"

            ' AddData receives the table name, and its return value becomes Id, which Update later
            ' uses in its WHERE clause.
            Id = AddData(lsSql.ToString, "B_User_OTP", "DataSource", Nothing)

        Catch ex As Exception
            ' Raises again with the original error number, source and description. No ErrorLog
            ' entry is written here.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function

    Public Function Update()
        Dim lsSql As String
        Try
            ' Overwrites the editable columns but not UserType, UserId or CreatedOn. Those three
            ' fields, together with Id, identify the row, so if any of them differs from the
            ' stored row, nothing is changed.
            lsSql = " Update B_User_OTP Set UniqueNo= " & GetQuote(UniqueNo, False) & ", MobileNo=" & GetQuote(MobileNo, False) & ", IMEI_No=" & GetQuote(IMEI_No, False) & _
            ", Device_Type=" & Device_Type & ", OTP_No=" & GetQuote(OTP_No, False) & _
            ", Status=" & menStatus & ", ValidTill=" & GetQuote(ValidTill, False)

            lsSql = lsSql & " Where Id=" & miId & " And UserId=" & UserId & " And UserType=" & UserType

            UpdateData(lsSql.ToString, "DataSource", Nothing)
        Catch ex As Exception
            ' The error is logged and then thrown again, so callers of Update see the failure.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_User_OTP", "Update", ex.Message)
            Throw (ex)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Matches only on the given UniqueNo, so every row with that value receives the same MobileNo,
    ''' IMEI, device type, OTP, status and expiry, across users and device types. The UniqueNo
    ''' column itself is not changed.
    ''' </summary>
    Public Function UpdateByUniqueNo(ByVal psUniqueNo As String)
        Dim lsSql As String
        Try
            lsSql = " Update B_User_OTP Set MobileNo=" & GetQuote(MobileNo, False) & ", IMEI_No=" & GetQuote(IMEI_No, False) & _
            ", Device_Type=" & Device_Type & ", OTP_No=" & GetQuote(OTP_No, False) & _
            ", Status=" & menStatus & ", ValidTill=" & GetQuote(ValidTill, False)

            lsSql = lsSql & " Where UniqueNo='" & Replace(psUniqueNo, "'", "''") & "'"

            UpdateData(lsSql.ToString, "DataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_User_OTP", "UpdateByUniqueNo", ex.Message)
            Throw (ex)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Developer users are joined to B_FirmDetails and get the firm id as UserId and the firm's
    ''' MobileNo. Other types are joined to Person and get Person.Mobile. Both queries filter on
    ''' RegistrationNo. With no rows, the properties keep their previous values, and exceptions are
    ''' logged and not thrown again.
    ''' </summary>
    Public Function GetUserDetail(ByVal psUniqueNo As String, ByVal penUserType As enPersonType, Optional ByVal psIMEI_No As String = "")
        Dim lsSql As String
        Dim ldtbResult As DataTable
        Try
            If penUserType = B_User_OTP.enPersonType.Developer Then
                lsSql = "Select Id, UserType, FD.FirmId as UserId, UniqueNo, FD.MobileNo, IMEI_No, Device_Type, OTP_No, O.CreatedOn, ValidTill, O.Status  From B_User_OTP O Left Outer Join B_FirmDetails FD On O.UserId=FD.FirmId Where RegistrationNo='" & Replace(psUniqueNo, "'", "''") & "'"
            Else
                lsSql = "Select Id, UserType, UserId, UniqueNo, P.Mobile as MobileNo, IMEI_No, Device_Type, OTP_No, O.CreatedOn, ValidTill, O.Status From B_User_OTP O Left Outer Join Person P On O.UserId=P.PersonId Where RegistrationNo='" & Replace(psUniqueNo, "'", "''") & "'"
            End If
            ' Only the first table of the returned set is read.
            ldtbResult = GetData(lsSql, "", Nothing, "DataSource", Nothing).Tables(0)
            If ldtbResult.Rows.Count > 0 Then
                Ini_Process(ldtbResult.Rows(0))
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_FirmDetails", "GetFirmDetailById", ex.Message)
        Finally
            lsSql = Nothing
            ldtbResult = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For Developer, reads B_FirmDetails directly by PANCardNo, so no OTP row has to exist. Other
    ''' types use the same Person join and RegistrationNo filter as GetUserDetail. Both queries
    ''' return the UserId and MobileNo columns that Ini_Process reads.
    ''' </summary>
    Public Function GetUserDetailByUniqueNo(ByVal psUniqueNo As String, ByVal penUserType As enPersonType)
        Dim lsSql As String
        Dim ldtbResult As DataTable
        Try
            If penUserType = B_User_OTP.enPersonType.Developer Then
                lsSql = "Select FD.FirmId as UserId,  MobileNo From B_FirmDetails FD Where PANCardNo='" & Replace(psUniqueNo, "'", "''") & "'"
            Else
                lsSql = "Select Id, UserType, UserId, UniqueNo, P.Mobile as MobileNo, IMEI_No, Device_Type, OTP_No, O.CreatedOn, ValidTill, O.Status From B_User_OTP O Left Outer Join Person P On O.UserId=P.PersonId Where RegistrationNo='" & Replace(psUniqueNo, "'", "''") & "'"
            End If
            ldtbResult = GetData(lsSql, "", Nothing, "DataSource", Nothing).Tables(0)
            If ldtbResult.Rows.Count > 0 Then
                Ini_Process(ldtbResult.Rows(0))
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_FirmDetails", "GetUserDetailByUniqueNo", ex.Message)
        Finally
            lsSql = Nothing
            ldtbResult = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when a Pending row matches UniqueNo, IMEI and OTP exactly and ValidTill is
    ''' not yet past. For example, with ValidTill at 10:05, a check at 10:04 passes and a check at
    ''' 10:06 fails. Nothing is changed, so the same code can be checked again.
    ''' </summary>
    Public Function IsValid(ByVal psUniqueNo As String, ByVal sIMEIno As String, ByVal iUserOTP As String) As Boolean
        Dim lsSql As String
        Dim ldtbResult As DataTable
        Try
            lsSql = "Select Id, UserType, UserId, UniqueNo, MobileNo, IMEI_No, Device_Type, OTP_No, CreatedOn, ValidTill, Status  From B_User_OTP Where Status=" & enOTPStatus.Pending & " And UniqueNo='" & Replace(psUniqueNo, "'", "''") & "' And IMEI_No='" & Replace(sIMEIno, "'", "''") & "' And OTP_No='" & Replace(iUserOTP, "'", "''") & "'"
            lsSql = lsSql & " And ValidTill>=" & GetQuote(Date.Now, False)
            ldtbResult = GetData(lsSql, "", Nothing, "DataSource", Nothing).Tables(0)
            If ldtbResult.Rows.Count > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            ' After logging, the function ends without a Return and so yields the Boolean default,
            ' False.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_User_OTP", "IsValid", ex.Message)
        Finally
            lsSql = Nothing
            ldtbResult = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same match as IsValid. On success it returns the row's UserId and marks the code
    ''' used; 0 means no valid match was found.
    ''' </summary>
    Public Function CheckOTP(ByVal psUniqueNo As String, ByVal sIMEIno As String, ByVal iUserOTP As String) As Integer
        Dim lsSql As String
        Dim ldtbResult As DataTable
        Try
            lsSql = "Select Id, UserType, UserId, UniqueNo, MobileNo, IMEI_No, Device_Type, OTP_No, CreatedOn, ValidTill, Status  From B_User_OTP Where Status=" & enOTPStatus.Pending & " And UniqueNo='" & Replace(psUniqueNo, "'", "''") & "' And IMEI_No='" & Replace(sIMEIno, "'", "''") & "' And OTP_No='" & Replace(iUserOTP, "'", "''") & "'"
            lsSql = lsSql & " And ValidTill>=" & GetQuote(Date.Now, False)
            Dim liUserId As Integer
            ldtbResult = GetData(lsSql, "", Nothing, "DataSource", Nothing).Tables(0)
            If ldtbResult.Rows.Count > 0 Then
                liUserId = ldtbResult.Rows(0)("UserId")
                lsSql = ""
                ''Update Status for same userId and user type as Verified
                lsSql = " Update B_User_OTP Set Status=" & enOTPStatus.Verified
                ' The update is scoped to the user rather than the matched Id, so any other
                ' Pending codes that user holds, on any device, also stop passing IsValid and
                ' CheckOTP.
                lsSql = lsSql & " Where UserId=" & liUserId & " And UserType=" & ldtbResult.Rows(0)("UserType")

                UpdateData(lsSql.ToString, "DataSource", Nothing)
            Else
                liUserId = 0
            End If
            Return liUserId
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_User_OTP", "CheckOTP", ex.Message)
        Finally
            lsSql = Nothing
            ldtbResult = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies only UserId and MobileNo, which every GetUserDetail query returns. A DBNull in either
    ''' column makes the conversion throw, and the calling method logs it.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        UserId = pyDataRow("UserId")
        MobileNo = pyDataRow("MobileNo")
    End Sub
    ''' <summary>
    ''' Loads every column of a full B_User_OTP row, such as the column list selected by IsValid and
    ''' CheckOTP. The enum columns are converted from their stored integers by assignment.
    ''' </summary>
    Friend Sub Ini_ProcessDetail(ByVal pyDataRow As DataRow)
        UserId = pyDataRow("UserId")
        MobileNo = pyDataRow("MobileNo")
        Id = pyDataRow("Id")
        UserType = pyDataRow("UserType")
        UserId = pyDataRow("UserId")
        MobileNo = pyDataRow("MobileNo")
        IMEI_No = pyDataRow("IMEI_No")
        Device_Type = pyDataRow("Device_Type")
        OTP_No = pyDataRow("OTP_No")
        CreatedOn = pyDataRow("CreatedOn")
        ValidTill = pyDataRow("ValidTill")
        Status = pyDataRow("Status")
    End Sub
End Class
