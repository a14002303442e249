Imports Xunit

''' <summary>
''' One-time passwords, registered devices and rate cards of users, run through the library's classes
''' against the database stand-in. OTP validity is set relative to the clock, so no test depends on the run date.
''' </summary>
Public Class UserSecurityTests

    ''' <summary>
    ''' xUnit runs this before each test, so ids and counts below start from empty tables.
    ''' </summary>
    Public Sub New()
        Empty("B_User_OTP", "Person", "B_FirmDetails", "Person_Security", "Person_RateCard")
    End Sub

    ''' <summary>A Person row (the library has no Save for it), its key read from the RETURNING clause.</summary>
    Private Shared Function AddPerson(ByVal psRegistrationNo As String, ByVal psMobile As String) As Integer
        ' RETURNING hands the new key back as the one value of the one row, which Run returns as
        ' an Object and the Integer return converts.
        Return Run("INSERT INTO Person (Name, RegistrationNo, Mobile) VALUES ('Architect', @p0, @p1) RETURNING PersonId", psRegistrationNo, psMobile)
    End Function

    Private Shared Function SaveOtp(ByVal piUserId As Integer, ByVal psUniqueNo As String, ByVal psIMEI As String, ByVal penDevice As B_User_OTP.enDeviceType,
                                    ByVal psOTP As String, ByVal piValidMinutes As Integer) As B_User_OTP
        ' ValidTill is set from the clock, so a negative number of minutes saves a code already
        ' past due; UserType is always Consultant here, and MobileNo differs from the Person
        ' row's.
        Dim lobjOtp As New B_User_OTP With {.UserType = B_User_OTP.enPersonType.Consultant, .UserId = piUserId, .UniqueNo = psUniqueNo,
            .MobileNo = "9800000001", .IMEI_No = psIMEI, .Device_Type = penDevice, .OTP_No = psOTP, .CreatedOn = Date.Now,
            .ValidTill = Date.Now.AddMinutes(piValidMinutes), .Status = B_User_OTP.enOTPStatus.Pending}
        lobjOtp.Save()
        Return lobjOtp
    End Function

    <Fact>
    Public Sub OtpIsIssuedLookedUpCheckedAndConsumed()
        Dim liPerson As Integer = AddPerson("CA/2020/17", "9811111111")
        Dim lobjOtp As B_User_OTP = SaveOtp(liPerson, "CA/2020/17", "IMEI-1", B_User_OTP.enDeviceType.Android, "482913", 10)
        Assert.True(lobjOtp.Id > 0)

        Dim lobjUser As New B_User_OTP
        ' The lookup goes by registration number and user type to the Person row, so MobileNo is
        ' the person's number, not the one on the OTP row.
        lobjUser.GetUserDetail("CA/2020/17", B_User_OTP.enPersonType.Consultant)
        Assert.Equal(liPerson, lobjUser.UserId)
        Assert.Equal("9811111111", lobjUser.MobileNo)

        ' IsValid does not consume the code; CheckOTP does and returns the user.
        Assert.True(lobjOtp.IsValid("CA/2020/17", "IMEI-1", "482913"))
        ' A second IsValid with the same code still passes, so checking leaves the code pending.
        Assert.True(lobjOtp.IsValid("CA/2020/17", "IMEI-1", "482913"))
        Assert.Equal(liPerson, lobjOtp.CheckOTP("CA/2020/17", "IMEI-1", "482913"))
        ' After CheckOTP consumed the code, neither check accepts it again.
        Assert.False(lobjOtp.IsValid("CA/2020/17", "IMEI-1", "482913"))
        Assert.Equal(0, lobjOtp.CheckOTP("CA/2020/17", "IMEI-1", "482913"))

        ' Update re-issues the row as pending with a new code; UpdateByUniqueNo moves every row to another device.
        lobjOtp.OTP_No = "777001"
        lobjOtp.Status = B_User_OTP.enOTPStatus.Pending
        ' Setting the status back to Pending with a new code makes the row valid once more.
        lobjOtp.Update()
        Assert.True(lobjOtp.IsValid("CA/2020/17", "IMEI-1", "777001"))
        lobjOtp.IMEI_No = "IMEI-2"
        ' Every row of that UniqueNo takes the instance's IMEI, so the code now passes only from
        ' IMEI-2.
        lobjOtp.UpdateByUniqueNo("CA/2020/17")
        Assert.False(lobjOtp.IsValid("CA/2020/17", "IMEI-1", "777001"))
        Assert.True(lobjOtp.IsValid("CA/2020/17", "IMEI-2", "777001"))
    End Sub

    <Fact>
    Public Sub DeveloperIsLookedUpThroughItsFirm()
        Dim lobjFirm As New B_FirmDetails With {.FirmName = "Skyline Builders", .FirmType = clsEnums.enFirmType.Partnership_Firm,
            .MobileNo = "9822222222", .PANCardNo = "ABCDE1234F", .RegistrationNo = "DEV/7", .ValidUpTo = #1/1/2030#}
        lobjFirm.Save()
        Assert.True(lobjFirm.FirmId > 0)

        Dim lobjUser As New B_User_OTP
        ' For a developer the PAN finds the firm, and UserId is the FirmId with the firm's mobile.
        lobjUser.GetUserDetailByUniqueNo("ABCDE1234F", B_User_OTP.enPersonType.Developer)
        Assert.Equal(lobjFirm.FirmId, lobjUser.UserId)
        Assert.Equal("9822222222", lobjUser.MobileNo)

        SaveOtp(lobjFirm.FirmId, "DEV/7", "IMEI-9", B_User_OTP.enDeviceType.iOS, "100200", 10)
        lobjUser = New B_User_OTP
        ' The firm is also found by its registration number, giving the same id and mobile.
        lobjUser.GetUserDetail("DEV/7", B_User_OTP.enPersonType.Developer)
        Assert.Equal(lobjFirm.FirmId, lobjUser.UserId)
        Assert.Equal("9822222222", lobjUser.MobileNo)
    End Sub

    <Fact>
    Public Sub NewCodeExpiresOlderCodesOfTheSameDeviceAndExpiredCodesAreRefused()
        Dim lobjOtp As B_User_OTP = SaveOtp(41, "CA/1", "IMEI-A", B_User_OTP.enDeviceType.Android, "111111", 10)
        SaveOtp(41, "CA/1", "IMEI-I", B_User_OTP.enDeviceType.iOS, "222222", 10)
        ' A new code for IMEI-A expires the earlier IMEI-A code but not the iOS code of the same
        ' user.
        SaveOtp(41, "CA/1", "IMEI-A", B_User_OTP.enDeviceType.Android, "333333", 10)
        Assert.False(lobjOtp.IsValid("CA/1", "IMEI-A", "111111"))
        Assert.True(lobjOtp.IsValid("CA/1", "IMEI-A", "333333"))
        Assert.True(lobjOtp.IsValid("CA/1", "IMEI-I", "222222"))
        ' Code, IMEI and UniqueNo must all match.
        Assert.False(lobjOtp.IsValid("CA/1", "IMEI-I", "333333"))
        ' A UniqueNo other than the one saved gives 0.
        Assert.Equal(0, lobjOtp.CheckOTP("CA/2", "IMEI-A", "333333"))

        ' A pending code past its ValidTill is refused by both checks.
        SaveOtp(42, "CA/3", "IMEI-X", B_User_OTP.enDeviceType.Android, "444444", -1)
        ' The code's ValidTill is one minute in the past, so it is refused though still pending.
        Assert.False(lobjOtp.IsValid("CA/3", "IMEI-X", "444444"))
        Assert.Equal(0, lobjOtp.CheckOTP("CA/3", "IMEI-X", "444444"))

        ' The same holds on a server whose culture writes dates in another calendar.
        Dim lobjCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The th-TH culture counts years in the Thai Buddhist calendar, 543 ahead; the valid and
        ' the expired code must keep their results under it.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("th-TH")
        Try
            Assert.True(lobjOtp.IsValid("CA/1", "IMEI-A", "333333"))
            Assert.False(lobjOtp.IsValid("CA/3", "IMEI-X", "444444"))
        Finally
            ' Restoring the culture in Finally keeps later tests on this thread in their own
            ' culture even when an assertion fails.
            Threading.Thread.CurrentThread.CurrentCulture = lobjCulture
        End Try
    End Sub

    <Fact>
    Public Sub CheckedCodeLeavesTheCodeOfAFirmWithTheSameIdPending()
        Dim lobjOtp As B_User_OTP = SaveOtp(43, "CA/4", "IMEI-C", B_User_OTP.enDeviceType.Android, "555555", 10)
        Dim lobjFirmOtp As B_User_OTP = SaveOtp(43, "DEV/4", "IMEI-D", B_User_OTP.enDeviceType.Android, "666666", 10)
        ' Firm 43 (a developer) shares its number with person 43; its code is re-issued under its own user type.
        lobjFirmOtp.UserType = B_User_OTP.enPersonType.Developer
        ' Saved again under the Developer type, the firm's code stays apart from person 43's, so
        ' consuming the person's code leaves it pending.
        lobjFirmOtp.Save()
        Assert.Equal(43, lobjOtp.CheckOTP("CA/4", "IMEI-C", "555555"))
        Assert.True(lobjOtp.IsValid("DEV/4", "IMEI-D", "666666"))
    End Sub

    <Fact>
    Public Sub DeviceIsRegisteredCountedUpdatedAndDeactivated()
        Dim lobjDevice As New Person_Security With {.PersonID = 12, .Description = "Office PC", .Caption = "Desk", .MACAddress = "00-1A-2B-3C-4D-5E",
            .MobileNo = "9833333333", .PersonName = "A. Rao", .IsActive = 1, .MachineName = "WS-12", .DeviceType = Person_Security.enDeviceType.System,
            .PublicKey = "KEY-1"}
        lobjDevice.Save()
        Assert.True(lobjDevice.Id > 0)
        ' Empty strings and omitted arguments fill the filters not used; with IsActive "1" the one
        ' active device with this MAC is counted, and adding Android as device type gives 0.
        Assert.Equal(1, lobjDevice.GetCount(12, "", "", "00-1A-2B-3C-4D-5E", , , "1"))
        Assert.Equal(0, lobjDevice.GetCount(12, "", "", "00-1A-2B-3C-4D-5E", , , "1", Person_Security.enDeviceType.Android))
        ' GetId finds the device by description, caption, mobile and name, with an empty MAC.
        Assert.Equal(lobjDevice.Id, lobjDevice.GetId(12, "Office PC", "Desk", "", "9833333333", "A. Rao", "1"))

        Dim lobjRead As New Person_Security
        lobjRead.GetMyDetail(lobjDevice.Id)
        Assert.Equal("WS-12", lobjRead.MachineName)
        Assert.Equal(Person_Security.enDeviceType.System, lobjRead.DeviceType)
        lobjRead.MachineName = "WS-13"
        lobjRead.DeviceType = Person_Security.enDeviceType.Android
        ' Update writes the new machine name and device type, which the list below reads.
        lobjRead.Update()

        ' With IsActive 0 the device drops out of the active count.
        lobjDevice.UpdateIsActive(lobjDevice.Id, 0)
        Assert.Equal(0, lobjDevice.GetCount(12, "", "", "", , , "1"))
        ' IsActive "0,1" lists both states, and the Android filter now matches the updated device;
        ' IsActive comes back as a Short.
        Dim lobjList As DataTable = lobjDevice.GetPerson_Security(12, "0,1", Person_Security.enDeviceType.Android).Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("WS-13", lobjList.Rows(0)("MachineName"))
        Assert.Equal(0S, lobjList.Rows(0)("IsActive"))
        ' GetAllPerson_Security("0") lists the one inactive device.
        Assert.Equal(1, lobjDevice.GetAllPerson_Security("0").Tables(0).Rows.Count)

        ' The IsActive list takes whole numbers only: anything else is logged and nothing comes back.
        Assert.Null(lobjDevice.GetPerson_Security(12, "1) OR (1=1"))
    End Sub

    <Fact>
    Public Sub RateCardIsSavedReadAndUpdated()
        Dim lobjCard As New Person_RateCard With {.PersonID = 12, .Rate = 1250.5, .ValidFrom = #4/1/2024#, .ValidTo = #3/31/2025#}
        lobjCard.Save()
        Assert.True(lobjCard.Id > 0)

        Dim lobjRead As New Person_RateCard
        lobjRead.GetMyDetail(lobjCard.Id)
        Assert.Equal(1250.5, lobjRead.Rate)
        Assert.Equal(#3/31/2025#, lobjRead.ValidTo)
        lobjRead.Rate = 1400
        lobjRead.ValidTo = #3/31/2026#
        ' Update writes the new rate and end date by Id.
        lobjRead.Update()

        Dim lobjList As DataTable = lobjCard.GetPerson_RateCard(12).Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        ' The rate is compared as a Decimal after CDec, whatever numeric type the column gives.
        Assert.Equal(1400D, CDec(lobjList.Rows(0)("Rate")))
        Assert.Equal(#3/31/2026#, lobjList.Rows(0)("ValidTo"))
        ' A fractional rate is written as a number where the culture uses a decimal comma.
        Dim lobjCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes 1400.5 as "1400,5"; the stored rate must still read back as 1400.5.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            lobjRead.Rate = 1400.5
            lobjRead.Update()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = lobjCulture
        End Try
        Assert.Equal(1400.5D, CDec(lobjCard.GetPerson_RateCard(12).Tables(0).Rows(0)("Rate")))
    End Sub
End Class
