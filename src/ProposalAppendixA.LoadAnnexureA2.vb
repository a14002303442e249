' Fills a ProposalAppendixA instance from a database row and builds WHERE-clause fragments that
' select proposal records by one of several keys. Ini_LORRETORProposal_A2 copies each named column
' of a DataRow into the property of the same name, one column after another.
' GetProposalSQLCondition turns a numeric flag and an array of values into one column comparison.
' It converts ID values to whole numbers and doubles the single quotes in text keys before
' wrapping them in quotes.
Imports System.Data.OleDb
Imports seDataAccess.CommonLib
Partial Public Class ProposalAppendixA

    ''' <summary>
    ''' Copies the row's columns into properties in the order listed. The row must contain every
    ''' column named here, because DataRow's string indexer throws ArgumentException for a missing
    ''' column. If an assignment fails partway through, the properties assigned before it have
    ''' already changed, so the object can hold a mix of new and earlier values.
    ''' </summary>
    Friend Sub Ini_LORRETORProposal_A2(ByVal pyDataRow As System.Data.DataRow)
        Me.ProposalID = pyDataRow("ProposalID")
        Me.ProposalPlintArea = pyDataRow("ProposalPlintArea")
        Me.ProposalFloorArea = pyDataRow("ProposalFloorArea")
        Me.IsDevRightsProposed = pyDataRow("IsDevRightsProposed")
        Me.StateDevRights = pyDataRow("StateDevRights")
        Me.TotalNoOfTenements = pyDataRow("TotalNoOfTenements")
        Me.SectionRemarks3 = pyDataRow("SectionRemarks3")
        Me.DistanceFrmCenterLine = pyDataRow("DistanceFrmCenterLine")
        Me.IsComplyProviAppendixN = pyDataRow("IsComplyProviAppendixN")
        Me.IsTwoOrMoreWings = pyDataRow("IsTwoOrMoreWings")
        Me.IsOpenSpaceSeperateForWing = pyDataRow("IsOpenSpaceSeperateForWing")
        Me.DimentionOfInnerChowk = pyDataRow("DimentionOfInnerChowk")
        Me.DimentionOfOuterChowk = pyDataRow("DimentionOfOuterChowk")
        Me.IsDependForLightVentilation = pyDataRow("IsDependForLightVentilation")
        Me.IsDimentionRequiredForWing = pyDataRow("IsDimentionRequiredForWing")
        Me.IsBldgHeightGreater16Mtr = pyDataRow("IsBldgHeightGreater16Mtr")
        Me.IsProvisionOfLifts = pyDataRow("IsProvisionOfLifts")
        Me.TypeOfLift = pyDataRow("TypeOfLift")
        Me.LiftsPassengerCapacity = pyDataRow("LiftsPassengerCapacity")
        Me.NoOfLifts = pyDataRow("NoOfLifts")
        Me.TypeOfDoors = pyDataRow("TypeOfDoors")
        Me.DetailsOfFireLift = pyDataRow("DetailsOfFireLift")
        Me.IsBldgPruviewRegulation15 = pyDataRow("IsBldgPruviewRegulation15")
        Me.IsFireProtectConformAppendixO = pyDataRow("IsFireProtectConformAppendixO")
        Me.SectionRemarks4 = pyDataRow("SectionRemarks4")
        Me.IsServePassageToBldg = pyDataRow("IsServePassageToBldg")
        Me.WidthOfMeansOfAccess = pyDataRow("WidthOfMeansOfAccess")
        Me.NoAccessRightOfWay = pyDataRow("NoAccessRightOfWay")
        Me.AttachNecessaryPlansDoc = pyDataRow("AttachNecessaryPlansDoc")
        Me.ProposalClearHeight = pyDataRow("ProposalClearHeight")
        Me.IsPavedDrainedKeptFree = pyDataRow("IsPavedDrainedKeptFree")
        Me.ProposalHeights = pyDataRow("ProposalHeights")
        Me.IsCalculatedFSI = pyDataRow("IsCalculatedFSI")
        Me.ProposedHeightCompoundWall = pyDataRow("ProposedHeightCompoundWall")
        Me.IsAtJunction = pyDataRow("IsAtJunction")
        Me.IsInComplianceReg133 = pyDataRow("IsInComplianceReg133")
        Me.IsPropUnderRegulation75 = pyDataRow("IsPropUnderRegulation75")
        Me.IsComplyWithRequirement75 = pyDataRow("IsComplyWithRequirement75")
        Me.IsInAirPortZone = pyDataRow("IsInAirPortZone")
        Me.IsNocForHeight = pyDataRow("IsNocForHeight")
        Me.CommomConvAntenaForTV = pyDataRow("CommomConvAntenaForTV")
        Me.DetailsNotComplyDCRulesReason = pyDataRow("DetailsNotComplyDCRulesReason")
        Me.IsPlinthLvlIsAboveSurrGrndLvl = pyDataRow("IsPlinthLvlIsAboveSurrGrndLvl")
        Me.IsAnyFillingReq = pyDataRow("IsAnyFillingReq")
        Me.LevelOfFillings = pyDataRow("LevelOfFillings")
        Me.LevelAboveSurrndRoad = pyDataRow("LevelAboveSurrndRoad")
        Me.HeightOfPlinthAboveSurrnd = pyDataRow("HeightOfPlinthAboveSurrnd")
        Me.MaterialForConstructionRoofs = pyDataRow("MaterialForConstructionRoofs")
        Me.MaterialForConstructionFloors = pyDataRow("MaterialForConstructionFloors")
        Me.MaterialForConstructionWalls = pyDataRow("MaterialForConstructionWalls")
        Me.MaterialForConstructionColumn = pyDataRow("MaterialForConstructionColumn")
        Me.MaterialForConstructionBeams = pyDataRow("MaterialForConstructionBeams")
        Me.MaterialForConstructAnyOther = pyDataRow("MaterialForConstructAnyOther")
        Me.NoOfWaterClosetExisting = pyDataRow("NoOfWaterClosetExisting")
        Me.NoOfBathsExisting = pyDataRow("NoOfBathsExisting")
        Me.NoOfUrinalsExisting = pyDataRow("NoOfUrinalsExisting")
        Me.NoOfKitchenExisting = pyDataRow("NoOfKitchenExisting")
        Me.SourceOfWaterForConst = pyDataRow("SourceOfWaterForConst")
        Me.DistanceFromSewer = pyDataRow("DistanceFromSewer")
        Me.LandForStackingMaterial = pyDataRow("LandForStackingMaterial")
        Me.SectionRemarks5 = pyDataRow("SectionRemarks5")
        Me.CheckList1 = pyDataRow("CheckList1")
        Me.CheckList2 = pyDataRow("CheckList2")
        Me.DocumentPageNo = pyDataRow("DocumentPageNo")
        Me.ManualObjection1 = pyDataRow("ManualObjection1")
        Me.ManualObjection2 = pyDataRow("ManualObjection2")
        Me.DepthOfInnerChowk = pyDataRow("DepthOfInnerChowk")
        Me.DepthOfOuterChowk = pyDataRow("DepthOfOuterChowk")
        Me.BasementArea = pyDataRow("BasementArea")
        ' The ward, zone and colony IDs are read last, so they are set only when every earlier
        ' column was present and could be assigned.
        Me.PreWardID = pyDataRow("PreWardID")
        Me.PreZoneID = pyDataRow("PreZoneID")
        Me.PreColonyID = pyDataRow("PreColonyID")

    End Sub

    ''' <summary>
    ''' Maps plFlag values 1 to 9 onto a single comparison. pvFlagValue is indexed late-bound, so it
    ''' must be an indexable object such as an array. Element 0 is always read, and element 1 is
    ''' read only for flag 8. Any other flag matches no Case, and the function returns Nothing.
    ''' </summary>
    Private Function GetProposalSQLCondition(ByVal plFlag As Integer, ByVal pvFlagValue As Object) As String
        Dim lsReturnValue As String

        Select Case plFlag
            Case 1
                ' CLng rounds non-integral values to the nearest whole number, with ties going to
                ' the even number, so 41.5 gives ProposalID = 42 and 42.5 also gives 42. Text that
                ' is not numeric throws an InvalidCastException.
                lsReturnValue = "ProposalID = " & CStr(CLng(pvFlagValue(0)))
            Case 2
                lsReturnValue = "DocID = " & CStr(CLng(pvFlagValue(0)))
            Case 3
                lsReturnValue = "ActionID = " & CStr(CLng(pvFlagValue(0)))
            Case 4
                ' Doubling each single quote keeps the value inside the SQL string literal, so
                ' AB'7 becomes BCPNo =  'AB''7' followed by a trailing space. Flags 5 to 7 follow
                ' the same pattern for their own columns.
                lsReturnValue = "BCPNo =  '" & Replace(CStr(pvFlagValue(0)), "'", "''") & "' "
            Case 5
                lsReturnValue = "TempNo =  '" & Replace(CStr(pvFlagValue(0)), "'", "''") & "' "
            Case 6
                lsReturnValue = "AutoDCRRunKey =  '" & Replace(CStr(pvFlagValue(0)), "'", "''") & "' "
            Case 7
                lsReturnValue = "FastTrackNo =  '" & Replace(CStr(pvFlagValue(0)), "'", "''") & "' "
            Case 8
                ' Matches both the BCP number and the year part of InwardDate. pvFlagValue(1)
                ' supplies the year, and it is quoted like text, so the database compares the
                ' numeric YEAR result against a string.
                lsReturnValue = "BCPNo =  '" & Replace(CStr(pvFlagValue(0)), "'", "''") & "' And YEAR(InwardDate)='" & Replace(CStr(pvFlagValue(1)), "'", "''") & "'"
            Case 9
                ' ProjectID uses the same whole-number conversion and rounding as flags 1 to 3.
                lsReturnValue = "ProjectID = " & CStr(CLng(pvFlagValue(0)))
        End Select
        Return lsReturnValue
    End Function

End Class
