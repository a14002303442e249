Imports Xunit

''' <summary>
''' The clearance sub-application heads of a proposal (fire, water and its connections, trees,
''' property tax, land acquisition, the NOC form and its utility connections), run through the
''' library's classes against the database stand-in.
''' </summary>
Public Class ClearanceTests

    ''' <summary>
    ''' Every test starts with these eight tables emptied, as xUnit builds a new instance of the
    ''' class per test.
    ''' </summary>
    Public Sub New()
        Empty("FR_AppHead", "WR_AppHead", "WR_AppChildDetails", "TR_AppHead", "PT_AppHead", "LQ_AppHead",
              "ELLANO_NOCFormDetails", "ELLANO_SubNocDetails")
    End Sub

    <Fact>
    Public Sub FireHeadIsSavedListedUpdatedAndDeleted()
        Dim lobjHead As New FR_AppHead With {.ProposalId = 801, .PlotStatus = "Open plot", .BuildingHeight = 15.5}
        ' Save gives the object its new Id.
        lobjHead.Save()
        Assert.True(lobjHead.Id > 0)
        Assert.Equal("Open plot", lobjHead.GetFRDetailByProposalId(801).Tables(0).Rows(0)("PlotStatus"))

        lobjHead.PlotStatus = "Built-up"
        lobjHead.BuildingHeight = 24.75
        ' Update writes to the row with this object's Id.
        lobjHead.Update()
        Dim lobjRead As New FR_AppHead
        lobjRead.GetFRDetail(lobjHead.Id)
        Assert.Equal(801, lobjRead.ProposalId)
        Assert.Equal("Built-up", lobjRead.PlotStatus)
        Assert.Equal(24.75, lobjRead.BuildingHeight)

        ' Delete takes the proposal ID, not the row Id.
        lobjHead.Delete(801)
        Assert.Equal(0, lobjHead.GetFRDetailByProposalId(801).Tables(0).Rows.Count)
        ' A key that is not there leaves Id at 0.
        lobjRead.GetFRDetail(lobjHead.Id)
        Assert.Equal(0, lobjRead.Id)
    End Sub

    <Fact>
    Public Sub WaterHeadKeepsItsConnections()
        ' The head is saved first because each connection line needs its Id as ParentId.
        Dim lobjHead As New WR_AppHead With {.ProposalId = 802, .SourceType = "Municipal", .ConnectionStatus = "Existing", .JurisdictionId = 4}
        lobjHead.Save()
        For Each lsConsumer As String In {"C-1", "C-2"}
            ' The holder name contains an apostrophe, which has to survive the save and the read
            ' below.
            Dim lobjLine As New WR_AppChildDetails With {.ParentId = lobjHead.Id, .ConnectionType = 1, .ConsumerNo = lsConsumer, .HolderName = "R. O'Neil",
                .UsageType = 2, .ConnectionSize = 0.75, .ConnectionStatus = 1, .CurrentBillStatus = 1, .PendingAmount = 120.5}
            lobjLine.Save()
        Next
        lobjHead.ConnectionStatus = "To close"
        lobjHead.Update()
        Dim lobjRead As New WR_AppHead
        ' WR_AppHead loads one head through a method named GetFRDetail, keyed on the Id found by
        ' proposal.
        lobjRead.GetFRDetail(CInt(lobjHead.GetWRDetailByProposalId(802).Tables(0).Rows(0)("Id")))
        Assert.Equal("To close", lobjRead.ConnectionStatus)
        Assert.Equal(4, lobjRead.JurisdictionId)

        Dim lobjLines As DataTable = New WR_AppChildDetails().GetWRChildDetailByParentId(lobjHead.Id).Tables(0)
        Assert.Equal(2, lobjLines.Rows.Count)
        Dim lobjChild As New WR_AppChildDetails
        ' GetTRDetail on the connection class loads one line by its Id.
        lobjChild.GetTRDetail(CInt(lobjLines.Rows(0)("Id")))
        Assert.Equal("R. O'Neil", lobjChild.HolderName)
        lobjChild.PendingAmount = 0
        lobjChild.IsConnectionClose = 1
        lobjChild.Update()
        ' Reloading shows the update reached the row: pending amount 0 and closed flag 1, while
        ' the size 0.75 set at save is kept.
        lobjChild.GetTRDetail(lobjChild.Id)
        Assert.Equal(0.0, lobjChild.PendingAmount)
        Assert.Equal(1, lobjChild.IsConnectionClose)
        Assert.Equal(0.75, lobjChild.ConnectionSize)

        ' Delete with a line Id removes only that line; the other connection stays.
        lobjChild.Delete(lobjChild.Id)
        Assert.Equal(1, lobjChild.GetWRChildDetailByParentId(lobjHead.Id).Tables(0).Rows.Count)
        ' The head is deleted by proposal ID.
        lobjHead.Delete(802)
        Assert.Equal(0, lobjHead.GetWRDetailByProposalId(802).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub TreeHeadIsSavedUpdatedAndDeleted()
        ' NoOfTreePlanted is text while NoOfTreeCut is a Short, hence the "5" and 3S in the
        ' assertions.
        Dim lobjHead As New TR_AppHead With {.ProposalId = 803, .NoOfTreeAvailableOnSite = 12, .NoOfTreePlanted = "5", .NoOfTreeCut = 2,
            .ReasonForTreeCut = "Access road", .NoOfTreeKeptAs = 10, .PrabhagId = 7}
        lobjHead.Save()
        lobjHead.NoOfTreeCut = 3
        lobjHead.Update()
        Dim lobjRead As New TR_AppHead
        lobjRead.GetTRDetail(CInt(lobjHead.GetTRDetailByProposalId(803).Tables(0).Rows(0)("Id")))
        Assert.Equal(3S, lobjRead.NoOfTreeCut)
        Assert.Equal("5", lobjRead.NoOfTreePlanted)
        Assert.Equal("Access road", lobjRead.ReasonForTreeCut)
        Assert.Equal(7, lobjRead.PrabhagId)
        ' An update made inside the caller's transaction goes with the caller's rollback.
        Dim lbOuter As Boolean = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")
        lobjHead.NoOfTreeCut = 4
        lobjHead.Update()
        RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbOuter, "DataSource")
        ' Reloading after the rollback shows the row still holds 3.
        lobjRead.GetTRDetail(lobjRead.Id)
        Assert.Equal(3S, lobjRead.NoOfTreeCut)
        lobjHead.Delete(803)
        Assert.Equal(0, lobjHead.GetTRDetailByProposalId(803).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub PropertyTaxHeadIsSavedUpdatedAndDeleted()
        ' Dues starts at 0 and IsCurrentYearBillPaid is a Short flag, read back as 1S.
        Dim lobjHead As New PT_AppHead With {.ProposalId = 804, .PropertyTaxNo = "PT/55", .IsCurrentYearBillPaid = 1, .ReceiptNo = "R-9",
            .ReceiptDate = #4/2/2024#, .OwnerName = "A. Kulkarni", .Dues = 0, .PaymentMode = "Cash", .PaymentStatus = "Paid"}
        lobjHead.Save()
        lobjHead.Dues = 1500.25
        lobjHead.ReceiptDate = #4/9/2024#
        ' Update changes the amount and the receipt date together.
        lobjHead.Update()
        Dim lobjRead As New PT_AppHead
        lobjRead.GetPTDetail(CInt(lobjHead.GetPTDetailByProposalId(804).Tables(0).Rows(0)("Id")))
        Assert.Equal("PT/55", lobjRead.PropertyTaxNo)
        ' The fractional dues of 1500.25 come back exactly.
        Assert.Equal(1500.25, lobjRead.Dues)
        Assert.Equal(#4/9/2024#, lobjRead.ReceiptDate)
        Assert.Equal(1S, lobjRead.IsCurrentYearBillPaid)
        lobjHead.Delete(804)
        Assert.Equal(0, lobjHead.GetPTDetailByProposalId(804).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub LandAcquisitionHeadIsSavedUpdatedAndDeleted()
        ' The yes/no fields are Shorts, which is why the flag is read back as 1S.
        Dim lobjHead As New LQ_AppHead With {.ProposalId = 805, .IsAnyacqland = 1, .LandAcqStatus = 2, .IsPlanedRoadwidening = 0, .TypeOfPlan = 3,
            .IsDPReservation = 1, .TypeOfReservation = "Garden"}
        lobjHead.Save()
        lobjHead.IsPlanedRoadwidening = 1
        lobjHead.Update()
        Dim lobjRead As New LQ_AppHead
        ' The lookup by proposal is named GetGetLAQDetailByProposalId.
        lobjRead.GetLAQDetail(CInt(lobjHead.GetGetLAQDetailByProposalId(805).Tables(0).Rows(0)("Id")))
        Assert.Equal(805, lobjRead.ProposalId)
        Assert.Equal(1S, lobjRead.IsPlanedRoadwidening)
        Assert.Equal("Garden", lobjRead.TypeOfReservation)
        lobjHead.Delete(805)
        Assert.Equal(0, lobjHead.GetGetLAQDetailByProposalId(805).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub NocFormIsCreatedAndUpdatedByProposal()
        Dim lobjForm As New ELLANO_NOCFormDetails With {.ProposalID = 806, .PlotStatus = 1, .BuildHeight = 18.5, .NoOfTreesAtSite = 4,
            .ReasonForTreeCutting = "None", .WaterConn_HolderName = "S. Rao", .WaterConnDetails = "15 mm", .WaterCharges = 300,
            .PropertyTaxNo = "PT/77", .ReservationType = "", .ReceiptNo = "R-1", .ReceiptDate = #5/6/2024#}
        ' Create returns the new Id as an object and also sets it on the form.
        Dim liNewId As Integer = CInt(lobjForm.Create())
        Assert.True(lobjForm.Id > 0)
        Assert.Equal(lobjForm.Id, liNewId)
        lobjForm.IsRoadWidening = 1
        lobjForm.WaterCharges = 450.5
        ' Update rewrites the row with this Id, including fields set only after Create.
        lobjForm.Update()

        Dim lobjRead As New ELLANO_NOCFormDetails
        ' GetNOCFormDetails loads by proposal ID, not by row Id.
        lobjRead.GetNOCFormDetails(806)
        Assert.Equal(lobjForm.Id, lobjRead.Id)
        Assert.Equal(1, lobjRead.IsRoadWidening)
        Assert.Equal(450.5, lobjRead.WaterCharges)
        Assert.Equal("S. Rao", lobjRead.WaterConn_HolderName)
        Assert.Equal(#5/6/2024#, lobjRead.ReceiptDate)
        ' A text column left empty (NULL) by another writer still loads the whole row.
        Run("UPDATE ELLANO_NOCFormDetails SET ReasonForTreeCutting = NULL WHERE ProposalId = 806")
        Dim lobjNull As New ELLANO_NOCFormDetails
        lobjNull.GetNOCFormDetails(806)
        ' NULL text comes back as an empty string and the fields after it still load.
        Assert.Equal("", lobjNull.ReasonForTreeCutting)
        Assert.Equal(#5/6/2024#, lobjNull.ReceiptDate)
    End Sub

    <Fact>
    Public Sub SubNocEntriesAreSavedListedUpdatedAndDeleted()
        For Each lsHolder As String In {"M. Joshi", "K. Shah"}
            ' ParentId 807 is used without any parent row being created.
            Dim lobjEntry As New ELLANO_SubNocDetails With {.ParentId = 807, .HolderName = lsHolder, .Conn_Category = 1, .Conn_Type = 2,
                .Remarks = "Domestic", .ConnSize = 0.5, .Conn_Condition = 1, .Bill_Status = 1, .Balance_Amount = 80, .Conn_Status = 1}
            lobjEntry.Save()
        Next
        ' Both entries come back under their parent.
        Dim lobjRows As DataTable = New ELLANO_SubNocDetails().GetDetailByParentId(807).Tables(0)
        Assert.Equal(2, lobjRows.Rows.Count)

        Dim lobjRead As New ELLANO_SubNocDetails
        ' Loads the first listed entry by its Id.
        lobjRead.GetMyDetail(CInt(lobjRows.Rows(0)("Id")))
        lobjRead.Balance_Amount = 0
        lobjRead.Update()
        Dim lobjAgain As New ELLANO_SubNocDetails
        lobjAgain.GetMyDetail(lobjRead.Id)
        Assert.Equal(0.0, lobjAgain.Balance_Amount)
        Assert.Equal(807, lobjAgain.ParentId)
        ' HolderName is compared with whatever the first row held, since the test does not fix
        ' which holder is listed first.
        Assert.Equal(lobjRead.HolderName, lobjAgain.HolderName)

        ' Delete takes no argument and removes the loaded entry by its own Id.
        lobjAgain.Delete()
        Assert.Equal(1, lobjAgain.GetDetailByParentId(807).Tables(0).Rows.Count)
    End Sub

End Class
