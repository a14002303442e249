Imports Xunit

''' <summary>
''' Registration of firms, developers and draftsmen, architect history and a person's registration
''' history, run through the library's classes against the database stand-in.
''' </summary>
Public Class RegistrationTests

    Public Sub New()
        Empty("B_FirmDetails", "B_DeveloperDetails", "B_Firm_DeveloperMapping", "B_Draftman", "BP_Misc", "BP_ArchitectHistory",
              "Person", "ELLANO_TemplateProposals", "RS_FirmDetail", "RS_Applications", "RS_UserRegHistory", "Record_Attachments")
    End Sub

    ''' <summary>
    ''' Every firm belongs to person 70 and org 2 and takes its registration and certificate numbers
    ''' from its PAN. Later lookups by person, org and certificate text depend on these values.
    ''' </summary>
    Private Shared Function NewFirm(ByVal psName As String, ByVal psPAN As String) As B_FirmDetails
        Return New B_FirmDetails With {.FirmName = psName, .FirmType = clsEnums.enFirmType.Partnership_Firm, .MobileNo = "9844444444",
            .PANCardNo = psPAN, .RegistrationNo = "REG/" & psPAN, .CertificateNo = "CERT-" & psPAN, .PersonId = 70, .OrgID = 2}
    End Function

    <Fact>
    Public Sub FirmIsRegisteredLoadedListedAndUpdated()
        Dim lobjFirm As B_FirmDetails = NewFirm("Orbit Estates", "AAAPL1234C")
        ' Save fills FirmId on the object.
        lobjFirm.Save()
        Assert.True(lobjFirm.FirmId > 0)

        Dim lobjRead As New B_FirmDetails
        lobjRead.GetFirmDetailById(lobjFirm.FirmId)
        Assert.Equal("Orbit Estates", lobjRead.FirmName)
        Assert.Equal(clsEnums.enFirmType.Partnership_Firm, lobjRead.FirmType)
        Assert.Equal("REG/AAAPL1234C", lobjRead.RegistrationNo)

        ' Part of the certificate number, together with org 2, finds the firm. Changing the first
        ' argument from "3" to "4" finds none.
        Dim lobjList As DataTable = lobjRead.GetAllFirmDetail("3", , "CERT-AAAP", , , , 2)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal(0, lobjRead.GetAllFirmDetail("4").Rows.Count)

        lobjRead.Address = "12 MG Road"
        lobjRead.Update()
        ' This overload sets ValidUpTo for the given firm id, separately from the field update
        ' just before it.
        lobjRead.Update(#3/31/2027#, lobjFirm.FirmId)
        Dim lobjByPerson As New B_FirmDetails
        ' Loading by person id shows that both updates reached the same row.
        lobjByPerson.GetFirmDetailByPersonId(70)
        Assert.Equal("12 MG Road", lobjByPerson.Address)
        Assert.Equal(#3/31/2027#, lobjByPerson.ValidUpTo)
    End Sub

    <Fact>
    Public Sub DeveloperIsRegisteredAndMappedToAFirm()
        Dim lobjFirm As B_FirmDetails = NewFirm("Orbit Estates", "AAAPL1234C")
        lobjFirm.Save()
        Dim lobjDeveloper As New B_DeveloperDetails With {.FirstName = "Ravi", .MiddleName = "K", .LastName = "Shah", .PANCardNo = "BBBPS5678D",
            .MobileNo = "9855555555", .Status = 1, .MemberType = 2, .SignOn = 1}
        ' CheckPANUniqueKey returns True when a developer already has the PAN, so it is False
        ' before Save.
        Assert.False(lobjDeveloper.CheckPANUniqueKey("BBBPS5678D"))
        lobjDeveloper.Save()
        Assert.True(lobjDeveloper.DeveloperId > 0)
        Dim lobjMapping As New B_Firm_DeveloperMapping With {.FirmId = lobjFirm.FirmId, .DeveloperId = lobjDeveloper.DeveloperId, .Status = 1}
        lobjMapping.Save()
        Assert.True(lobjMapping.Id > 0)

        Dim lobjRead As New B_DeveloperDetails
        ' The PAN lookup ignores case.
        lobjRead.GetDeveloperDetailByPAN("bbbps5678d")
        Assert.Equal(lobjDeveloper.DeveloperId, lobjRead.DeveloperId)
        lobjRead.LastName = "Shah-Mehta"
        lobjRead.Update()
        lobjRead = New B_DeveloperDetails
        ' The mapping's Status of 1 is what this lookup asks for, and it loads the developer
        ' linked to the firm.
        lobjRead.GetAuthorizeFirmMember(lobjFirm.FirmId, 1)
        Assert.Equal("Shah-Mehta", lobjRead.LastName)
        Assert.Equal(1, lobjRead.GetFirmMemberDetails(lobjFirm.FirmId).Rows.Count)
        Assert.Equal("Orbit Estates", lobjFirm.GetFirmDetailByDeveloperId(lobjDeveloper.DeveloperId).Rows(0)("FirmName"))

        ' Delete takes the firm id and removes that firm's mappings, so the member list then comes
        ' back empty.
        lobjMapping.Delete(lobjFirm.FirmId)
        Assert.Equal(0, lobjRead.GetFirmMemberDetails(lobjFirm.FirmId).Rows.Count)
    End Sub

    <Fact>
    Public Sub UniquenessChecksFindExistingFirmsAndDevelopers()
        Dim lobjFirm As B_FirmDetails = NewFirm("Orbit Estates", "AAAPL1234C")
        ' CheckUniqueKey returns True when a firm with the PAN exists, so it is False before Save.
        Assert.False(lobjFirm.CheckUniqueKey("AAAPL1234C"))
        lobjFirm.Save()
        ' PAN and firm name compare ignoring case; OrgID and firm type narrow the PAN check.
        Assert.True(lobjFirm.CheckUniqueKey("aaapl1234c"))
        Assert.True(lobjFirm.CheckUniqueKey("AAAPL1234C", 2, "3"))
        Assert.False(lobjFirm.CheckUniqueKey("AAAPL1234C", 5))
        Assert.False(lobjFirm.CheckUniqueKey("AAAPL1234C", , "4"))
        Assert.True(lobjFirm.CheckForUniqueFirmName("ORBIT ESTATES", "aaapl1234c"))
        Assert.False(lobjFirm.CheckForUniqueFirmName("Orbit Estates", "ZZZZZ0000Z"))
        ' Checking an existing record, one row is the record itself; a second one is a clash.
        Assert.True(lobjFirm.CheckForUnique("B_FirmDetails", "PANCardNo", "AAAPL1234C"))
        Assert.False(lobjFirm.CheckForUnique("B_FirmDetails", "PANCardNo", "AAAPL1234C", B_FirmDetails.enConditionType.CheckExsisting))
        ' A second firm with the same PAN makes two rows, which the CheckExsisting mode counts as
        ' a clash.
        NewFirm("Orbit Estates II", "AAAPL1234C").Save()
        Assert.True(lobjFirm.CheckForUnique("B_FirmDetails", "PANCardNo", "AAAPL1234C", B_FirmDetails.enConditionType.CheckExsisting))

        Dim lobjDeveloper As New B_DeveloperDetails With {.FirstName = "Ravi", .PANCardNo = "BBBPS5678D"}
        lobjDeveloper.Save()
        Assert.True(lobjDeveloper.CheckPANUniqueKey("bbbps5678d"))
        ' The firm–developer check finds nothing until a mapping links the developer's PAN to the
        ' firm.
        Assert.False(lobjFirm.CheckFirmDevKey("BBBPS5678D", lobjFirm.FirmId))
        Dim lobjMapping As New B_Firm_DeveloperMapping With {.FirmId = lobjFirm.FirmId, .DeveloperId = lobjDeveloper.DeveloperId}
        lobjMapping.Save()
        Assert.True(lobjFirm.CheckFirmDevKey("BBBPS5678D", lobjFirm.FirmId))
        ' A second developer with the same PAN is refused before any insert.
        Dim lobjCopy As New B_DeveloperDetails With {.FirstName = "Copy", .PANCardNo = "BBBPS5678D"}
        Dim lobjError As Exception = Record.Exception(Sub() lobjCopy.Save())
        Assert.Contains("Unique Key PANCardNo", lobjError.Message)
        ' Counting the rows shows that the refused Save inserted nothing.
        Assert.Equal(1L, Run("SELECT count(*) FROM B_DeveloperDetails"))
    End Sub

    <Fact>
    Public Sub DraftsmanIsRegisteredListedAndActivated()
        ' A BP_Misc row serves as the draftsman's location, and its Description comes back as
        ' LocationName in the listing.
        Dim liLocation As Integer = Run("INSERT INTO BP_Misc (Description) VALUES (@p0) RETURNING ID", "Ward 4")
        Dim lobjDraftman As New B_Draftman With {.Name = "S. Patil", .Address = "Shivaji Nagar", .City = "Pune", .LocationId = liLocation,
            .State = "MH", .EmailId = "sp@example.org", .AuthenticationCode = "A-100", .MobileNo = "9866666666", .IsActive = 0, .PinCode = 411005}
        lobjDraftman.Save()
        Assert.True(lobjDraftman.Id > 0)

        Dim lobjRead As New B_Draftman
        lobjRead.GetMyDetail(lobjDraftman.Id)
        Assert.Equal("Pune", lobjRead.City)
        lobjRead.City = "Pimpri"
        lobjRead.Update()
        ' The argument filters on IsActive, so only the inactive draftsman is listed here.
        Dim lobjList As DataTable = lobjRead.GetAllDraftMan("0").Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("Pimpri", lobjList.Rows(0)("City"))
        Assert.Equal("Ward 4", lobjList.Rows(0)("LocationName"))

        ' UpdateDraftman returns the draftsman's mobile number when the id exists, and "" when it
        ' does not.
        Assert.Equal("9866666666", lobjRead.UpdateDraftman(lobjDraftman.Id, 1))
        Assert.Equal(0, lobjRead.GetAllDraftMan("0").Tables(0).Rows.Count)
        Assert.Equal("", lobjRead.UpdateDraftman(lobjDraftman.Id + 1, 1))
    End Sub

    <Fact>
    Public Sub DraftsmanAuthenticatesWithMobileCodeAndState()
        Dim lobjDraftman As New B_Draftman With {.Name = "S. Patil", .AuthenticationCode = "A-100", .MobileNo = "9866666666", .IsActive = 1}
        lobjDraftman.Save()
        ' The state argument is a comma-separated list. The draftsman is active, so "0,1" finds
        ' them and "0" does not.
        Assert.True(lobjDraftman.CheckForUniqueDraftMan("9866666666", "0,1"))
        Assert.False(lobjDraftman.CheckForUniqueDraftMan("9866666666", "0"))
        ' CheckAuthentication returns the draftsman's Id when mobile, code and state all match,
        ' and 0 otherwise. With the state left out, this active draftsman does not match.
        Assert.Equal(lobjDraftman.Id, lobjDraftman.CheckAuthentication("9866666666", "A-100", "1"))
        Assert.Equal(0, lobjDraftman.CheckAuthentication("9866666666", "A-100"))
        Assert.Equal(0, lobjDraftman.CheckAuthentication("9866666666", "A-999", "1"))

        ' The code changes only when the old one matches; then only the new one authenticates.
        Assert.False(lobjDraftman.UpdateAuthentication("9866666666", "A-999", "B-200", 1))
        Assert.True(lobjDraftman.UpdateAuthentication("9866666666", "A-100", "B-200", 1))
        Assert.Equal(0, lobjDraftman.CheckAuthentication("9866666666", "A-100", "1"))
        Assert.Equal(lobjDraftman.Id, lobjDraftman.CheckAuthentication("9866666666", "B-200", "1"))
        ' Setting the state with a code replaces the code as well.
        lobjDraftman.UpdateDraftman(lobjDraftman.Id, 0, "C-300")
        Assert.Equal(lobjDraftman.Id, lobjDraftman.CheckAuthentication("9866666666", "C-300", "0"))
    End Sub

    <Fact>
    Public Sub ArchitectHistoryIsRecordedListedAndDeleted()
        ' The name is stored with a '$' where the blocked list later shows a space.
        Dim liArchitect As Integer = Run("INSERT INTO Person (Name, Status, PersonSubClsID) VALUES (@p0, 1, 4) RETURNING PersonId", "N.$Deshmukh")
        Run("INSERT INTO ELLANO_TemplateProposals (ProposalID, InwardDate, CaseType) VALUES (@p0, @p1, 'B') RETURNING ProposalID", 8801, #5/2/2024#)
        Dim lobjHistory As New BP_ArchitectHistory With {.ProposalID = 8801, .ArchitectID = liArchitect, .FromDate = #5/1/2024#,
            .HistoryType = BP_ArchitectHistory.enHistoryType.Blocked_Architect, .Status = 0, .FileNo = "F/12", .Remarks = "Blocked", .MsgId = 5}
        Dim llId As Long = lobjHistory.Create()
        Assert.True(llId > 0)

        ' GetList with the status list "0,1" finds the status-0 record. The default filter, used
        ' just below, does not.
        Dim lobjList As DataTable = lobjHistory.GetList(8801, , "0,1")
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("F/12", lobjList.Rows(0)("FileNo"))
        Assert.Equal(0, lobjHistory.GetList(8801).Rows.Count)
        Dim lobjBlocked As DataTable = lobjHistory.GetBlockedArchitectList(8801, , "1", "1")
        ' The blocked list joins the person's name and the proposal's CaseType.
        Assert.Equal("N. Deshmukh", lobjBlocked.Rows(0)("Name"))
        Assert.Equal("B", lobjBlocked.Rows(0)("CaseType"))

        ' Setting Status to 1 and a ToDate takes the record off the blocked list and fills ToDate
        ' in GetList.
        lobjHistory.Status = 1
        lobjHistory.ToDate = #6/1/2024#
        lobjHistory.Update()
        Assert.Equal(0, lobjHistory.GetBlockedArchitectList(8801, , "1").Rows.Count)
        Assert.Equal(#6/1/2024#, lobjHistory.GetList(8801, , "1", "1").Rows(0)("ToDate"))

        ' Delete takes the proposal id and removes that proposal's history.
        lobjHistory.Delete(8801)
        Assert.Equal(0, lobjHistory.GetList(8801, , "0,1").Rows.Count)
    End Sub

    <Fact>
    Public Sub FirmRegistrationOutcomeIsRecorded()
        Dim liId As Integer = Run("INSERT INTO RS_FirmDetail (Name, Status, PayStatus, FirmType) VALUES (@p0, 0, 0, 3) RETURNING ID", "Orbit Estates")
        Dim lobjFirm As New RS_FirmDetail
        ' Status and PayStatus are passed as text. The padded " 1 " is still stored as the number
        ' 1.
        lobjFirm.Update(liId, "Pune 411005", "SAN/77", "SYS/9", "2", " 1 ", #7/1/2024#)
        Dim lobjRow As DataRow = lobjFirm.GetFirmDetails(liId).Tables(0).Rows(0)
        Assert.Equal("SAN/77", lobjRow("SanctionNo"))
        Assert.Equal(2, lobjRow("Status"))
        Assert.Equal(1, lobjRow("PayStatus"))
        Assert.Equal(#7/1/2024#, lobjRow("RegDate"))
    End Sub

    <Fact>
    Public Sub ApplicationStatusChangesOnlyForItsOwnReference()
        Dim liId As Integer = Run("INSERT INTO RS_Applications (RefId, Status) VALUES (@p0, 0) RETURNING ID", 31)
        Dim lobjApplications As New RS_Applications
        ' The update carries a RefId, and the row changes only when that RefId matches its own.
        ' Ref 32 leaves the status at 0, and ref 31 sets it to 5.
        lobjApplications.Update(32, liId, 5)
        Assert.Equal(0S, Run("SELECT Status FROM RS_Applications WHERE ID = @p0", liId))
        lobjApplications.Update(31, liId, 5)
        Assert.Equal(5S, Run("SELECT Status FROM RS_Applications WHERE ID = @p0", liId))
    End Sub

    <Fact>
    Public Sub PersonRegistrationHistoryIsVersioned()
        Dim lobjHistory As New B_Person_History With {.PersonId = 70, .DesignID = 3, .HistoryDate = #1/10/2024#, .RegistrationNo = "CA/2020/17",
            .ValidityDate = #12/31/2024#, .IPAddress = "10.0.0.1", .CreatedBY = "admin", .VerifiedBy = "", .VerifiedOn = #1/11/2024#, .VerifiedIPAddress = "", .Flag = 1}
        ' Each Save inserts a new history row rather than changing the last one. HistoryID moves
        ' to the new row, and the version goes up by one.
        lobjHistory.Save()
        Dim liFirst As Integer = lobjHistory.HistoryID
        lobjHistory.ValidityDate = #12/31/2025#
        lobjHistory.Save()
        ' GetMaxHistoryID returns the person's newest row, which is the second Save.
        Assert.Equal(lobjHistory.HistoryID, lobjHistory.GetMaxHistoryID(70))
        Assert.NotEqual(liFirst, lobjHistory.HistoryID)

        ' The first version of a person is 2 (one above the default maximum of 1), the next 3.
        Dim lobjRead As New B_Person_History
        lobjRead.GetMyDetailById(liFirst)
        Assert.Equal(2, lobjRead.Version)
        Assert.Equal("CA/2020/17", lobjRead.RegistrationNo)
        ' Both versions are listed, oldest first.
        Dim lobjList As DataTable = lobjRead.GetPersonHistory(70, , , "1", "3").Tables(0)
        Assert.Equal(2, lobjList.Rows.Count)
        Assert.Equal(2, lobjList.Rows(0)("Version"))

        lobjRead.VerifiedBy = "checker"
        lobjRead.Flag = 2
        ' Update writes to the row of the object's HistoryID, which here is the first version.
        lobjRead.Update()
        Dim lobjByPerson As New B_Person_History
        ' Looking up person 70 with the second argument 2 finds the first version, which is the
        ' one just updated with Flag 2.
        lobjByPerson.GetDetailsByPersonId(70, 2)
        Assert.Equal(liFirst, lobjByPerson.HistoryID)
        Assert.Equal("checker", lobjByPerson.VerifiedBy)

        ' Attachments are linked by person id and version. This file belongs to version 2.
        Run("INSERT INTO Record_Attachments (ReferenceId, Version, AttachedFileName) VALUES (@p0, 2, @p1) RETURNING AttachID", 70, "licence.pdf")
        Dim lobjFiles As DataTable = lobjRead.GetPersonAttachmentHistory(70)
        Assert.Equal(1, lobjFiles.Rows.Count)
        Assert.Equal("licence.pdf", lobjFiles.Rows(0)("AttachedFileName"))
    End Sub

    <Fact>
    Public Sub PersonHistorySortsAscendingByDefault()
        Dim lobjHistory As New B_Person_History With {.PersonId = 71, .DesignID = 3, .HistoryDate = #1/10/2024#, .RegistrationNo = "CA/2021/5", .Flag = 1}
        lobjHistory.Save()
        ' Saving the same object twice gives versions 2 and 3. With no sort order passed, the list
        ' sorts them ascending.
        lobjHistory.Save()
        Dim lobjList As DataTable = lobjHistory.GetPersonHistory(71, psSortBy:="Version").Tables(0)
        Assert.Equal({2, 3}, lobjList.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Version"))).ToArray())
    End Sub
End Class
