Imports Xunit

''' <summary>
''' The utility and safety NOCs and technical reports of a proposal (fire, water, drainage, stability,
''' engineer letters), each saved, loaded back, changed and saved again through the library's classes
''' against the database stand-in.
''' </summary>
Public Class UtilityNocTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test begins with these NOC and report
    ''' tables emptied, and row counts and loads by proposal see only rows that test wrote. Each
    ''' test also uses its own proposal ID, from 701 to 715.
    ''' </summary>
    Public Sub New()
        Empty("NT_FireNOC", "NT_FireNOCDetails", "NT_JointChiefNOC", "NT_FireBuildingDetails", "NT_WaterNOC",
              "NT_DrainageNOC", "NT_WaterPortabilityReport", "NT_WaterYieldReport", "NT_OwnerPAHAffdvtWater",
              "NT_StructuralStability", "NT_SEAppointLetter", "NT_ArchOrLERegistration")
    End Sub

    <Fact>
    Public Sub FireNOCIsSavedLoadedUpdatedAndListed()
        ' RoundTrip gets the new record, a loader that reads it back by proposal ID, and a change
        ' to apply. The returned object must carry the changed outward number next to the
        ' untouched fields, which only passes if the change was stored and read back.
        Dim lobjNOC As NTFireNOC = RoundTrip(New NTFireNOC With {.ProposalID = 701, .OutwardNo = "F/1", .FireNOCDate = #8/1/2024#,
                                             .ChallanDate = #7/20/2024#, .NoOfFloors = 7, .UGSTANDBYPump = 2.5, .Occupancy = "Residential"},
            Function()
                ' Here the loader is called for its effect on lobjLoad, and the instance itself is
                ' returned. The other tests use the loader's return value instead.
                Dim lobjLoad As New NTFireNOC
                lobjLoad.GetNTFireNOCByID(701)
                Return lobjLoad
            End Function, Sub(o) o.OutwardNo = "F/2")
        Assert.Equal("F/2", lobjNOC.OutwardNo)
        Assert.Equal(#8/1/2024#, lobjNOC.FireNOCDate)
        Assert.Equal(7, lobjNOC.NoOfFloors)
        ' The 2.5 value shows that the standby pump figure keeps its fraction through save, update
        ' and load.
        Assert.Equal(2.5, lobjNOC.UGSTANDBYPump)
        Assert.Equal("Residential", lobjNOC.Occupancy)
        ' The list result must be cast to DataSet before reading Tables(0). One row for proposal
        ' 701 after the change shows that the update rewrote the existing record rather than
        ' inserting a second one.
        Dim lobjList As DataTable = CType(lobjNOC.GetAllNTFireNOC(701), DataSet).Tables(0)
        Assert.Equal(1, lobjList.Rows.Count)
        Assert.Equal("F/2", lobjList.Rows(0)("OutwardNo"))
    End Sub

    <Fact>
    Public Sub FireNOCDetailsAreSavedLoadedUpdatedAndFiltered()
        ' NoOfLifts is not set at first and is only supplied by the change. Its value after the
        ' round trip therefore comes from the update.
        Dim lobjDetails As NT_FireNOCDetails = RoundTrip(New NT_FireNOCDetails With {.ProposalID = 702, .PlotArea = 1250, .ClassificationBuilding = "High rise",
                                                         .HeightofBuilding = 45.5, .Zone = "Z1", .FireNOCIssueDate = #6/15/2024#, .IsFloodLine = 1},
            Function() New NT_FireNOCDetails().GetNTFireNOCDetailsByID(702), Sub(o) o.NoOfLifts = 4)
        Assert.Equal(4, lobjDetails.NoOfLifts)
        Assert.Equal(45.5, lobjDetails.HeightofBuilding)
        Assert.Equal("Z1", lobjDetails.Zone)
        ' The flood-line flag is compared as a Byte, so 1 must come back in that type.
        Assert.Equal(CByte(1), lobjDetails.IsFloodLine)
        ' All four filters keep the one row. "High" matches the stored "High rise" without being
        ' the whole text, the issue date falls inside the date range, and 1250 equals the stored
        ' plot area.
        Assert.Equal(1, lobjDetails.GetAllRecords("High", #6/1/2024#, #6/30/2024#, 1250).Rows.Count)
        ' "Low" occurs nowhere in the classification, so nothing matches. The other filters are
        ' optional and are left out here.
        Assert.Equal(0, lobjDetails.GetAllRecords("Low").Rows.Count)
        ' A from-date later than the stored issue date removes the row, so this filter is a lower
        ' bound on the issue date.
        Assert.Equal(0, lobjDetails.GetAllRecords(pdtNOCFromDate:=#7/1/2024#).Rows.Count)
    End Sub

    <Fact>
    Public Sub JointChiefFireNOCIsSavedLoadedAndUpdated()
        Dim lobjNOC As NTJointCheifNTFireNOC = RoundTrip(New NTJointCheifNTFireNOC With {.ProposalID = 703, .OutwardNo = "JC/1", .JCFireNOCDate = #9/2/2024#},
            Function() New NTJointCheifNTFireNOC().GetNTJointCheifFireNOCByID(703), Sub(o) o.JCFireNOCRemarks = "Cleared")
        Assert.Equal("Cleared", lobjNOC.JCFireNOCRemarks)
        ' The NOC date set before the change must survive the update of the remarks.
        Assert.Equal(#9/2/2024#, lobjNOC.JCFireNOCDate)
    End Sub

    <Fact>
    Public Sub FireBuildingLinesAreSavedLoadedUpdatedAndListed()
        Dim lobjLine As New NTFireBuildingDetails With {.ProposalID = 704, .BuildingNo = "A", .Height = 30, .NoOfFloors = 10, .OccType = "Residential",
                                                       .BuildingName = "Wing A", .FloorName = "All", .Rate = 15, .Amount = 4500, .Remarks = ""}
        ' Save gives the line its ID, which GetMydetails uses below.
        lobjLine.Save()
        ' Call is needed to invoke Save directly on a New expression. This bare line for building
        ' B gives the list a second row with its own rate.
        Call New NTFireBuildingDetails With {.ProposalID = 704, .BuildingNo = "B", .Rate = 20}.Save()
        Dim lobjLoaded As New NTFireBuildingDetails
        lobjLoaded.GetMydetails(lobjLine.ID)
        Assert.Equal("Wing A", lobjLoaded.BuildingName)
        ' The fractional rate 17.5 checks that Update keeps decimals.
        lobjLoaded.Rate = 17.5
        lobjLoaded.Update()
        Dim lobjList As DataTable = lobjLoaded.GetFireBuildingList(704)
        Assert.Equal(2, lobjList.Rows.Count)
        ' Rows come back with building A before B, so the rate checks below can address them by
        ' position.
        Assert.Equal("A", lobjList.Rows(0)("BuildingNo"))
        ' The column is converted to Decimal before comparing, so the assert does not depend on
        ' the column's numeric type.
        Assert.Equal(17.5D, CDec(lobjList.Rows(0)("Rate")))
        Assert.Equal(20D, CDec(lobjList.Rows(1)("Rate")))

        ' A line saved inside the caller's transaction goes when the caller rolls back.
        Dim lbBegin As Boolean = BeginTransaction()
        ' This Save must join the transaction begun above instead of committing on its own. If it
        ' committed, the count after the rollback would be 3.
        Call New NTFireBuildingDetails With {.ProposalID = 704, .BuildingNo = "C", .Rate = 25}.Save()
        RollBackTransaction(lbBegin)
        ' Still two rows: line C left with the rollback, and lines A and B, saved before the
        ' transaction began, stay.
        Assert.Equal(2, lobjLoaded.GetFireBuildingList(704).Rows.Count)
    End Sub

    <Fact>
    Public Sub WaterNOCIsSavedLoadedAndUpdated()
        Dim lobjNOC As NTWaterNOC = RoundTrip(New NTWaterNOC With {.ProposalID = 705, .OutwardNo = "W/1", .WaterNOCDate = #5/2/2024#, .OverHeadTank = 12.5},
            Function() New NTWaterNOC().GetNTWaterNOCByID(705), Sub(o) o.OutwardNo = "W/2")
        Assert.Equal("W/2", lobjNOC.OutwardNo)
        Assert.Equal(#5/2/2024#, lobjNOC.WaterNOCDate)
        ' 12.5 checks that the tank figure keeps its fraction.
        Assert.Equal(12.5, lobjNOC.OverHeadTank)
    End Sub

    <Fact>
    Public Sub DrainageNOCIsSavedLoadedAndUpdated()
        Dim lobjNOC As NTDrainageNOC = RoundTrip(New NTDrainageNOC With {.ProposalID = 706, .OutwardNo = "D/1", .DrainageNOCDate = #5/3/2024#},
            Function() New NTDrainageNOC().GetNTDrainageNOCByID(706), Sub(o) o.IsBasement = 1)
        ' The basement flag is compared as a Byte, and the outward number is untouched by that
        ' change.
        Assert.Equal(CByte(1), lobjNOC.IsBasement)
        Assert.Equal("D/1", lobjNOC.OutwardNo)
    End Sub

    <Fact>
    Public Sub WaterPotabilityReportIsSavedLoadedAndUpdated()
        Dim lobjReport As NTWaterPortabilityReport = RoundTrip(New NTWaterPortabilityReport With {.ProposalID = 707, .LabName = "City Lab", .ReportDate = #4/4/2024#, .IsPortable = 1},
            Function() New NTWaterPortabilityReport().GetNTWaterPortabilityReportByID(707), Sub(o) o.SpecialCondition = "Boil first")
        Assert.Equal("Boil first", lobjReport.SpecialCondition)
        Assert.Equal("City Lab", lobjReport.LabName)
        ' The flag set as 1 is compared with the Double 1.0.
        Assert.Equal(1.0, lobjReport.IsPortable)
    End Sub

    <Fact>
    Public Sub WaterYieldReportIsSavedLoadedAndUpdated()
        Dim lobjReport As NTWaterYieldReport = RoundTrip(New NTWaterYieldReport With {.ProposalID = 708, .CompanyName = "Bore Co", .ReportDate = #4/5/2024#, .Quantity = "500 l/h"},
            Function() New NTWaterYieldReport().GetNTWaterYieldReportByID(708), Sub(o) o.Method = "Pump test")
        Assert.Equal("Pump test", lobjReport.Method)
        ' The quantity is free text with its unit and comes back unchanged.
        Assert.Equal("500 l/h", lobjReport.Quantity)
    End Sub

    <Fact>
    Public Sub OwnerWaterAffidavitIsSavedLoadedAndUpdated()
        Dim lobjAffidavit As NTOwnerPAHAffidavitWater = RoundTrip(New NTOwnerPAHAffidavitWater With {.ProposalID = 709, .OutwardNo = "A/1", .AffidavitDate = #3/1/2024#},
            Function() New NTOwnerPAHAffidavitWater().GetNTWaterAffidavitByID(709), Sub(o) o.AffidavitRemarks = "Notarised")
        Assert.Equal("Notarised", lobjAffidavit.AffidavitRemarks)
        ' The affidavit date must survive the update of the remarks.
        Assert.Equal(#3/1/2024#, lobjAffidavit.AffidavitDate)
    End Sub

    <Fact>
    Public Sub StructuralStabilityReportIsSavedLoadedAndUpdated()
        Dim lobjReport As NTStructuralStabilityReport = RoundTrip(New NTStructuralStabilityReport With {.ProposalID = 710, .SiteEngineerID = 31, .ReportSignBy = "R. Rao", .ReportDate = #2/2/2024#, .ExistingFloorGiven = 1},
            Function() New NTStructuralStabilityReport().GetNTStructuralStabilityReportByID(710), Sub(o) o.ExistingFloorUnstable = 1)
        Assert.Equal(CByte(1), lobjReport.ExistingFloorUnstable)
        ' The engineer ID is compared as a Long.
        Assert.Equal(31L, lobjReport.SiteEngineerID)
        Assert.Equal("R. Rao", lobjReport.ReportSignBy)
    End Sub

    <Fact>
    Public Sub StructuralEngineerAppointmentIsSavedLoadedAndUpdated()
        Dim lobjLetter As NTSEAppointment = RoundTrip(New NTSEAppointment With {.ProposalID = 711, .SiteEngineerID = 32, .SEAppointmentDate = #1/10/2024#},
            Function() New NTSEAppointment().GetNTSEAppointmentByID(711), Sub(o) o.IsSiteAddressMentioned = 1)
        ' Unlike the Byte flags above, this flag is compared with a plain Integer.
        Assert.Equal(1, lobjLetter.IsSiteAddressMentioned)
        Assert.Equal(32L, lobjLetter.SiteEngineerID)
    End Sub

    <Fact>
    Public Sub ArchitectOrEngineerRegistrationIsSavedLoadedAndUpdated()
        Dim lobjCert As NTLncdArchOrEngrCert = RoundTrip(New NTLncdArchOrEngrCert With {.ProposalID = 712, .ArchitectOrEngineerID = 44, .ArchitectOrEngineerSelected = 1},
            Function() New NTLncdArchOrEngrCert().GetNTRegistrationByID(712), Sub(o) o.RegistrationRemarks = "Valid till 2026")
        Assert.Equal("Valid till 2026", lobjCert.RegistrationRemarks)
        ' The registration's engineer ID is compared as a Long.
        Assert.Equal(44L, lobjCert.ArchitectOrEngineerID)
    End Sub

    <Fact>
    Public Sub SaveInsertsWhileTheKeyIsZeroAndLoadPicksByKey()
        Dim lobjFirst As New NTWaterNOC With {.ProposalID = 713, .OutwardNo = "W/1"}
        Dim lobjSecond As New NTWaterNOC With {.ProposalID = 713, .OutwardNo = "W/2"}
        ' Both objects start with key 0 and share proposal 713. Each Save inserts and returns a
        ' new key, so two different keys mean two rows.
        Dim llFirst As Long = lobjFirst.Save()
        Dim llSecond As Long = lobjSecond.Save()
        Assert.NotEqual(llFirst, llSecond)
        ' Save also writes the new key back into WaterNOCID on the object.
        Assert.Equal(llSecond, lobjSecond.WaterNOCID)
        ' The second argument picks one record by key among the several rows of the same proposal.
        Assert.Equal("W/2", New NTWaterNOC().GetNTWaterNOCByID(713, llSecond).OutwardNo)

        ' Nothing stored: the proposal comes back with key 0, so its Save inserts.
        Dim lobjNone As NTWaterNOC = New NTWaterNOC().GetNTWaterNOCByID(714)
        ' With no row found, the loader still sets the proposal ID it was asked for.
        Assert.Equal(714L, lobjNone.ProposalID)
        Assert.Equal(0L, lobjNone.WaterNOCID)
    End Sub

    <Fact>
    Public Sub FailedInsertLeavesTheKeyAtZero()
        ' A 101-character outward number makes the insert fail.
        Dim lobjNOC As New NTFireNOC With {.ProposalID = 715, .OutwardNo = New String("X"c, 101)}
        ' On failure Save returns 0 instead of throwing, and the object's key stays 0.
        Assert.Equal(0L, CLng(lobjNOC.Save()))
        Assert.Equal(0L, lobjNOC.FireNOCID)
        ' The failed insert leaves no row for the proposal.
        Assert.Equal(0, CType(lobjNOC.GetAllNTFireNOC(715), DataSet).Tables(0).Rows.Count)
    End Sub

End Class
