Imports Xunit

''' <summary>
''' The master layout of signature / image / text boxes per certificate type, and its copy onto a
''' proposal's certificate, run through the library's classes against the database stand-in.
''' </summary>
Public Class SignerTests

    ''' <summary>
    ''' Runs before every Fact, so each test starts without the signer rows of another test.
    ''' </summary>
    Public Sub New()
        Empty("Mst_Signer", "B_Signer")
    End Sub

    ''' <summary>
    ''' Every box gets the same size and position: X 10, Y 30, width 60.5. The object is returned
    ''' after Save so callers can read its SignerID.
    ''' </summary>
    Private Shared Function AddMaster(ByVal piCertificateType As Integer, ByVal piDesignId As Integer, ByVal penBoxType As Mst_Signer.enBoxType, ByVal psFieldName As String) As Mst_Signer
        Dim lobjBox As New Mst_Signer With {.CertificateType = piCertificateType, .DesignID = piDesignId, .BoxType = penBoxType, .FieldName = psFieldName,
            .BoxHeight = 20, .BoxWidth = 60.5D, .XPosition = 10, .YPosition = 30, .Name = "Officer", .DesignName = "Executive Engineer", .IsMultiple = True, .DocumentId = 3}
        lobjBox.Save()
        Return lobjBox
    End Function

    <Fact>
    Public Sub MasterLayoutIsSavedListedAndUpdated()
        Dim lobjBox As Mst_Signer = AddMaster(Mst_Signer.enCertificateType.FinalNote, 4, Mst_Signer.enBoxType.Field, "OwnerName")
        Assert.True(lobjBox.SignerID > 0)
        lobjBox.XPosition = 45.25D
        ' After Update the list shows the new X of 45.25, while BoxWidth keeps 60.5.
        lobjBox.Update()

        Dim lobjList As DataTable = lobjBox.GetMasterSignerList()
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal(45.25D, CDec(lobjList.Rows(0)("XPosition")))
        Assert.Equal(60.5D, CDec(lobjList.Rows(0)("BoxWidth")))
        ' IsMultiple True is read back as 1.
        Assert.Equal(1, CInt(lobjList.Rows(0)("IsMultiple")))
        Dim lobjLong As New Mst_Signer With {.Name = New String("N"c, 201)}
        ' A 201-character Name makes Save throw.
        Assert.ThrowsAny(Of Exception)(Function() lobjLong.Save())
    End Sub

    <Fact>
    Public Sub LayoutIsCopiedToAProposalMovedAndSigned()
        ' Only the first two boxes match design 4 and FinalCertificate. The Drawing box and the
        ' design 9 box must not be copied.
        AddMaster(B_Signer.enCertificateType.FinalCertificate, 4, Mst_Signer.enBoxType.Field, "OwnerName")
        AddMaster(B_Signer.enCertificateType.FinalCertificate, 4, Mst_Signer.enBoxType.Image, "Sign")
        AddMaster(B_Signer.enCertificateType.Drawing, 4, Mst_Signer.enBoxType.Image, "Sign")
        AddMaster(B_Signer.enCertificateType.FinalCertificate, 9, Mst_Signer.enBoxType.Image, "Sign")

        Dim lobjSigner As New B_Signer
        lobjSigner.SetAllDataFromMaster(501, "Pune", #1/1/2024#, #12/31/2024#, "Approved", 4, B_Signer.enCertificateType.FinalCertificate, 77)
        Dim lobjBoxes As DataTable = lobjSigner.GetB_SignerByProposalID(501, B_Signer.enCertificateType.FinalCertificate)
        Assert.Equal(2, lobjBoxes.Rows.Count)
        ' ValidTo comes from the end date passed to SetAllDataFromMaster.
        Assert.Equal(#12/31/2024#, lobjBoxes.Rows(0)("ValidTo"))
        ' Filtering by box type as well leaves only the Image box.
        Assert.Equal(1, lobjSigner.GetB_SignerByProposalID(501, B_Signer.enCertificateType.FinalCertificate, B_Signer.enBoxType.Image).Rows.Count)
        Assert.True(lobjSigner.CheckEntry(501, 4))
        ' Only design 4 was copied for proposal 501.
        Assert.False(lobjSigner.CheckEntry(501, 9))

        ' Moves the copied boxes of that proposal, design and type to Y 80.5. The Sign box read
        ' back below confirms it.
        lobjSigner.UpdateYPostion(501, 4, B_Signer.enCertificateType.FinalCertificate, 80.5)
        Dim liSign As Integer = CInt(lobjSigner.GetB_SignerByProposalID(501, B_Signer.enCertificateType.FinalCertificate, sFieldName:="Sign").Rows(0)("ID"))
        lobjSigner.UpdateRecId(liSign, 900)
        ' Between this check and the next, the box's IsPosVerified becomes 1 and the call gains
        ' the design argument 4. The result changes from False to True.
        Assert.False(lobjSigner.CheckCertiPriview(900, B_Signer.enCertificateType.FinalCertificate, 501))

        ' Loading a box and writing it back keeps what was loaded.
        Dim lobjBox As New B_Signer
        lobjBox.GetB_SignerByID(liSign)
        Assert.Equal(80.5D, lobjBox.YPosition)
        lobjBox.IsPosVerified = 1
        ' Update writes back the loaded Y of 80.5 along with the changed flag.
        lobjBox.Update()
        Assert.True(lobjSigner.CheckCertiPriview(900, B_Signer.enCertificateType.FinalCertificate, 501, 4))
        Assert.Equal(B_Signer.enBoxType.Image, CType(lobjSigner.GetB_SignerByProposalID(501, B_Signer.enCertificateType.FinalCertificate, pRecordId:=900).Rows(0)("BoxType"), B_Signer.enBoxType))

        lobjSigner.UpdateIsSigned(900, 1)
        Assert.Equal(1, CInt(lobjSigner.GetB_SignerByProposalID(501, B_Signer.enCertificateType.FinalCertificate, pRecordId:=900).Rows(0)("IsSigned")))
        ' After this call every copied box reads IsSigned 1. That includes the Field box, which
        ' never got record 900.
        lobjSigner.UpdateStatus(1, 77, 3, 4)
        For Each lobjRow As DataRow In lobjSigner.GetB_SignerByProposalID(501, B_Signer.enCertificateType.FinalCertificate).Rows
            Assert.Equal(1, CInt(lobjRow("IsSigned")))
        Next

        lobjBox.GetB_SignerByID(liSign + 100)
        ' Loading an ID that does not exist leaves ID at 0 on this object, even though it held a
        ' loaded box before.
        Assert.Equal(0, lobjBox.ID)
    End Sub

End Class
