Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.Customer
Imports RALNETEC.BPAMS.clsGlobals



Partial Public Class ProposalAppendixA

#Region " #region Update prposal AnnexureA"
    ' Function: updateProposalAnnexureA
    ' Purpose:  THIS FUNCTION WILL UPDATE AN EXISTING PROPOSAL AND ITS ANNEXURE A TABLES
    Public Function updateProposalAnnexureA()
        ' bTrans keeps the value BeginTrans returns. The same value is passed to CommitTrans on
        ' success and to RollBackTrans in the Catch block, so it governs how the transaction ends
        ' on both paths.
        Dim bTrans As Boolean
        Dim sSQL As New StringBuilder
        Try

            'FOR ELLANO_TemplateProposals TABLE
            sSQL.Append("UPDATE ELLANO_TemplateProposals SET ")
            ' The first of three UPDATE statements rewrites every listed column of the
            ' ELLANO_TemplateProposals row. Text values go through GetQuote. Numeric values such
            ' as DocID, ArchitectID, PlotArea and ActionID are concatenated as they are, so those
            ' members must already hold something the database accepts as a bare literal.
            sSQL.Append(" DocID = " & DocID).Append(",")
            sSQL.Append(" Title = " & GetQuote(Title)).Append(",")
            sSQL.Append(" CaseType = " & GetQuote(CaseType)).Append(",")
            sSQL.Append(" RevNo = " & CStr(RevNo)).Append(",")
            sSQL.Append(" TempNo = " & GetQuote(TempNo)).Append(",")
            ' Some column names differ from the members that feed them. BCPNo is filled from VPNo
            ' here, and InwardDate is filled from ProposalDate a few lines below, so renaming
            ' either side needs the other kept in step.
            sSQL.Append(" BCPNo = " & GetQuote(VPNo)).Append(",")
            sSQL.Append(" ProposalType = " & GetQuote(ProposalType)).Append(",")
            sSQL.Append(" ProposedProject = " & GetQuote(ProposedProject)).Append(",")
            sSQL.Append(" InwardDate = " & GetQuote(ProposalDate)).Append(",")

            sSQL.Append(" AreaCode = " & GetQuote(AreaCode)).Append(",")
            sSQL.Append(" Sector = " & GetQuote(Sector)).Append(",")
            sSQL.Append(" DEID = " & CStr(DEID)).Append(",")
            sSQL.Append(" DEName = " & GetQuote(DEName)).Append(",")
            sSQL.Append(" EEID = " & CStr(EEID)).Append(",")
            sSQL.Append(" EEName = " & GetQuote(EEName)).Append(",")
            sSQL.Append(" PlotNo = " & GetQuote(PlotNo)).Append(",")
            sSQL.Append(" FinalPlotNo = " & GetQuote(FinalPlotNo)).Append(",")
            sSQL.Append(" HissaNo = " & GetQuote(HissaNo)).Append(",")
            sSQL.Append(" CTSNo = " & GetQuote(CTSNo)).Append(",")
            sSQL.Append(" TikaNo = " & GetQuote(TikaNo)).Append(",")
            sSQL.Append(" GutNo = " & GetQuote(GutNo)).Append(",")
            sSQL.Append(" ApplicantName = " & GetQuote(ApplicantName)).Append(",")
            sSQL.Append(" ApplicantAddress = " & GetQuote(ApplicantAddress)).Append(",")
            sSQL.Append(" ArchitectType = " & GetQuote(ArchitectType)).Append(",")
            sSQL.Append(" ArchitectID = " & ArchitectID).Append(",")
            sSQL.Append(" ArchitectTypeName = " & GetQuote(ArchitectTypeName)).Append(",")
            sSQL.Append(" PlotArea = " & PlotArea).Append(",")
            sSQL.Append(" ProposalStatus = " & GetQuote(ProposalStatus)).Append(",")
            sSQL.Append(" ApprovalDate = " & GetQuote(ApprovalDate)).Append(",")
            sSQL.Append(" CaseTrack = " & GetQuote(CaseTrack)).Append(",")
            sSQL.Append(" CaseDept = " & GetQuote(CaseDept)).Append(",")
            sSQL.Append(" CaseSubType = " & GetQuote(CaseSubType)).Append(",")
            sSQL.Append(" PahFName = " & GetQuote(PahFName)).Append(",")
            sSQL.Append(" PahMName = " & GetQuote(PahMName)).Append(",")
            sSQL.Append(" PahLName = " & GetQuote(PahLName)).Append(",")
            sSQL.Append(" PahAddress = " & GetQuote(PahAddress)).Append(",")
            sSQL.Append(" PahPeth = " & GetQuote(PahPeth)).Append(",")
            sSQL.Append(" OwnerPeth = " & GetQuote(OwnerPeth)).Append(",")
            sSQL.Append(" OwnerFName = " & GetQuote(OwnerFName)).Append(",")
            sSQL.Append(" OwnerMName = " & GetQuote(OwnerMName)).Append(",")
            sSQL.Append(" OwnerLName = " & GetQuote(OwnerLName)).Append(",")
            sSQL.Append(" OwnerAddrress = " & GetQuote(OwnerAddrress)).Append(",")
            sSQL.Append(" ActionID = " & ActionID).Append(",")
            sSQL.Append(" TotalFSI = " & TotalFSI).Append(",")
            sSQL.Append(" WardID = " & WardID).Append(",")
            sSQL.Append(" ReservationID = " & ReservationID).Append(",")
            sSQL.Append(" ParentProposalID = " & ParentProposalID).Append(",")
            sSQL.Append(" AutoDCRRunKey = " & GetQuote(AutoDCRRunKey)).Append(",")
            sSQL.Append(" PropUniqueID = " & GetQuote(PropUniqueID)).Append(",")
            sSQL.Append(" ProposalOtherType = " & GetQuote(ProposalOtherType)).Append(",")
            sSQL.Append(" PinCode1 = " & GetQuote(PinCode1)).Append(",")
            sSQL.Append(" PinCode2 = " & GetQuote(PinCode2)).Append(",")
            sSQL.Append(" FolderName = " & GetQuote(FolderName)).Append(",")


            ' ApprovedById is converted to a string and quoted. Other IDs such as DEID and EEID
            ' are written unquoted, so this column receives a quoted value.
            sSQL.Append(" ApprovedById = " & GetQuote(CStr(ApprovedById))).Append(",")
            sSQL.Append(" IsThisForSelfUse = " & IsThisForSelfUse).Append(",")
            sSQL.Append(" DeveloperName = " & GetQuote(DeveloperName)).Append(",")
            sSQL.Append(" ProposalRemarks = " & GetQuote(ProposalRemarks)).Append(",")
            sSQL.Append(" FastTrackNo = " & GetQuote(FastTrackNo)).Append(",")
            ' These columns read the backing fields msOfficeNm1, msOfficeNm2, miProjectID and
            ' msProposalSubType directly rather than through properties.
            sSQL.Append(" OfficeNm1 = " & GetQuote(msOfficeNm1)).Append(",")
            sSQL.Append(" OfficeNm2 = " & GetQuote(msOfficeNm2)).Append(",")
            sSQL.Append(" ProjectID = " & miProjectID).Append(",")
            sSQL.Append(" ProposalSubType = " & GetQuote(msProposalSubType)).Append(",")
            ' The last assignment has no trailing comma because the WHERE clause follows at once.
            ' A column added after it needs a comma appended here, or the statement will not
            ' parse.
            sSQL.Append(" LicenseNo = " & GetQuote(LicenseNo))
            ' All three statements are keyed on mlProposalID, so it must identify an existing
            ' proposal. If no row matches, the UPDATE silently changes nothing, and this method
            ' does not check affected row counts.
            sSQL.Append(" WHERE ProposalID  = " & CStr(mlProposalID))

            ' The transaction begins only after the first statement has been fully built, so
            ' string assembly for the first table happens before any database work. The later two
            ' statements are built while the transaction is open.
            bTrans = BeginTrans("DataSource")
            ' The three updates run in a fixed order: the template proposal row, then AnnexureA1,
            ' then AnnexureA2. Each one is sent through UpdateData against "TCDataSource".
            UpdateData(sSQL.ToString, "TCDataSource")

            'FOR BP_Proposal_AnnexureA1 TABLE

            sSQL = New StringBuilder

            ' The second statement updates the BP_Proposal_AnnexureA1 row for the same proposal.
            ' Values are added with chained Append calls instead of string concatenation. Quoted
            ' and unquoted columns follow the same GetQuote convention as the first statement.
            sSQL.Append("UPDATE BP_Proposal_AnnexureA1 SET ")
            sSQL.Append("IsTallyCollRecord = ").Append(IsTallyCollRecord).Append(",")
            sSQL.Append("PlotActualArea = ").Append(PlotActualArea).Append(",")
            sSQL.Append("IsULCCleareanceObtain = ").Append(IsULCCleareanceObtain).Append(",")
            sSQL.Append("SectionRemarks1 = ").Append(GetQuote(SectionRemarks1)).Append(",")
            sSQL.Append("IsPlansRequiredUnReg = ").Append(IsPlansRequiredUnReg).Append(",")
            sSQL.Append("IsPlotPartOfCityTraverse = ").Append(IsPlotPartOfCityTraverse).Append(",")
            sSQL.Append("StateSanctionNo = ").Append(GetQuote(StateSanctionNo)).Append(",")
            sSQL.Append("SubDivisionLayoutDate = ").Append(GetQuote(SubDivisionLayoutDate)).Append(",")
            sSQL.Append("PlotZone = ").Append(GetQuote(PlotZone)).Append(",")
            sSQL.Append("IsBldgCategorySpecialType = ").Append(IsBldgCategorySpecialType).Append(",")
            sSQL.Append("IsNocCommThaneObtain = ").Append(IsNocCommThaneObtain).Append(",")
            sSQL.Append("IsNocCollectorObtain = ").Append(IsNocCollectorObtain).Append(",")
            sSQL.Append("IsAttachedToProposal = ").Append(IsAttachedToProposal).Append(",")
            sSQL.Append("IsWorkConnIndustry = ").Append(IsWorkConnIndustry).Append(",")
            sSQL.Append("DescMainAccessoryProc = ").Append(GetQuote(DescMainAccessoryProc)).Append(",")
            sSQL.Append("MaxNumberWorkmen = ").Append(MaxNumberWorkmen).Append(",")
            sSQL.Append("TotalHPEmpPerShift = ").Append(TotalHPEmpPerShift).Append(",")
            sSQL.Append("ProposalIndusClassification = ").Append(GetQuote(ProposalIndusClassification)).Append(",")
            sSQL.Append("ReferenceByLaw = ").Append(GetQuote(ReferenceByLaw)).Append(",")
            sSQL.Append("IsProposalForRelocation = ").Append(IsProposalForRelocation).Append(",")
            sSQL.Append("IndustryName = ").Append(GetQuote(IndustryName)).Append(",")
            sSQL.Append("IndustryAddress = ").Append(GetQuote(IndustryAddress)).Append(",")
            sSQL.Append("IsPropForEstablishmentNewInd = ").Append(IsPropForEstablishmentNewInd).Append(",")
            sSQL.Append("IsPropForExpansionExistInd = ").Append(IsPropForExpansionExistInd).Append(",")
            sSQL.Append("IsNocFrmDirectorOfIndEnc = ").Append(IsNocFrmDirectorOfIndEnc).Append(",")
            sSQL.Append("IsAwayResCommZone = ").Append(IsAwayResCommZone).Append(",")
            sSQL.Append("IsPropForServOrIndZone = ").Append(IsPropForServOrIndZone).Append(",")
            sSQL.Append("IsPlotResForServIndustry = ").Append(IsPlotResForServIndustry).Append(",")
            sSQL.Append("IsPlotResForIndutrialZone = ").Append(IsPlotResForIndutrialZone).Append(",")
            sSQL.Append("NatureQuantumOfIndWaste = ").Append(GetQuote(NatureQuantumOfIndWaste)).Append(",")
            sSQL.Append("ProposalAverage = ").Append(GetQuote(ProposalAverage)).Append(",")
            sSQL.Append("ProposalPescribedWidth = ").Append(ProposalPescribedWidth).Append(",")
            sSQL.Append("ProposalBldgHeight = ").Append(ProposalBldgHeight).Append(",")
            sSQL.Append("AboveCenterOfStreet = ").Append(GetQuote(AboveCenterOfStreet)).Append(",")
            sSQL.Append("NoOfExitingTenemnets = ").Append(NoOfExitingTenemnets).Append(",")
            sSQL.Append("NoOfTenementsProposed = ").Append(NoOfTenementsProposed).Append(",")
            sSQL.Append("SectionRemarks2 = ").Append(GetQuote(SectionRemarks2)).Append(",")
            ' From here the column names carry a leading space. This is harmless in SQL, because
            ' each previous Append ends with a comma.
            sSQL.Append(" IsAbuttingTwoStreet = ").Append(IsAbuttingTwoStreet).Append(",")
            sSQL.Append(" FstStreetPescribedWidth = ").Append(FstStreetPescribedWidth).Append(",")
            sSQL.Append(" FstStreetExitingWidth = ").Append(FstStreetExitingWidth).Append(",")
            sSQL.Append(" HowManyTrees = ").Append(HowManyTrees).Append(",")
            sSQL.Append(" NoOfTreesAffected = ").Append(NoOfTreesAffected).Append(",")
            sSQL.Append(" PreviousSanctionNo = ").Append(GetQuote(PreviousSanctionNo)).Append(",")
            sSQL.Append(" PlotLat = ").Append(PlotLat).Append(",")
            sSQL.Append(" PlotLong = ").Append(PlotLong).Append(",")
            sSQL.Append(" DCRVersion = ").Append(GetQuote(DCRVersion)).Append(",")
            ' PreviousSanctionDate is the final assignment of this statement and so has no
            ' trailing comma before the WHERE clause.
            sSQL.Append(" PreviousSanctionDate = ").Append(GetQuote(PreviousSanctionDate))
            sSQL.Append(" WHERE ProposalID  = " & CStr(mlProposalID))

            ' A fresh StringBuilder replaces the old one before the next statement, so the text of
            ' the previous UPDATE is never carried into the next.
            UpdateData(sSQL.ToString, "TCDataSource")


            'FOR BP_Proposal_AnnexureA2 TABLE
            sSQL = New StringBuilder
            ' The third statement covers BP_Proposal_AnnexureA2. The pattern is the same: quoted
            ' text fields, bare numeric and flag fields, and the same ProposalID filter.
            sSQL.Append("UPDATE BP_Proposal_AnnexureA2 SET ")
            sSQL.Append("ProposalPlintArea =  ").Append(ProposalPlintArea).Append(",")
            sSQL.Append("ProposalFloorArea =  ").Append(ProposalFloorArea).Append(",")
            sSQL.Append("IsDevRightsProposed =  ").Append(IsDevRightsProposed).Append(",")
            sSQL.Append("StateDevRights =  ").Append(GetQuote(StateDevRights)).Append(",")
            sSQL.Append("TotalNoOfTenements =  ").Append(TotalNoOfTenements).Append(",")
            sSQL.Append("SectionRemarks3 =  ").Append(GetQuote(SectionRemarks3)).Append(",")
            sSQL.Append("DistanceFrmCenterLine =  ").Append(DistanceFrmCenterLine).Append(",")
            sSQL.Append("IsComplyProviAppendixN =  ").Append(IsComplyProviAppendixN).Append(",")
            sSQL.Append("IsTwoOrMoreWings =  ").Append(IsTwoOrMoreWings).Append(",")
            sSQL.Append("IsOpenSpaceSeperateForWing =  ").Append(IsOpenSpaceSeperateForWing).Append(",")
            sSQL.Append("DimentionOfInnerChowk =  ").Append(DimentionOfInnerChowk).Append(",")
            sSQL.Append("DimentionOfOuterChowk =  ").Append(DimentionOfOuterChowk).Append(",")
            sSQL.Append("IsDependForLightVentilation =  ").Append(IsDependForLightVentilation).Append(",")
            sSQL.Append("IsDimentionRequiredForWing =  ").Append(IsDimentionRequiredForWing).Append(",")
            sSQL.Append("IsBldgHeightGreater16Mtr =  ").Append(IsBldgHeightGreater16Mtr).Append(",")
            sSQL.Append("IsProvisionOfLifts =  ").Append(IsProvisionOfLifts).Append(",")
            sSQL.Append("TypeOfLift =  ").Append(GetQuote(TypeOfLift)).Append(",")
            sSQL.Append("LiftsPassengerCapacity =  ").Append(LiftsPassengerCapacity).Append(",")
            sSQL.Append("NoOfLifts =  ").Append(NoOfLifts).Append(",")
            sSQL.Append("TypeOfDoors =  ").Append(GetQuote(TypeOfDoors)).Append(",")
            sSQL.Append("DetailsOfFireLift =  ").Append(GetQuote(DetailsOfFireLift)).Append(",")
            sSQL.Append("IsBldgPruviewRegulation15 =  ").Append(IsBldgPruviewRegulation15).Append(",")
            sSQL.Append("IsFireProtectConformAppendixO =  ").Append(IsFireProtectConformAppendixO).Append(",")
            sSQL.Append("SectionRemarks4 =  ").Append(GetQuote(SectionRemarks4)).Append(",")
            sSQL.Append("IsServePassageToBldg =  ").Append(IsServePassageToBldg).Append(",")
            sSQL.Append("WidthOfMeansOfAccess =  ").Append(WidthOfMeansOfAccess).Append(",")
            sSQL.Append("NoAccessRightOfWay =  ").Append(GetQuote(NoAccessRightOfWay)).Append(",")
            sSQL.Append("AttachNecessaryPlansDoc =  ").Append(AttachNecessaryPlansDoc).Append(",")
            sSQL.Append("ProposalClearHeight =  ").Append(ProposalClearHeight).Append(",")
            sSQL.Append("IsPavedDrainedKeptFree =  ").Append(IsPavedDrainedKeptFree).Append(",")
            sSQL.Append("ProposalHeights =  ").Append(ProposalHeights).Append(",")
            sSQL.Append("IsCalculatedFSI =  ").Append(IsCalculatedFSI).Append(",")
            sSQL.Append("ProposedHeightCompoundWall =  ").Append(ProposedHeightCompoundWall).Append(",")
            sSQL.Append("IsAtJunction =  ").Append(IsAtJunction).Append(",")
            sSQL.Append("IsInComplianceReg133 =  ").Append(IsInComplianceReg133).Append(",")
            sSQL.Append("IsPropUnderRegulation75 =  ").Append(IsPropUnderRegulation75).Append(",")
            sSQL.Append("IsComplyWithRequirement75 =  ").Append(IsComplyWithRequirement75).Append(",")
            sSQL.Append("IsInAirPortZone =  ").Append(IsInAirPortZone).Append(",")
            sSQL.Append("IsNocForHeight =  ").Append(IsNocForHeight).Append(",")
            sSQL.Append("CommomConvAntenaForTV =  ").Append(GetQuote(CommomConvAntenaForTV)).Append(",")
            sSQL.Append("DetailsNotComplyDCRulesReason =  ").Append(GetQuote(DetailsNotComplyDCRulesReason)).Append(",")
            sSQL.Append("IsPlinthLvlIsAboveSurrGrndLvl =  ").Append(IsPlinthLvlIsAboveSurrGrndLvl).Append(",")
            sSQL.Append("IsAnyFillingReq =  ").Append(IsAnyFillingReq).Append(",")
            sSQL.Append("LevelOfFillings =  ").Append(LevelOfFillings).Append(",")
            sSQL.Append("LevelAboveSurrndRoad =  ").Append(GetQuote(LevelAboveSurrndRoad)).Append(",")
            sSQL.Append("HeightOfPlinthAboveSurrnd =  ").Append(HeightOfPlinthAboveSurrnd).Append(",")
            sSQL.Append("MaterialForConstructionRoofs =  ").Append(GetQuote(MaterialForConstructionRoofs)).Append(",")
            sSQL.Append("MaterialForConstructionFloors =  ").Append(GetQuote(MaterialForConstructionFloors)).Append(",")
            sSQL.Append("MaterialForConstructionWalls =  ").Append(GetQuote(MaterialForConstructionWalls)).Append(",")
            sSQL.Append("MaterialForConstructionColumn =  ").Append(GetQuote(MaterialForConstructionColumn)).Append(",")
            sSQL.Append("MaterialForConstructionBeams =  ").Append(GetQuote(MaterialForConstructionBeams)).Append(",")
            sSQL.Append("MaterialForConstructAnyOther =  ").Append(GetQuote(MaterialForConstructAnyOther)).Append(",")
            sSQL.Append("NoOfWaterClosetExisting =  ").Append(NoOfWaterClosetExisting).Append(",")
            sSQL.Append("NoOfBathsExisting =  ").Append(NoOfBathsExisting).Append(",")
            sSQL.Append("NoOfUrinalsExisting =  ").Append(NoOfUrinalsExisting).Append(",")
            sSQL.Append("NoOfKitchenExisting =  ").Append(NoOfKitchenExisting).Append(",")
            sSQL.Append("SourceOfWaterForConst =  ").Append(GetQuote(SourceOfWaterForConst)).Append(",")
            sSQL.Append("DistanceFromSewer =  ").Append(DistanceFromSewer).Append(",")
            sSQL.Append("LandForStackingMaterial =  ").Append(LandForStackingMaterial).Append(",")
            sSQL.Append("SectionRemarks5 =  ").Append(GetQuote(SectionRemarks5)).Append(",")
            sSQL.Append("CheckList1 =  ").Append(CheckList1).Append(",")
            sSQL.Append("CheckList2 =  ").Append(CheckList2).Append(",")
            sSQL.Append("DocumentPageNo =  ").Append(GetQuote(DocumentPageNo)).Append(",")
            sSQL.Append("ManualObjection1 =  ").Append(ManualObjection1).Append(",")
            sSQL.Append("ManualObjection2 =  ").Append(ManualObjection2).Append(",")
            sSQL.Append("DepthOfInnerChowk =  ").Append(DepthOfInnerChowk).Append(",")
            sSQL.Append("DepthOfOuterChowk =  ").Append(DepthOfOuterChowk).Append(",")
            sSQL.Append("BasementArea =  ").Append(BasementArea).Append(",")
            sSQL.Append("PreWardID =  ").Append(PreWardID).Append(",")
            sSQL.Append("PreZoneID =  ").Append(PreZoneID).Append(",")
            ' PreColonyID is the last assignment and has no comma, so the WHERE clause that
            ' follows can attach directly.
            sSQL.Append("PreColonyID =  ").Append(PreColonyID)
            sSQL.Append(" WHERE ProposalID  = " & CStr(mlProposalID))

            UpdateData(sSQL.ToString, "TCDataSource")

            ' Commit is reached only when all three UpdateData calls have returned without
            ' throwing. Any exception skips this line and goes to RollBackTrans with the same
            ' bTrans value.
            CommitTrans(bTrans, "DataSource")
        Catch ex As Exception
            'CATCH ANY ERROR AND RETURN WITH ERROR FROM FUNCTION
            RollBackTrans(bTrans, "DataSource")
            ' The error is logged with today's date and the method name. The bare Throw then
            ' rethrows the original exception, so the caller still sees the failure and its stack
            ' trace.
            Call ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "CALRERAProposalAppendixA", "updateProposalAnnexureA", ex.Message)
            Throw
        Finally
            ' The builder reference is released whether or not the updates succeeded.
            sSQL = Nothing
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Returns the next serial number for a category. It reads and increments the CurrentIncount
    ''' counter in Proposal_Config for the current period, and creates the counter row when none
    ''' exists. The result has the form prefix, zero-padded counter, "/" and the two-digit year of
    ''' the period start.
    ''' </summary>
    Public Function getTransferUtilizationSerialNo(ByVal piCategoryID As Long, _
                                                   Optional ByVal psPrefix As String = "", Optional ByVal plDepartmentID As Long = -1) As String
        Dim sTransferUtilizationsSerialNo As String
        Dim lResult As Long
        Dim sSQL As String
        ' The base query selects the counter, stored prefix and period bounds for the requested
        ' Type. The filters appended below narrow it to the active period, the department and
        ' location 0.
        sSQL = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config WHERE Type =  " & piCategoryID
        Dim dtblTemp As DataTable
        Dim dtFromDate As Date
        Dim dtToDate As Date
        Dim sSerialNo As String, sPrefix As String

        ' The data source type chooses the date syntax. Oracle uses sysdate; any other source
        ' converts today's date, formatted as MM/dd/yyyy, with convert(datetime, ...).
        Dim msDataSourceType As String = UCase(GetDataSourceType())
        'The given date should be between the fiscal year.
        If msDataSourceType = "ORACLE" Then
            sSQL &= " AND (sysdate) between FromDate and ToDate "
        Else
            sSQL &= " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
        End If

        ' The default of -1 means "no department". In that case the DeptID filter is left out and
        ' any department's row for this Type may match.
        If plDepartmentID <> -1 Then
            sSQL &= " AND DeptID = " & plDepartmentID
        End If
        ' Only rows with LocId 0 are considered. The insert and update below also use LocId 0, so
        ' all three statements address the same row.
        sSQL &= " AND LocId = 0"
        ' GetData runs before the Try block. An exception thrown here reaches the caller directly
        ' and is not logged by this method's Catch.
        dtblTemp = GetData(sSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
        ' This computes a default April-to-March period, used when a new row is inserted. In
        ' February the month is below 4, so the period starts on April 1 of the previous year and
        ' ends on March 31 of the current year. In May the period starts on April 1 of the current
        ' year and ends on March 31 of the next year.
        dtFromDate = "04/01/" & Year(Now()) - IIf(Month(Now()) < 4, 1, 0)
        dtToDate = "03/31/" & Year(Now()) + 1 - IIf(Month(Now()) < 4, 1, 0)

        Try
            ' When no counter row matches, numbering starts at 1 and a new Proposal_Config row is
            ' inserted for the computed period.
            If dtblTemp.Rows.Count = 0 Then
                lResult = 1
                ' The new row stores a single space as Prefix. It stores plDepartmentID as DeptID
                ' even when that value is -1. In this branch sPrefix stays unassigned unless the
                ' caller supplied psPrefix.
                sSQL = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES( ' ', " & lResult & ",0," & piCategoryID & "," & GetQuote(dtFromDate, False) & "," & GetQuote(dtToDate, False) & "," & plDepartmentID & ")"
                AddData(sSQL, "Proposal_Config", "TCDataSource", Nothing)
            Else
                ' Column 0 is CurrentIncount, and the next serial is that value plus one.
                lResult = CLng(dtblTemp.Rows(0)(0) + 1)
                ' The stored prefix from column 1 is used only when the caller passed an empty or
                ' blank psPrefix.
                If Len(psPrefix.Trim) = 0 Then
                    sPrefix = dtblTemp.Rows(0)(1)
                End If
                ' The stored period bounds replace the computed defaults. The year suffix
                ' therefore always comes from the row's FromDate when a row exists.
                dtFromDate = dtblTemp.Rows(0)(2)
                dtToDate = dtblTemp.Rows(0)(3)
                ' The UPDATE repeats the same Type, LocId, department and date filters as the
                ' SELECT, so it writes the new count back to the row that was just read.
                sSQL = "UPDATE Proposal_Config SET CurrentIncount = " & lResult & " WHERE LocId = 0 AND Type = " & piCategoryID
                If plDepartmentID <> -1 Then sSQL &= " AND DeptID = " & plDepartmentID
                Dim msDataSourceType1 As String = UCase(GetDataSourceType())
                'The given date should be between the fiscal year.
                If msDataSourceType1 = "ORACLE" Then
                    sSQL &= " AND (sysdate) between FromDate and ToDate "
                Else
                    sSQL &= " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End If
                UpdateData(sSQL, "TCDataSource", Nothing)
            End If
            ' Counters of up to four digits are zero-padded by adding 10000 and keeping the right
            ' four characters. For example, 42 becomes 10042 and then "0042". Counters of five or
            ' more digits are used unchanged.
            If Trim(Len(CStr(lResult))) <= 4 Then
                lResult = 10000 + lResult
                sSerialNo = Right(lResult, 4)
            Else
                sSerialNo = lResult
            End If
            ' A caller-supplied prefix is trimmed and followed by "/". A prefix read from the
            ' table is used as stored, without an added slash.
            If Trim(psPrefix) <> "" Then
                sPrefix = Trim(psPrefix) & "/"
            End If

            ' For example, psPrefix "TR" with a stored counter of 41 produces "TR/0042/" followed
            ' by the last two digits of FromDate's year.
            sTransferUtilizationsSerialNo = sPrefix & sSerialNo & "/" & Right(Year(dtFromDate), 2)
        Catch ex As Exception
            ' Errors inside the Try block are logged and not rethrown. The method then returns
            ' sTransferUtilizationsSerialNo as it stood, which is Nothing if the failure happened
            ' before it was assigned.
            Call ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getTransferUtilizationSerialNo", ex.Message)
        Finally
            dtblTemp = Nothing
        End Try
        Return sTransferUtilizationsSerialNo
    End Function

End Class
