Imports System.Collections
Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' The proposal master record (B_ProjectDetails) and its proposal-level child records.
''' </summary>
Public Class ProposalTests

    ''' <summary>
    ''' xUnit makes a fresh instance per Fact, so these tables are reset before every test, Person
    ''' included because tests add approvers and issuers there.
    ''' </summary>
    Public Sub New()
        Empty("B_ProjectDetails", "B_SiteInformation", "B_ConsultantDetails", "B_ProjectPriorApprovals",
              "B_PropertyDetails", "B_PAH_PlotOwnerDetails", "B_CLUTemplate", "B_ProjectPlotGISInfo",
              "Record$Location", "B_ProjectSiteVisits", "Person")
    End Sub

    ''' <summary>The proposal row is made outside this library; a test makes it as that caller does.</summary>
    Private Shared Function AddProposal(ByVal psFileNo As String) As Integer
        ' AddData returns the new identity, used as the ProposalId; DocId 87, ApplicantId 315,
        ' Tempno T-1 and the contact number are fixed so GetProposalID and the condition test can
        ' find the row by them.
        Return CInt(clsDataAccessFunctions.AddData("INSERT INTO B_ProjectDetails (DocId, FileNo, Tempno, Owner_ContactNo, ApplicantId, OrgID, CaseDept) VALUES (87, " &
                                                   clsFunctions.GetQuote(psFileNo) & ", 'T-1', '9000000001', 315, 3, 'Town Planning')", "B_ProjectDetails", "TCDataSource"))
    End Function

    <Fact>
    Public Sub ProjectDetailsLoadUpdateDelete()
        Dim liId As Integer = AddProposal("F-1")
        ' The site visit ties action 7 to this proposal, which is how GetDetailByActionId(7) finds
        ' it later.
        clsDataAccessFunctions.AddData("INSERT INTO B_ProjectSiteVisits (ProposalID, ActionId, Status) VALUES (" & liId & ", 7, 1)", "B_ProjectSiteVisits", "TCDataSource")
        ' The new person's id becomes ApprovedByID, so the detail read can return "Approver A" as
        ' ApprByName.
        Dim liPerson As Integer = CInt(clsDataAccessFunctions.AddData("INSERT INTO Person (Name) VALUES ('Approver A')", "Person", "TCDataSource"))
        Dim lobjSite As New B_SiteInformation With {.ProposalId = liId, .Field1 = "Ward 4"}
        ' Field1 of this site row later shows up in the GetDetailByProposalId row, so that read
        ' brings in site information too.
        lobjSite.Save()

        Dim lobjNew As New B_ProjectDetails With {.ProposalId = liId}
        ' Clear must leave the ProposalId from the initializer in place: the Update below writes
        ' to that row, and the read by action id finds the new values on it.
        lobjNew.Clear()
        ' The apostrophe in OwnerName checks the value survives a write and read unchanged.
        lobjNew.FileNo = "F-1" : lobjNew.DocId = 87 : lobjNew.ApplicantId = 315 : lobjNew.OwnerName = "O'Brien"
        lobjNew.CaseDept = "Town Planning" : lobjNew.OrgID = 3
        lobjNew.ApprovedByID = liPerson : lobjNew.ApprovedOn = #3/15/2021 10:30:00 AM#
        lobjNew.ProjectRiskLavel = clsEnums.ProjectRiskLavel.High : lobjNew.ProjofFlowVer = 2 : lobjNew.OwnerAadhar = "1234"
        lobjNew.Update()

        Dim lobjDetail As New B_ProjectDetails
        lobjDetail.GetDetailByActionId(7)
        Assert.Equal(liId, lobjDetail.ProposalId)
        Assert.Equal("O'Brien", lobjDetail.OwnerName)
        Assert.Equal("Town Planning", lobjDetail.CaseDept)
        Assert.Equal(3, lobjDetail.OrgID)
        Assert.Equal("Approver A", lobjDetail.ApprByName)
        Assert.Equal(clsEnums.ProjectRiskLavel.High, lobjDetail.ProjectRiskLavel)
        Assert.Equal("1234", lobjDetail.OwnerAadhar)
        Assert.Equal(2, lobjDetail.ProjofFlowVer)

        lobjDetail.OwnerName = "New Owner" : lobjDetail.CaseDept = "Fire" : lobjDetail.OrgID = 4
        lobjDetail.Update()
        ' GetDetailByProposalId returns a table rather than filling the object.
        Dim lobjRow As DataRow = lobjDetail.GetDetailByProposalId(liId).Rows(0)
        Assert.Equal("New Owner", lobjRow("OwnerName"))
        Assert.Equal("Fire", lobjRow("CaseDept"))
        Assert.Equal(4, lobjRow("OrgID"))
        Assert.Equal("Ward 4", lobjRow("Field1"))

        lobjDetail.DeleteByProposalID(liId)
        Assert.Equal(0, lobjDetail.GetDetailByProposalId(liId).Rows.Count)
    End Sub

    <Fact>
    Public Sub ProjectDetailsParameterisedUpdateAndLookup()
        Dim liId As Integer = AddProposal("F-2")
        Dim lobjDetail As New B_ProjectDetails With {.ProposalId = liId, .Title = "x'; DROP TABLE Person; --"}
        ' GetProposalID matches contact number and file number and answers ProposalId, DocId and
        ' ApplicantId joined by '#'; a file number that matches nothing gives "0".
        Assert.Equal(liId & "#87#315", lobjDetail.GetProposalID("9000000001", "F-2"))
        Assert.Equal("0", lobjDetail.GetProposalID("9000000001", "nope"))
        ' Only ProposalId and Title are set, so every other column is written from the object's
        ' unset values.
        lobjDetail.Update()
        Dim lobjRow As DataRow = lobjDetail.GetDetailByProposalId(liId).Rows(0)
        ' Text passes unchanged, Nothing is stored as '', an unset ApprovedOn as 1900-01-01, no approver as ''.
        Assert.Equal("x'; DROP TABLE Person; --", lobjRow("Title"))
        Assert.Equal("", lobjRow("OwnerName"))
        Assert.Equal(#1/1/1900#, lobjRow("ApprovedOn"))
        Assert.Equal("", lobjRow("ApprByName"))
        ' A set ApprovedOn keeps its day and loses its time.
        lobjDetail.ApprovedOn = #12/31/2020 11:45:00 PM#
        lobjDetail.Update()
        ' The 11:45 PM time is dropped, not rounded into the next day.
        Assert.Equal(#12/31/2020#, lobjDetail.GetDetailByProposalId(liId).Rows(0)("ApprovedOn"))
    End Sub

    <Fact>
    Public Sub ProposalSQLConditionFindsTheRowByEachKey()
        Dim liId As Integer = AddProposal("F-3")
        ' The condition builder is private, so it is reached by reflection as a non-public
        ' instance method.
        Dim lobjMethod = GetType(B_ProjectDetails).GetMethod("GetProposalSQLCondition", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each lobjCase In {New Object() {B_ProjectDetails.enGetByID.ProposalID, DbType.Int32, liId},
                              New Object() {B_ProjectDetails.enGetByID.DocID, DbType.Int32, 87},
                              New Object() {B_ProjectDetails.enGetByID.TempNo, DbType.String, "T-1"},
                              New Object() {B_ProjectDetails.enGetByID.FileNo, DbType.String, "F-3"}}
            ' Every key binds the same parameter name @FlagValue with its own DbType, so the
            ' condition returned for each key must refer to @FlagValue.
            Dim lobjParams As New SortedList From {{"@FlagValue", New DBParameter("@FlagValue", lobjCase(1), lobjCase(2))}}
            ' Invoke returns the condition text, which is appended after WHERE; a fresh
            ' B_ProjectDetails serves as the instance.
            Dim lsSQL As String = "SELECT ProposalId FROM B_ProjectDetails WHERE " & lobjMethod.Invoke(New B_ProjectDetails, {lobjCase(0)})
            ' Each of ProposalID, DocID, TempNo and FileNo, given the value AddProposal wrote,
            ' must lead back to the same row.
            Assert.Equal(liId, clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", lobjParams).Tables(0).Rows(0)(0))
        Next
    End Sub

    <Fact>
    Public Sub SiteInformationSaveLoadUpdateDelete()
        Dim lobjSite As New B_SiteInformation With {.ProposalId = 41, .Field3 = "Survey 12", .PinCode = "500001", .Siteaddress = "Road 1"}
        ' Save returns the ProposalId, 41.
        Assert.Equal(41, lobjSite.Save())
        Dim lobjRead As New B_SiteInformation
        lobjRead.GetSiteInformationById(41, "Survey 12")
        Assert.Equal("Road 1", lobjRead.Siteaddress)
        lobjRead.Field10 = "UID-9" : lobjRead.PinCode = "500002"
        lobjRead.Update()
        Dim lobjByUid As New B_SiteInformation
        ' The UId lookup finds the row by the Field10 value just written by Update.
        lobjByUid.GetSiteInformationByUId("UID-9")
        Assert.Equal("500002", lobjByUid.PinCode)
        lobjByUid.DeleteByProposalID(41)
        Dim lobjGone As New B_SiteInformation
        lobjGone.GetSiteInformationById(41)
        ' With the row deleted, loading leaves Siteaddress as Nothing.
        Assert.Null(lobjGone.Siteaddress)
    End Sub

    <Fact>
    Public Sub ConsultantDetailsSaveLoadUpdateDelete()
        Dim lobjCons As New B_ConsultantDetails With {.ProposalId = 41, .ConsultantId = 5, .ConsultantName = "Arch One", .ConsultantType = 2,
                                                      .MessageId = "12", .ValidUpTo = #6/30/2025#}
        ' Save returns the ProposalId, while the row's own key lands in Id, which must stay the
        ' same through both updates below.
        Assert.Equal(41, lobjCons.Save())
        Dim lobjRead As New B_ConsultantDetails
        lobjRead.GetConsultantDetailsById(41, "'2', x")
        Assert.Equal("Arch One", lobjRead.ConsultantName)
        Assert.Equal(#6/30/2025#, lobjRead.ValidUpTo)
        lobjRead.LocalBodyName = "GHMC"
        lobjRead.Update()
        ' UpdateByConsultantId changes the name and contact data of consultant 5 without touching
        ' the LocalBodyName written by Update just before.
        lobjRead.UpdateByConsultantId(5, "Arch Two", "c@d.in", "99", "Addr")
        Dim lobjByCons As New B_ConsultantDetails
        lobjByCons.GetDetailByConsultantId(41, 5)
        Assert.Equal("Arch Two", lobjByCons.ConsultantName)
        Assert.Equal("GHMC", lobjByCons.LocalBodyName)
        Assert.Equal(lobjCons.Id, lobjByCons.Id)
        Assert.Equal(1, lobjByCons.GetConsultantDetailsByProposalID(41).Tables(0).Rows.Count)
        lobjByCons.DeleteByProposalID(41)
        Assert.Equal(0, lobjByCons.GetConsultantDetailsByProposalID(41).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub ProjectPriorApprovalsSaveLoadUpdateDelete()
        Dim lobjAppr As New B_ProjectPriorApprovals With {.PropID = 41, .MsgID = 900, .ServClassification = "Fire", .SanctionNum = "S-1",
                                                          .SanctionDate = #1/2/2020#}
        ' Save fills APID, the key GetMyDetail and Delete take.
        lobjAppr.Save()
        Dim lobjRead As New B_ProjectPriorApprovals
        lobjRead.GetMyDetail(lobjAppr.APID)
        Assert.Equal("S-1", lobjRead.SanctionNum)
        lobjRead.Remarks = "checked"
        lobjRead.Update()
        ' The list by message id can be narrowed by classification; the later call with only the
        ' message id shows nothing left after Delete.
        Dim lobjList As DataTable = lobjRead.GetdetailListByMsgIDD(900, "Fire").Tables(0)
        Assert.Equal("checked", lobjList.Rows(0)("Remarks"))
        lobjRead.Delete(lobjAppr.APID)
        Assert.Equal(0, lobjRead.GetdetailListByMsgIDD(900).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub PropertyDetailsSaveLoadUpdateDelete()
        ' The apostrophe in PropertyId checks it survives storage unchanged.
        Dim lobjProp As New B_PropertyDetails With {.ProposalId = 41, .PropertyId = "P'1", .Status = 1, .VerifyDate = #5/5/2021#, .VerifiedBy = 3}
        lobjProp.Save()
        Dim lobjRead As New B_PropertyDetails
        lobjRead.GetPropertyDetail(lobjProp.Id)
        Assert.Equal("P'1", lobjRead.PropertyId)
        lobjRead.Status = 2
        lobjRead.Update()
        Dim lobjList As New B_PropertyDetails
        ' GetPropertyList fills this object from the proposal's row, so the Delete that follows
        ' removes that row; a missing row leaves Id at 0.
        lobjList.GetPropertyList(41)
        Assert.Equal(2, lobjList.Status)
        lobjList.Delete()
        Dim lobjGone As New B_PropertyDetails
        lobjGone.GetPropertyDetail(lobjProp.Id)
        Assert.Equal(0, lobjGone.Id)
    End Sub

    <Fact>
    Public Sub PlotOwnerDetailsSaveLoadUpdateDelete()
        Dim lobjOwner As New B_PAH_PlotOwnerDetails With {.ProposalId = 41, .PlotId = 2, .OwnerName = "R. Rao", .PAHStatus = 1}
        lobjOwner.Save()
        Dim lobjRead As New B_PAH_PlotOwnerDetails
        lobjRead.GetDetailById(lobjOwner.Id)
        Assert.Equal("R. Rao", lobjRead.OwnerName)
        lobjRead.PAHDetails = "GPA 2019"
        lobjRead.Update()
        ' A plot list of numbers, quoted or not, is accepted.
        Assert.Equal("GPA 2019", lobjRead.GetPlotOwnerDetails(41, "2, '3'").Rows(0)("PAHDetails"))
        ' A plot list that is not a list of numbers is refused: logged, and Nothing comes back.
        Assert.Null(lobjRead.GetPlotOwnerDetails(41, "2) OR (1=1"))
        lobjRead.DeleteByID(lobjOwner.Id)
        Assert.Equal(0, lobjRead.GetPlotOwnerDetails(41).Rows.Count)
    End Sub

    <Fact>
    Public Sub CLUTemplateSaveLoadUpdate()
        ' The value given as LandUse is read back as LandUseTo.
        Dim lobjClu As New B_CLUTemplate With {.ProposalId = 41, .PlotNumber = "12A", .LandUseFrom = 1, .LandUse = 3, .Extent = 250.5, .Circle = 4}
        lobjClu.Save()
        Dim lobjRead As New B_CLUTemplate
        ' GetDetailsByProposalId returns the rows and fills this object from them, which is where
        ' Id, LandUseTo and Extent come from.
        Assert.Equal(1, lobjRead.GetDetailsByProposalId(41).Tables(0).Rows.Count)
        Assert.Equal(lobjClu.Id, lobjRead.Id)
        Assert.Equal(3, lobjRead.LandUseTo)
        Assert.Equal(250.5, lobjRead.Extent)
        lobjRead.NameOfIndustry = "Mill"
        lobjRead.Update()
        Dim lobjAgain As New B_CLUTemplate
        lobjAgain.GetDetailsByProposalId(41)
        Assert.Equal("Mill", lobjAgain.NameOfIndustry)
        Assert.Equal(4, lobjAgain.Circle)
        ' A row the details can't be read from is an error to the caller, as a failed save or update is.
        Run("INSERT INTO B_CLUTemplate (ProposalID) VALUES (42)")
        Assert.ThrowsAny(Of Exception)(Function() New B_CLUTemplate().GetDetailsByProposalId(42))
    End Sub

    <Fact>
    Public Sub PlotGISInfoResolvesVillageWardZone()
        ' The three locations form a chain: the zone at the top with parent 0, the ward under the
        ' zone and the village under the ward, each with its own office code.
        Dim liZone As Long = clsDataAccessFunctions.AddData("INSERT INTO Record$Location (ParentLocationId, OfficeCode) VALUES (0, 'Z1')", "Record$Location", "TCDataSource")
        Dim liWard As Long = clsDataAccessFunctions.AddData("INSERT INTO Record$Location (ParentLocationId, OfficeCode) VALUES (" & liZone & ", 'W1')", "Record$Location", "TCDataSource")
        Dim liVillage As Long = clsDataAccessFunctions.AddData("INSERT INTO Record$Location (ParentLocationId, OfficeCode) VALUES (" & liWard & ", 'V1')", "Record$Location", "TCDataSource")
        Dim lsColumns As String = "Zone, ward, village, airportBoundary, crz, ctsFp, ctsNo, dpRoads, dpZones, existingRoads, forest, heightRestriction, heritage, highTensionLine, highways, layoutName, zalromex, mmrda, modification, nallas, pipeLine, precinct, railRoads, realignment, relocation, reservation, tpsName, planPDF, heritageGrade, landlockedPlan, coordinates, reservationAffect, reservationAbut, designationAffect, designationAbut, demarcation, withinCemetry, withinZonalSeparation, dcrNoPrecinct, amalgamation, setback, militarySignalZone, signalZoneDistance, sheetNumber, barcBoundary, PhysicalPath"
        ' villageCode 'V1' names the village location; the Repeat gives one 'R' per listed column,
        ' so the value count always matches the column list.
        clsDataAccessFunctions.AddData("INSERT INTO B_ProjectPlotGISInfo (ProposalId, villageCode, " & lsColumns & ") VALUES (41, 'V1'" &
                                       String.Concat(Enumerable.Repeat(", 'R'", lsColumns.Split(","c).Length)) & ")", "B_ProjectPlotGISInfo", "TCDataSource")
        Dim lobjGis As New B_ProjectPlotGISInfo
        lobjGis.GetGISDetails(41)
        ' GetGISDetails turns the village code into the village's location id, then walks up its
        ' parents to the ward and the zone.
        Assert.Equal(CStr(liVillage), lobjGis.VillageId)
        Assert.Equal(CStr(liWard), lobjGis.WardId)
        Assert.Equal(CStr(liZone), lobjGis.ZoneId)
        Assert.Equal("R", lobjGis.zalromex)
        Assert.Equal("R", lobjGis.setback)
        lobjGis.Delete(41)
        Dim lobjGone As New B_ProjectPlotGISInfo
        lobjGone.GetGISDetails(41)
        ' With the row deleted, villageCode stays Nothing.
        Assert.Null(lobjGone.villageCode)
    End Sub

End Class
