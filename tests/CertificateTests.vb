Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' Sanction, commencement and plinth certificates of a proposal and the figures of its previous sanction
''' (buildings and floors), run through the library's classes against the database stand-in. Every date is fixed,
''' so no test depends on the run date.
''' </summary>
Public Class CertificateTests

    Private Const Building As LORRETORSanctBuildingFloor.enUnitType = LORRETORSanctBuildingFloor.enUnitType.Building
    Private Const Floor As LORRETORSanctBuildingFloor.enUnitType = LORRETORSanctBuildingFloor.enUnitType.Floor

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test starts with all of
    ''' these tables emptied. Any table a test writes to has to be listed here, because rows left
    ''' over from another test would change the row counts asserted below.
    ''' </summary>
    Public Sub New()
        Empty("BP_SanctionDetails", "ELLANO_TemplateSanctions", "ELLANO_PrevSanctionData", "ELLANO_SANCTIONBUILDINGFLR",
              "ELLANO_PlintCertificate", "ELLANO_TemplateProposals", "BP_FlatDetails", "Message", "BP_Proposal_AnnexureA2",
              "B_ProjectDetails", "B_SanctionPlots", "B_SanctionBuildings", "B_SanctionBuildingUse", "B_SanctionFloors", "B_SanctionUnits")
    End Sub

    ''' <summary>A legacy proposal (made outside these classes).</summary>
    Private Shared Function AddProposal(ByVal psTempNo As String, Optional ByVal psStatus As String = "A") As Integer
        ' BCPNO and TempNo both get the given number, and the plot area is fixed at 500. Run hands
        ' back the ProposalID from the RETURNING clause, which callers use as the new proposal's
        ' key.
        Return CInt(Run("INSERT INTO ELLANO_TemplateProposals (BCPNO, TempNo, ProposalStatus, PlotArea) VALUES (@p0, @p0, @p1, 500) RETURNING ProposalID", psTempNo, psStatus))
    End Function

    Private Shared Function AddPrevSanction(ByVal piProposal As Integer, Optional ByVal pdBuildUp As Double = 0) As Long
        ' Every field is fixed except the proposal and TotalBuildUpArea. CurrentActive = 1 marks
        ' this sanction as the proposal's active one, and getCurrentActive reads that back as 1
        ' further on.
        Dim lobjSanction As New LORRETORPreviousSanctionData With {.ProposalID = piProposal, .CurrentActive = 1, .ZoneName = "R1",
            .Status = "S", .SanctionArea = 420.5, .TotalBuildUpArea = pdBuildUp, .PlotUseCode = "RES", .CreatedOn = #2/1/2024#}
        Dim llId As Long = CLng(lobjSanction.CreatePreviousSanctionData())
        ' A failed create stops the test here, at setup, instead of surfacing later as a confusing
        ' mismatch in the asserts.
        Assert.True(llId > 0)
        Return llId
    End Function

    Private Shared Function AddUnit(ByVal plPrevSanction As Long, ByVal penType As LORRETORSanctBuildingFloor.enUnitType, ByVal psName As String,
                                    Optional ByVal plParent As Long = 0, Optional ByVal pdTenements As Double = 0, Optional ByVal pdSlab As Double = 0) As Long
        ' ProposedResi follows the tenements at 50 each, so a floor of 4 tenements gets 200. The
        ' slab goes into both SlabResi and TotalSlab. ParentID is 0 for a building, and a floor
        ' passes its building's id.
        Dim lobjUnit As New LORRETORSanctBuildingFloor With {.PrevSanctionID = plPrevSanction, .UnitType = penType, .UnitName = psName, .ParentID = plParent,
            .Tenements = pdTenements, .ProposedResi = pdTenements * 50, .SlabResi = pdSlab, .TotalSlab = pdSlab, .BuildingHeight = 12.5, .NoOfPworks = 1}
        Dim llId As Long = CLng(lobjUnit.CreateSanctionBuildingDetails())
        Assert.True(llId > 0)
        Return llId
    End Function

    <Fact>
    Public Sub CalreraSanctionDetailsAreCreatedReadUpdatedAndListedPerCertificate()
        Dim liProposal As Integer = AddProposal("T/30")
        For Each liType As Integer In {1, 2}
            ' CCDate is 1 March plus the type number of days, so type 1 is dated 2 March and type
            ' 2 is dated 3 March, which the read below expects.
            Dim lobjNew As New CALRERASanctionDetails With {.ProposalID = liProposal, .CCNO = "CC/" & liType, .CCDate = #3/1/2024#.AddDays(liType),
                .CertificateType = liType, .CCPemitFlag = liType, .FSIResidential = 1.5, .PlinthArea = 210, .Remarks = "ok", .SanctionBy = "EE", .ValidUpto = #3/1/2025#}
            ' CreateSanctionDetails answers -1 when the row is not created.
            Assert.NotEqual(-1, lobjNew.CreateSanctionDetails())
        Next

        Dim lobjRead As New CALRERASanctionDetails
        ' Filtering on the certificate type as well as the proposal loads the second record, not
        ' the first one made.
        lobjRead.GetSanctionDetailsRecord(liProposal, piCertificateType:=2)
        Assert.Equal("CC/2", lobjRead.CCNO)
        Assert.Equal(#3/3/2024#, lobjRead.CCDate)
        Assert.Equal(210.0, lobjRead.PlinthArea)
        lobjRead.Remarks = "plinth checked"
        ' The update is keyed on certificate type 2 and number "CC/2", so only that row's remarks
        ' change; the list below shows CC/1 still reads "ok".
        lobjRead.UpdateSanctionDetails(2, "CC/2")

        ' piCType takes the certificate types as one comma-separated string, and both rows come
        ' back with CC/1 first.
        Dim lobjList As DataTable = lobjRead.GetListOfSanctionRecords(liProposal, psSortBy:=True, piCType:="1, 2").Tables(0)
        Assert.Equal({"CC/1:ok", "CC/2:plinth checked"}, lobjList.Rows.Cast(Of DataRow).Select(Function(r) r("CCNO") & ":" & r("Remarks")).ToArray())
        ' The positional 1 is the certificate type, so only the type 1 row is listed.
        Assert.Equal(1, lobjRead.GetListOfSanctionRecords(liProposal, 1).Tables(0).Rows.Count)
        Dim lobjByNo As New CALRERASanctionDetails
        ' The lookup uses the certificate number alone, with no proposal given.
        lobjByNo.GetSanctionDetailsRecord(psCertificateNo:="CC/1")
        Assert.Equal(1, lobjByNo.CertificateType)
    End Sub

    <Fact>
    Public Sub LorretorSanctionIsCreatedOnceReadUpdatedAndItsSanctionDataCopied()
        Dim liProposal As Integer = AddProposal("T/31")
        Dim lobjSanction As New LORRETORSanctionDetails With {.CCNo = "LCC/9", .CCDate = #4/2/2024#, .CoverageArea = 300, .Tenaments = 12,
            .AutoDCRKey = "K1", .NoOfSheets = 3, .AuthorityName = "City Engineer"}
        ' CheckCCNoUnique answers False before the number exists and True once it is stored. Its
        ' result therefore reports that the number is already in use.
        Assert.False(lobjSanction.CheckCCNoUnique("LCC/9"))
        lobjSanction.ProposalID = liProposal
        ' CreateSanctionDetails answers the proposal id rather than a key of its own, so the test
        ' compares it with liProposal.
        Assert.Equal(CLng(liProposal), CLng(lobjSanction.CreateSanctionDetails()))
        Assert.True(lobjSanction.CheckCCNoUnique("LCC/9"))

        Dim lobjRead As New LORRETORSanctionDetails
        lobjRead.GetSanctionDetailsRecord(1, liProposal)
        Assert.Equal("LCC/9", lobjRead.CCNo)
        Assert.Equal(3L, lobjRead.NoOfSheets)
        lobjRead.Tenaments = 14
        ' save writes back the changed tenement count, and reloading shows 14 instead of 12.
        lobjRead.save()
        lobjRead.GetSanctionDetailsRecord(1, liProposal)
        Assert.Equal(14.0, lobjRead.Tenaments)

        Dim lobjPlot As New B_SanctionPlots With {.ProposalID = liProposal, .PlotNo = "P-3", .GrossPlotArea = 800, .IsCheckBy = clsEnums.enPlotDetails.Final}
        lobjPlot.SaveSanctionPlots()
        Dim liNewProposal As Integer = AddProposal("T/31-R1")
        ' CopySanctionData carries the plot row of the old proposal over to the new one. The copy
        ' gets its own PlotId, while PlotNo stays P-3.
        Assert.True(lobjRead.CopySanctionData(liProposal, liNewProposal))
        Dim lobjCopied As New B_SanctionPlots
        lobjCopied.GetSanctionPlots(liNewProposal)
        Assert.Equal(CLng(liNewProposal), lobjCopied.ProposalID)
        Assert.Equal("P-3", lobjCopied.PlotNo)
        Assert.NotEqual(lobjPlot.PlotId, lobjCopied.PlotId)
    End Sub

    <Fact>
    Public Sub SanctionDataOfAnotherDatabaseIsCopiedUnderTheNewProposal()
        ' The proposal's sanction data is made here, then moved to schema olddb, which the stand-in reaches for olddb..Table.
        Dim liProposal As Integer = AddProposal("T/34")
        Dim llSanction As Long = AddPrevSanction(liProposal, 640)
        Dim llBuilding As Long = AddUnit(llSanction, Building, "Wing C")
        ' A second building stored between Wing C and Wing C's floor: the floor still goes under the copy of Wing C.
        AddUnit(llSanction, Building, "Wing D")
        Dim llFloor As Long = AddUnit(llSanction, Floor, "Ground", llBuilding, 4)
        Call New BP_FlatDetails With {.ProposalID = liProposal, .BuildingName = "Wing C", .FloorName = "Ground", .FlatNo = "G1", .UnitID = CInt(llFloor)}.Create()
        For Each lsTable As String In {"ELLANO_PrevSanctionData", "ELLANO_SANCTIONBUILDINGFLR", "BP_FlatDetails"}
            ' Each live table is copied into olddb and then emptied. Whatever the asserts later
            ' find under the new proposal must therefore have come through CopySanctionDataFromDB.
            Run("CREATE SCHEMA IF NOT EXISTS olddb; DROP TABLE IF EXISTS olddb." & lsTable & "; CREATE TABLE olddb." & lsTable & " AS SELECT * FROM " & lsTable)
            Empty(lsTable)
        Next

        Dim liNewProposal As Integer = AddProposal("T/34-R1")
        ' The arguments are the old proposal, the new proposal, the source database name and the
        ' target database name taken from the TCDataSource connection.
        Assert.True(New LORRETORSanctionDetails().CopySanctionDataFromDB(liProposal, liNewProposal, "olddb", clsFunctions.GetDatabaseName("TCDataSource")))
        Dim lobjCopied As New LORRETORPreviousSanctionData
        lobjCopied.GetPreviousSanctionData(liNewProposal)
        Assert.Equal(640.0, lobjCopied.TotalBuildUpArea)
        Dim lobjUnits As DataTable = Table("SELECT UnitID, ParentID, UnitName FROM ELLANO_SANCTIONBUILDINGFLR WHERE PrevSanctionID = @p0 ORDER BY UnitID", CInt(lobjCopied.PrevSanctionID))
        ' Ordering by UnitID shows the copies keep the order the units were stored in: Wing C,
        ' Wing D, Ground.
        Assert.Equal({"Wing C", "Wing D", "Ground"}, lobjUnits.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("UnitName"))))
        ' The copied floor's ParentID equals the new UnitID of Wing C. It is neither the old id
        ' nor Wing D, which was stored between them.
        Assert.Equal(lobjUnits.Rows(0)("UnitID"), lobjUnits.Rows(2)("ParentID"))
        ' The flat moved to the new proposal points at the new floor's UnitID, not at the floor it
        ' was made for.
        Assert.Equal(lobjUnits.Rows(2)("UnitID"), Run("SELECT UnitID FROM BP_FlatDetails WHERE ProposalID = @p0 AND FlatNo = 'G1'", liNewProposal))
    End Sub

    <Fact>
    Public Sub PreviousSanctionIsCreatedReadUpdatedAndDeletedWithItsFloors()
        Dim liProposal As Integer = AddProposal("T/32")
        Dim llSanction As Long = AddPrevSanction(liProposal, 640)
        Dim llBuilding As Long = AddUnit(llSanction, Building, "Wing A")
        AddUnit(llSanction, Floor, "Ground", llBuilding, 4)

        Dim lobjRead As New LORRETORPreviousSanctionData
        lobjRead.GetPreviousSanctionData(liProposal)
        ' Loading by proposal finds the sanction AddPrevSanction made, with the same
        ' PrevSanctionID.
        Assert.Equal(llSanction, lobjRead.PrevSanctionID)
        Assert.Equal("R1", lobjRead.ZoneName)
        Assert.Equal(420.5, lobjRead.SanctionArea)
        lobjRead.SanctionArea = 430
        lobjRead.UpdatePreviousSanctionData()
        ' Read again with the extra argument 1, the record shows the new area of 430.
        lobjRead.GetPreviousSanctionData(liProposal, 1)
        Assert.Equal(430.0, lobjRead.SanctionArea)
        Assert.Equal(1, lobjRead.getCurrentActive(liProposal))

        ' The delete is keyed on the proposal. Afterwards a load leaves ProposalID at 0,
        ' getCurrentActive answers 0 and no unit of either kind remains under the old sanction id.
        lobjRead.DeletePreviousSanactionData(liProposal)
        lobjRead.GetPreviousSanctionData(liProposal)
        Assert.Equal(0L, lobjRead.ProposalID)
        Assert.Equal(0, lobjRead.getCurrentActive(liProposal))
        Assert.Equal(0, New LORRETORSanctBuildingFloor().GetSanctionBuildingDetailsAll(llSanction, LORRETORSanctBuildingFloor.enUnitType.None).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub SanctionBuildingsAndFloorsAreCreatedListedSummedUpdatedAndDeleted()
        Dim liProposal As Integer = AddProposal("T/33")
        Dim llSanction As Long = AddPrevSanction(liProposal)
        ' One building with a slab of 150 and two floors of 4 and 6 tenements. The building itself
        ' has no tenements and the floors have no slab.
        Dim llBuilding As Long = AddUnit(llSanction, Building, "Wing B", pdSlab:=150)
        Dim llFirst As Long = AddUnit(llSanction, Floor, "First", llBuilding, 4)
        AddUnit(llSanction, Floor, "Second", llBuilding, 6)

        Dim lobjUnits As New LORRETORSanctBuildingFloor
        ' With the unit type left at its default, only the building is listed.
        Dim lobjBuildings As DataTable = lobjUnits.GetSanctionBuildingDetailsAll(llSanction).Tables(0)
        Assert.Equal(1, lobjBuildings.Rows.Count)
        Assert.Equal("Wing B", lobjBuildings.Rows(0)("UnitName"))
        Dim lobjFloors As DataTable = lobjUnits.GetSanctionBuildingDetailsAll(llSanction, Floor, plParentID:=llBuilding).Tables(0)
        ' Each floor row carries its parent building's name as ParentUnitName.
        Assert.Equal({"Wing B", "Wing B"}, lobjFloors.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ParentUnitName"))).ToArray())
        ' A sort column with the default direction, Ascending, sorts ascending.
        Assert.Equal({"First", "Second"}, lobjUnits.GetSanctionBuildingDetailsAll(llSanction, Floor, plParentID:=llBuilding, SortOrder:="A.UnitName").Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("UnitName"))).ToArray())
        Assert.Equal(2, lobjUnits.GetFloorDetailsByBuildingId(llBuilding).Tables(0).Rows.Count)
        ' The proposal's residential tenements add up over its floors: 4 + 6 = 10.
        Assert.Equal(10.0, CDbl(lobjUnits.GetNoOfTenement(liProposal, LORRETORSanctBuildingFloor.enFSIType.Resi)))
        ' Only the building has slab area, so the total is 150.
        Assert.Equal(150.0, CDbl(lobjUnits.GetSlabArea(liProposal).Tables(0).Rows(0)("Total")))

        Dim lobjFloor As New LORRETORSanctBuildingFloor
        lobjFloor.GetSanctionBuildingDetails(llSanction, llFirst)
        Assert.Equal("First", lobjFloor.UnitName)
        Assert.Equal(llBuilding, lobjFloor.ParentID)
        ' Tying the First floor to certificate 5 changes what the lists below return.
        lobjFloor.CertificateID = 5
        lobjFloor.UpdateSanctionBuildingDetails()
        ' With plCertificateID 5, both floors come back: First, tied to 5, and Second, tied to
        ' none. Without it only Second comes back, the one floor not yet under a certificate.
        Assert.Equal(2, lobjUnits.GetSanctionBuildingDetailsAll(llSanction, Floor, plCertificateID:=5).Tables(0).Rows.Count)
        Assert.Equal(1, lobjUnits.GetSanctionBuildingDetailsAll(llSanction, Floor).Tables(0).Rows.Count)
        ' The check is True because a floor of this building carries certificate 5.
        Assert.True(lobjUnits.CheckFloorsByBuildingId(CInt(llBuilding), 5))

        ' After the building is deleted, one of the sanction's three units is still listed.
        lobjUnits.DeleteSanctionBuildingFloor(llBuilding, Building)
        Assert.Equal(1, lobjUnits.GetSanctionBuildingDetailsAll(llSanction, LORRETORSanctBuildingFloor.enUnitType.None).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub PlinthCertificateIsCreatedReadUpdatedAndListedByFileNumber()
        Dim liProposal As Integer = AddProposal("T/34")
        Dim lobjNew As New LORRETORPlintCertificate With {.ProposalID = liProposal, .InwardNo = "IN/5", .ApplicationDate = #5/10/2024#, .PartNo = "1",
            .PartDescription = "Wing A", .PlinthArea = 180.25, .CertificateType = LORRETORPlintCertificate.CertificateTypeEnum.Plinth, .MessageId = 77,
            .PCCNo = "PCC/5", .PCCDate = #5/20/2024#}
        ' CreatePlinthDetails answers the new certificate's id, which the read below must match.
        Dim llId As Long = CLng(lobjNew.CreatePlinthDetails())
        Assert.True(llId > 0)

        Dim lobjRead As New LORRETORPlintCertificate
        ' Despite its name, GetPlotDetailsRecord loads the proposal's plinth certificate into the
        ' object.
        lobjRead.GetPlotDetailsRecord(liProposal)
        Assert.Equal(llId, lobjRead.PlinthCertificateID)
        Assert.Equal("Wing A", lobjRead.PartDescription)
        Assert.Equal(180.25, lobjRead.PlinthArea)
        lobjRead.PCCNo = "PCC/5A"
        lobjRead.UpdatePllinthDetails()
        lobjRead.PartDescription = "Wing A and B"
        ' This update is keyed on message id 77, set at creation. It writes the new part
        ' description, and the list below shows both this change and the PCC number kept.
        lobjRead.UpdatePllinthByMsgId(77)

        ' The file number "T/3" still finds proposal T/34, so the match is not exact. The part
        ' description comes back in a column named PartDesc.
        Dim lobjList As DataTable = lobjRead.GetListofCertificates("T/3", psSortBy:="PCCNo").Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("PCC/5A", lobjList.Rows(0)("PCCNo"))
        Assert.Equal("Wing A and B", lobjList.Rows(0)("PartDesc"))
        ' Asking for occupancy certificates finds none, because the only certificate is a plinth
        ' one.
        Assert.Equal(0, lobjRead.GetListofCertificates("T/3", LORRETORPlintCertificate.CertificateTypeEnum.Occupancy).Tables(0).Rows.Count)
        ' The SMC list takes its FileNo from B_ProjectDetails, so that row has to exist before the
        ' list is read.
        Run("INSERT INTO B_ProjectDetails (ProposalId, TempNo, FileNo) VALUES (@p0, 'T/34', 'F/34') RETURNING ProposalId", liProposal)
        Assert.Equal("F/34", lobjRead.GetListofCertificatesSMC("T/34", piApplicationType:=0).Tables(0).Rows(0)("FileNo"))
        ' An update that fails (a PCC number too long for its column) is an error to the caller.
        lobjRead.PCCNo = New String("x"c, 51)
        Assert.ThrowsAny(Of Exception)(Function() lobjRead.UpdatePllinthDetails())
        Assert.ThrowsAny(Of Exception)(Function() lobjRead.UpdatePllinthByMsgId(77))
    End Sub

    <Fact>
    Public Sub UpdatingAPlinthCertificateLeavesTheProposalsOccupancyCertificate()
        Dim liProposal As Integer = AddProposal("T/36")
        For Each lenType As LORRETORPlintCertificate.CertificateTypeEnum In {LORRETORPlintCertificate.CertificateTypeEnum.Plinth, LORRETORPlintCertificate.CertificateTypeEnum.Occupancy}
            ' Each certificate's PCCNo is the name of its type, so the read below can tell which
            ' row it got.
            Call New LORRETORPlintCertificate With {.ProposalID = liProposal, .PCCNo = lenType.ToString, .CertificateType = lenType}.CreatePlinthDetails()
        Next
        Dim lobjRead As New LORRETORPlintCertificate
        lobjRead.GetPlotDetailsRecord(liProposal)
        ' The loaded record is the plinth one. Updating it must leave the occupancy row's number
        ' as "Occupancy".
        lobjRead.PCCNo = "PCC/6" : lobjRead.UpdatePllinthDetails()
        lobjRead.GetPlotDetailsRecord(liProposal, LORRETORPlintCertificate.CertificateTypeEnum.Occupancy)
        Assert.Equal("Occupancy", lobjRead.PCCNo)
    End Sub

    <Fact>
    Public Sub SanctionAreaListFiltersOnApprovalDateOnlyWhenADateIsGivenAndKeepsTheWholeLastDay()
        ' Approval dates of 5 January, 31 January at 10 PM and 1 February. Their file numbers
        ' become S/5, S/31 and S/1.
        For Each ldtApproved As Date In {#1/5/2024#, #1/31/2024 10:00:00 PM#, #2/1/2024#}
            ' Each proposal gets its own Message row, linked through DOCID.
            Dim liMsg As Integer = CInt(Run("INSERT INTO Message (Subject, BillStatus) VALUES ('inward', 1) RETURNING MsgID"))
            Dim liProposal As Integer = CInt(Run("INSERT INTO ELLANO_TemplateProposals (BCPNO, TempNo, ProposalStatus, ApprovalDate, DOCID) VALUES ('', @p0, 'A', @p1, @p2) RETURNING ProposalID",
                                                 "S/" & ldtApproved.Day, ldtApproved, liMsg))
            Run("INSERT INTO BP_Proposal_AnnexureA2 (ProposalId, ProposalFloorArea) VALUES (@p0, 250) RETURNING ID", liProposal)
            ' Each proposal gets a sanction with a built-up area of 300 and one building with a
            ' slab of 40.
            AddUnit(AddPrevSanction(liProposal, 300), Building, "W", pdSlab:=40)
        Next

        Dim lobjSanction As New LORRETORPreviousSanctionData
        ' With no arguments there is no date or status filter, so all three proposals are listed.
        Assert.Equal(3, lobjSanction.GetSanctionArea().Tables(0).Rows.Count)
        ' The statuses are passed as a quoted SQL list. The 10 PM approval on 31 January is kept
        ' even though the end date is midnight of that day, while 1 February falls outside.
        Dim lobjJanuary As DataTable = lobjSanction.GetSanctionArea("'A', 'B'", #1/1/2024#, #1/31/2024#, 1).Tables(0)
        ' Row order is not part of the check, so the file numbers are ordered by length first: S/5
        ' before S/31.
        Assert.Equal({"S/5", "S/31"}, lobjJanuary.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("FileNo"))).OrderBy(Function(s) s.Length).ToArray())
        Assert.Equal(40.0, CDbl(lobjJanuary.Rows(0)("TotalSlab")))
        ' Every proposal here has status "A", so status "B" matches none.
        Assert.Equal(0, lobjSanction.GetSanctionArea("B").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub MissingRecordsResetTheirKeysAndABadSortFallsBackToTheDefault()
        Dim liProposal As Integer = AddProposal("T/35")
        Dim lobjPlinth As New LORRETORPlintCertificate With {.PlinthCertificateID = 9}
        ' A key set before the load is reset to 0 when no record is found, so a caller can test
        ' the key after loading.
        lobjPlinth.GetPlotDetailsRecord(liProposal)
        Assert.Equal(0L, lobjPlinth.PlinthCertificateID)
        Dim lobjPrevious As New LORRETORPreviousSanctionData With {.ProposalID = liProposal}
        lobjPrevious.GetPreviousSanctionData(liProposal)
        Assert.Equal(0L, lobjPrevious.ProposalID)

        lobjPlinth = New LORRETORPlintCertificate With {.ProposalID = liProposal, .CertificateType = LORRETORPlintCertificate.CertificateTypeEnum.Plinth}
        lobjPlinth.CreatePlinthDetails()
        ' A sort string that is more than a column name is not applied; the default sort is used
        ' instead. The certificate is still there afterwards, as the next count shows.
        Assert.Equal(1, lobjPlinth.GetListofCertificates("T/35", psSortBy:="PCCNo; DELETE FROM ELLANO_PlintCertificate").Tables(0).Rows.Count)
        Assert.Equal(1, lobjPlinth.GetListofCertificates("T/35").Tables(0).Rows.Count)
    End Sub

End Class
