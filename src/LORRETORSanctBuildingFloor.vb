' Holds one building or floor record of a previous sanction in memory, and moves it to and from
' the database by building SQL text and passing it to the imported data-access helpers. A caller
' fills the properties and calls CreateSanctionBuildingDetails, which keeps the new key in UnitID.
' GetSanctionBuildingDetails loads one row back into the same fields through
' Ini_SanctionBuildingDetails. UpdateSanctionBuildingDetails writes the fields back keyed on
' UnitID, so UnitID must be set before an update. The remaining methods take their keys as
' arguments and return DataSets or single values without touching the fields. Failures are passed
' to ErrorLog; the insert then returns -1, the update rethrows, and the others return their type's
' default.
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>
''' One row of ELLANO_SANCTIONBUILDINGFLR per building or floor. Floors point to their building
''' through ParentID, and rows join ELLANO_PrevSanctionData on PrevSanctionID to reach ProposalId.
''' Every call uses the "TCDataSource" connection.
''' </summary>
Public Class LORRETORSanctBuildingFloor
    ''' <summary>
    ''' Kind of row. Building is 1 and the rest count on from it, so Floor is 2, None is 3 and All
    ''' is 4. None makes GetSanctionBuildingDetailsAll skip its type filter, and All makes
    ''' DeleteSanctionBuildingFloor delete by sanction. GetSlabArea tests UnitType=1 directly, so
    ''' renumbering Building would change which rows it sums.
    ''' </summary>
    Public Enum enUnitType
        Building = 1
        Floor
        None
        All
    End Enum
    ''' <summary>
    ''' Picks which proposed-use column GetNoOfTenement requires to be above zero. All is -1 and
    ''' adds no condition. Resi is 1, and Comm, Indus, Office and Special follow as 2 to 5, mapping
    ''' in turn to ProposedResi, ProposedCommercial, ProposedIndustrial, ProposedProfOffice and
    ''' ProposedSpecialUse.
    ''' </summary>
    Public Enum enFSIType
        All = -1
        Resi = 1
        Comm
        Indus
        Office
        Special
    End Enum

    ''' <summary>
    ''' mlPrevSanctionID ties the row to a sanction, and a floor's mlParentID holds the UnitID of
    ''' its building.
    ''' </summary>
    Dim mlPrevSanctionID As Long
    ''' <summary>
    ''' The row's own key, filled after an insert or a load and used as the only condition of the
    ''' update.
    ''' </summary>
    Dim mlUnitID As Long
    Dim mlParentID As Long
    Dim miUnitType As enUnitType
    ''' <summary>
    ''' Both dates start at 1 January 1900, so an object whose dates were never set still writes
    ''' that date on insert and update, not the Date type's default of year 1.
    ''' </summary>
    Dim mdtCreatedOn As Date = #1/1/1900#
    Dim mdtLastModified As Date = #1/1/1900#

    Dim msUnitName As String
    Dim miNoOfPworks As Integer
    ''' <summary>
    ''' Stored as a Double; GetNoOfTenement sums this column across a proposal.
    ''' </summary>
    Dim mdTerrace As Double
    Dim mdStaircase As Double
    Dim mdLift As Double
    Dim mdPassage As Double
    Dim mdTenements As Double
    Dim mdCoverage As Double
    ''' <summary>
    ''' GetMAxBuldgHeight takes the maximum of this column across a proposal's units of one type.
    ''' </summary>
    Dim mdBuildingHeight As Double

    ''' <summary>
    ''' Proposed floor areas by use. GetNoOfTenement's enFSIType filter tests one of these five
    ''' columns for a value above zero.
    ''' </summary>
    Dim mdProposedCommercial As Double
    Dim mdProposedProfOffice As Double
    Dim mdProposedResi As Double
    Dim mdProposedIndustrial As Double
    Dim mdProposedSpecialUse As Double

    Dim mdBalconyCommercial As Double
    Dim mdBalconyResi As Double
    Dim mdBalconyIndustrial As Double
    Dim mdBalconySpecialUse As Double

    Dim mdMarginFrontSide As Double
    Dim mdMarginRearSide As Double
    Dim mdMarginSide1 As Double
    Dim mdMarginside2 As Double
    Dim mdTotalPropArea As Double
    Dim mdTotalCarpetArea As Double
    Dim mdTotalBuildUpArea As Double
    Dim mdTotalBalconyArea As Double
    Dim mdTotalTerraceArea As Double
    ''' <summary>
    ''' Written on insert and matched against plBuildingNo by GetBuildingID; the loading and update
    ''' methods leave it untouched.
    ''' </summary>
    Dim miUnitNo As Long
    Dim msBuildingUse As String
    Dim msFloorNo As String
    Dim msNameOFPWork As String
    ''' <summary>
    ''' Zero stands for no certificate. The reads turn a NULL CertificateID into 0, and
    ''' UpdateSanctionBuildingDetails turns 0 back into NULL. The insert's column list does not
    ''' include this column.
    ''' </summary>
    Dim mlCertificateID As Long
    Dim msBuildingSubUse As String
    Dim mdTotalSlab As Double
    Dim mdTotalStair As Double
    Dim mdTotalLift As Double
    Dim mdCoveredParkingArea As Double

    Dim miWcNo As Integer
    ''' <summary>
    ''' Slab areas by use. GetSlabArea totals them over Building rows only.
    ''' </summary>
    Dim mdSlabResi As Double
    Dim mdSlabCommercial As Double
    Dim mdSlabIndustrial As Double
    Dim mdSlabSpecial As Double
    Dim miProposed_Floors As Integer
    Dim miExisting_Floors As Integer
    Dim miWC_NO_Existing As Integer

    ''' <summary>
    ''' Kept per row here, but GetSanctionBuildingDetailsAll reports these two from the parent row
    ''' instead of the row itself.
    ''' </summary>
    Dim msProposedUse As String
    Dim msExistingUse As String

    ''' <summary>
    ''' Three integer ids that are saved and loaded as plain numbers; nothing in this class reads
    ''' meaning into them.
    ''' </summary>
    Dim miPlinthId As Integer
    Dim miCompletionId As Integer
    Dim miOccupancyId As Integer

    Dim mdExistingResi As Double
    Dim mdExistingCommercial As Double
    Dim mdExistingIndustrial As Double
    Dim mdExistingSpecialUse As Double

    Dim mdExistingProfOffice As Double

    Dim msBuildingUseCode As String
    Dim msBuildingSubUseCode As String
    Dim mdResiConstructArea As Double
    Dim mdNonResiConstructArea As Double

    ' Locally create properties
#Region "Properties"
    Property PrevSanctionID() As Long
        Get
            Return mlPrevSanctionID
        End Get
        Set(ByVal Value As Long)
            mlPrevSanctionID = Value
        End Set
    End Property
    ''' <summary>
    ''' CreateSanctionBuildingDetails sets this from the value AddData returns.
    ''' GetSanctionBuildingDetails sets it from the loaded row, or to 0 when nothing matches.
    ''' UpdateSanctionBuildingDetails uses it as its only WHERE condition.
    ''' </summary>
    Property UnitID() As Long
        Get
            Return mlUnitID
        End Get
        Set(ByVal Value As Long)
            mlUnitID = Value
        End Set
    End Property
    ''' <summary>
    ''' On a floor, the UnitID of its building. A load maps a NULL column to -1. An insert of a
    ''' Building leaves the column out. An update writes NULL when this is 0.
    ''' </summary>
    Property ParentID() As Long
        Get
            Return mlParentID
        End Get
        Set(ByVal Value As Long)
            mlParentID = Value
        End Set
    End Property
    ''' <summary>
    ''' Decides the shape of the insert: a Building has the ParentID column stripped from the
    ''' INSERT, and every other type writes ParentID.
    ''' </summary>
    Property UnitType() As enUnitType
        Get
            Return miUnitType
        End Get
        Set(ByVal Value As enUnitType)
            miUnitType = Value
        End Set
    End Property

    Property CreatedOn() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdtCreatedOn = Value
        End Set
    End Property
    Property LastModified() As Date
        Get
            Return mdtLastModified
        End Get
        Set(ByVal Value As Date)
            mdtLastModified = Value
        End Set
    End Property

    ''' <summary>
    ''' On a building row this name is what floors show as ParentUnitName in
    ''' GetSanctionBuildingDetailsAll and as BuildingName in GetBuildingFloorDetails.
    ''' </summary>
    Property UnitName() As String
        Get
            Return msUnitName
        End Get
        Set(ByVal Value As String)
            msUnitName = Value
        End Set
    End Property
    ''' <summary>
    ''' Matched against plPworkID by GetSanctionBuildingDetailsAll and grouped by GetDistinctPwork.
    ''' </summary>
    Public Property NoOfPworks() As Integer
        Get
            Return miNoOfPworks
        End Get
        Set(ByVal Value As Integer)
            miNoOfPworks = Value
        End Set
    End Property
    Public Property Terrace() As Double
        Get
            Return mdTerrace
        End Get
        Set(ByVal Value As Double)
            mdTerrace = Value
        End Set
    End Property
    Public Property Staircase() As Double
        Get
            Return mdStaircase
        End Get
        Set(ByVal Value As Double)
            mdStaircase = Value
        End Set
    End Property
    Public Property Lift() As Double
        Get
            Return mdLift
        End Get
        Set(ByVal Value As Double)
            mdLift = Value
        End Set
    End Property
    Public Property Passage() As Double
        Get
            Return mdPassage
        End Get
        Set(ByVal Value As Double)
            mdPassage = Value
        End Set
    End Property
    Public Property Tenements() As Double
        Get
            Return mdTenements
        End Get
        Set(ByVal Value As Double)
            mdTenements = Value
        End Set
    End Property
    Public Property Coverage() As Double
        Get
            Return mdCoverage
        End Get
        Set(ByVal Value As Double)
            mdCoverage = Value
        End Set
    End Property
    Public Property BuildingHeight() As Double
        Get
            Return mdBuildingHeight
        End Get
        Set(ByVal Value As Double)
            mdBuildingHeight = Value
        End Set
    End Property

    Public Property ProposedCommercial() As Double
        Get
            Return mdProposedCommercial
        End Get
        Set(ByVal Value As Double)
            mdProposedCommercial = Value
        End Set
    End Property
    Public Property ProposedProfOffice() As Double
        Get
            Return mdProposedProfOffice
        End Get
        Set(ByVal Value As Double)
            mdProposedProfOffice = Value
        End Set
    End Property
    Public Property ProposedResi() As Double
        Get
            Return mdProposedResi
        End Get
        Set(ByVal Value As Double)
            mdProposedResi = Value
        End Set
    End Property
    Public Property ProposedIndustrial() As Double
        Get
            Return mdProposedIndustrial
        End Get
        Set(ByVal Value As Double)
            mdProposedIndustrial = Value
        End Set
    End Property
    Public Property ProposedSpecialUse() As Double
        Get
            Return mdProposedSpecialUse
        End Get
        Set(ByVal Value As Double)
            mdProposedSpecialUse = Value
        End Set
    End Property
    Public Property BalconyCommercial() As Double
        Get
            Return mdBalconyCommercial
        End Get
        Set(ByVal Value As Double)
            mdBalconyCommercial = Value
        End Set
    End Property
    Public Property BalconyResi() As Double
        Get
            Return mdBalconyResi
        End Get
        Set(ByVal Value As Double)
            mdBalconyResi = Value
        End Set
    End Property
    Public Property BalconyIndustrial() As Double
        Get
            Return mdBalconyIndustrial
        End Get
        Set(ByVal Value As Double)
            mdBalconyIndustrial = Value
        End Set
    End Property
    Public Property BalconySpecialUse() As Double
        Get
            Return mdBalconySpecialUse
        End Get
        Set(ByVal Value As Double)
            mdBalconySpecialUse = Value
        End Set
    End Property

    Public Property MarginFrontSide() As Double
        Get
            Return mdMarginFrontSide
        End Get
        Set(ByVal Value As Double)
            mdMarginFrontSide = Value
        End Set
    End Property
    Public Property MarginRearSide() As Double
        Get
            Return mdMarginRearSide
        End Get
        Set(ByVal Value As Double)
            mdMarginRearSide = Value
        End Set
    End Property
    Public Property MarginSide1() As Double
        Get
            Return mdMarginSide1
        End Get
        Set(ByVal Value As Double)
            mdMarginSide1 = Value
        End Set
    End Property
    Public Property Marginside2() As Double
        Get
            Return mdMarginside2
        End Get
        Set(ByVal Value As Double)
            mdMarginside2 = Value
        End Set
    End Property
    Public Property TotalPropArea() As Double
        Get
            Return mdTotalPropArea
        End Get
        Set(ByVal Value As Double)
            mdTotalPropArea = Value
        End Set
    End Property
    Public Property TotalCarpetArea() As Double
        Get
            Return mdTotalCarpetArea
        End Get
        Set(ByVal Value As Double)
            mdTotalCarpetArea = Value
        End Set
    End Property
    Public Property TotalBuildUpArea() As Double
        Get
            Return mdTotalBuildUpArea
        End Get
        Set(ByVal Value As Double)
            mdTotalBuildUpArea = Value
        End Set
    End Property
    Public Property TotalBalconyArea() As Double
        Get
            Return mdTotalBalconyArea
        End Get
        Set(ByVal Value As Double)
            mdTotalBalconyArea = Value
        End Set
    End Property
    Public Property TotalTerraceArea() As Double
        Get
            Return mdTotalTerraceArea
        End Get
        Set(ByVal Value As Double)
            mdTotalTerraceArea = Value
        End Set
    End Property

    Public Property UnitNo() As Long
        Get
            Return miUnitNo
        End Get
        Set(ByVal Value As Long)
            miUnitNo = Value
        End Set
    End Property
    Public Property BuildingUse() As String
        Get
            Return msBuildingUse
        End Get
        Set(ByVal Value As String)
            msBuildingUse = Value
        End Set
    End Property
    Public Property FloorNo() As String
        Get
            Return msFloorNo
        End Get
        Set(ByVal Value As String)
            msFloorNo = Value
        End Set
    End Property
    Public Property NameOfPWork() As String
        Get
            Return msNameOFPWork
        End Get
        Set(ByVal Value As String)
            msNameOFPWork = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mlCertificateID, where 0 means none and is stored as NULL on update.
    ''' </summary>
    Public Property CertificateID() As Long
        Get
            Return mlCertificateID
        End Get
        Set(ByVal Value As Long)
            mlCertificateID = Value
        End Set
    End Property

    Public Property BuildingSubUse() As String
        Get
            Return msBuildingSubUse
        End Get
        Set(ByVal Value As String)
            msBuildingSubUse = Value
        End Set
    End Property
    Public Property TotalSlab() As Double
        Get
            Return mdTotalSlab
        End Get
        Set(ByVal Value As Double)
            mdTotalSlab = Value
        End Set
    End Property
    Public Property TotalStair() As Double
        Get
            Return mdTotalStair
        End Get
        Set(ByVal Value As Double)
            mdTotalStair = Value
        End Set
    End Property
    Public Property TotalLift() As Double
        Get
            Return mdTotalLift
        End Get
        Set(ByVal Value As Double)
            mdTotalLift = Value
        End Set
    End Property
    Public Property CoveredParkingArea() As Double
        Get
            Return mdCoveredParkingArea
        End Get
        Set(ByVal Value As Double)
            mdCoveredParkingArea = Value
        End Set
    End Property
    Public Property WcNo() As Integer
        Get
            Return miWcNo
        End Get
        Set(ByVal Value As Integer)
            miWcNo = Value
        End Set
    End Property
    Public Property SlabResi() As Double
        Get
            Return mdSlabResi
        End Get
        Set(ByVal Value As Double)
            mdSlabResi = Value
        End Set
    End Property
    Public Property SlabCommercial() As Double
        Get
            Return mdSlabCommercial
        End Get
        Set(ByVal Value As Double)
            mdSlabCommercial = Value
        End Set
    End Property
    Public Property SlabIndustrial() As Double
        Get
            Return mdSlabIndustrial
        End Get
        Set(ByVal Value As Double)
            mdSlabIndustrial = Value
        End Set
    End Property
    Public Property SlabSpecial() As Double
        Get
            Return mdSlabSpecial
        End Get
        Set(ByVal Value As Double)
            mdSlabSpecial = Value
        End Set
    End Property
    Public Property Proposed_Floors() As Integer
        Get
            Return miProposed_Floors
        End Get
        Set(ByVal Value As Integer)
            miProposed_Floors = Value
        End Set
    End Property
    Public Property WC_NO_Existing() As Integer
        Get
            Return miWC_NO_Existing
        End Get
        Set(ByVal Value As Integer)
            miWC_NO_Existing = Value
        End Set
    End Property
    Public Property Existing_Floors() As Integer
        Get
            Return miExisting_Floors
        End Get
        Set(ByVal Value As Integer)
            miExisting_Floors = Value
        End Set
    End Property
    Public Property ProposedUse() As String
        Get
            Return msProposedUse
        End Get
        Set(ByVal Value As String)
            msProposedUse = Value
        End Set
    End Property
    Public Property ExistingUse() As String
        Get
            Return msExistingUse
        End Get
        Set(ByVal Value As String)
            msExistingUse = Value
        End Set
    End Property
    Public Property PlinthId() As Integer
        Get
            Return miPlinthId
        End Get
        Set(ByVal Value As Integer)
            miPlinthId = Value
        End Set
    End Property
    Public Property CompletionId() As Integer
        Get
            Return miCompletionId
        End Get
        Set(ByVal Value As Integer)
            miCompletionId = Value
        End Set
    End Property
    Public Property OccupancyId() As Integer
        Get
            Return miOccupancyId
        End Get
        Set(ByVal Value As Integer)
            miOccupancyId = Value
        End Set
    End Property
    Public Property ExistingResi() As Double
        Get
            Return mdExistingResi
        End Get
        Set(ByVal Value As Double)
            mdExistingResi = Value
        End Set
    End Property
    Public Property ExistingCommercial() As Double
        Get
            Return mdExistingCommercial
        End Get
        Set(ByVal Value As Double)
            mdExistingCommercial = Value
        End Set
    End Property
    Public Property ExistingIndustrial() As Double
        Get
            Return mdExistingIndustrial
        End Get
        Set(ByVal Value As Double)
            mdExistingIndustrial = Value
        End Set
    End Property
    Public Property ExistingSpecialUse() As Double
        Get
            Return mdExistingSpecialUse
        End Get
        Set(ByVal Value As Double)
            mdExistingSpecialUse = Value
        End Set
    End Property
    Public Property ExistingProfOffice() As Double
        Get
            Return mdExistingProfOffice
        End Get
        Set(ByVal Value As Double)
            mdExistingProfOffice = Value
        End Set
    End Property
    Public Property BuildingUseCode() As String
        Get
            Return msBuildingUseCode
        End Get
        Set(ByVal Value As String)
            msBuildingUseCode = Value
        End Set
    End Property
    Public Property BuildingSubUseCode() As String
        Get
            Return msBuildingSubUseCode
        End Get
        Set(ByVal Value As String)
            msBuildingSubUseCode = Value
        End Set
    End Property
    Public Property ResiConstructArea() As Double
        Get
            Return mdResiConstructArea
        End Get
        Set(ByVal Value As Double)
            mdResiConstructArea = Value
        End Set
    End Property
    Public Property NonResiConstructArea() As Double
        Get
            Return mdNonResiConstructArea
        End Get
        Set(ByVal Value As Double)
            mdNonResiConstructArea = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Inserts the current field values as a new row inside a transaction on TCDataSource and
    ''' returns the new key. The key is also kept in UnitID, so a later
    ''' UpdateSanctionBuildingDetails targets the same row. Returns -1 when anything fails, after
    ''' logging and rolling back.
    ''' </summary>
    Public Function CreateSanctionBuildingDetails()
        ' Holds what BeginTrans returned. It is still False if the failure came before BeginTrans
        ' ran, and that is the value RollBackTrans then receives.
        Dim lblnTrans As Boolean
        Dim lstrInsertSanctionBuildingDetail As New StringBuilder
        ' Second builder, used only for a Building, to hold the column list with ParentID removed.
        Dim lstrInsertSanctionBuildingDetail1 As New StringBuilder
        Try
            ' Column list and the opening of the VALUES clause. The appends below must follow this
            ' exact order, so adding a column means adding its value at the same position further
            ' down.
            lstrInsertSanctionBuildingDetail.Append("Insert Into ELLANO_SANCTIONBUILDINGFLR ").Append(" (PrevSanctionID, ParentID, UnitType, CreatedOn, LastModified, ").Append(" UnitName, NoOfPworks, Terrace, Staircase, Lift, Passage,  ").Append(" Tenements, Coverage, BuildingHeight,  ").Append(" ProposedCommercial, ProposedProfOffice, ProposedResi, ProposedIndustrial, ProposedSpecialUse,  ").Append(" BalconyCommercial, BalconyResi, BalconyIndustrial, BalconySpecialUse, ").Append(" MarginFrontSide, MarginRearSide, MarginSide1, Marginside2, ").Append(" TotalPropArea, TotalCarpetArea, TotalBuildUpArea, TotalBalconyArea, UnitNo, BuildingUse, FloorNo, ").Append(" NameOfPWork, TotalTerraceArea, BuildingSubUse, TotalSlab, TotalStair, TotalLift, CoveredParkingArea, ").Append(" WcNo, SlabResi, SlabCommercial, SlabIndustrial, SlabSpecial, Proposed_Floors, Existing_Floors, WC_NO_Existing, ProposedUse, ").Append(" ExistingUse, PlinthId, CompletionId, OccupancyId, ExistingResi, ExistingCommercial, ExistingIndustrial, ExistingSpecialUse, ").Append(" ExistingProfOffice, BuildingUseCode, BuildingSubUseCode, ResiConstructArea, NonResiConstructArea ) ").Append(" Values (")
            ' Any type other than Building supplies PrevSanctionID, ParentID and UnitType as the
            ' first three values. For a Building, Replace drops the text "ParentID," from the
            ' column list, where it occurs only once, after PrevSanctionID. The values then start
            ' with PrevSanctionID and UnitType, and the ParentID column is left to the database.
            ' Example: a Building with PrevSanctionID 7 begins its values with "7, 1,".
            If miUnitType <> enUnitType.Building Then
                lstrInsertSanctionBuildingDetail.Append(mlPrevSanctionID & ", " & mlParentID & "," & miUnitType & ",")
            Else
                lstrInsertSanctionBuildingDetail1.Append(Replace(lstrInsertSanctionBuildingDetail.ToString, "ParentID,", ""))
                ' The original builder is replaced, so every later Append goes to the trimmed
                ' statement.
                lstrInsertSanctionBuildingDetail = lstrInsertSanctionBuildingDetail1
                lstrInsertSanctionBuildingDetail.Append(mlPrevSanctionID & ", " & miUnitType & ",")
            End If
            ' Dates and text go through GetQuote; numeric fields are concatenated as they are.
            lstrInsertSanctionBuildingDetail.Append(GetQuote(mdtCreatedOn) & "," & GetQuote(mdtLastModified) & ",")
            lstrInsertSanctionBuildingDetail.Append(GetQuote(msUnitName) & "," & miNoOfPworks & "," & mdTerrace & ",")
            lstrInsertSanctionBuildingDetail.Append(mdStaircase & "," & mdLift & "," & mdPassage & ",")
            lstrInsertSanctionBuildingDetail.Append(mdTenements & "," & mdCoverage & "," & mdBuildingHeight & ",")
            lstrInsertSanctionBuildingDetail.Append(mdProposedCommercial & "," & mdProposedProfOffice & "," & mdProposedResi & "," & mdProposedIndustrial & "," & mdProposedSpecialUse & ",")
            lstrInsertSanctionBuildingDetail.Append(mdBalconyCommercial & "," & mdBalconyResi & "," & mdBalconyIndustrial & "," & mdBalconySpecialUse & ",")
            lstrInsertSanctionBuildingDetail.Append(mdMarginFrontSide & "," & mdMarginRearSide & "," & mdMarginSide1 & "," & mdMarginside2 & ",")
            lstrInsertSanctionBuildingDetail.Append(mdTotalPropArea & "," & mdTotalCarpetArea & "," & mdTotalBuildUpArea & "," & mdTotalBalconyArea & ",")


            ' UnitNo is written as a bare number; NameOfPWork, TotalTerraceArea and BuildingSubUse
            ' then follow in the same order as in the column list.
            lstrInsertSanctionBuildingDetail.Append(miUnitNo & "," & GetQuote(msBuildingUse) & "," & GetQuote(msFloorNo) & "," & GetQuote(msNameOFPWork) & ",")
            lstrInsertSanctionBuildingDetail.Append(mdTotalTerraceArea & "," & GetQuote(msBuildingSubUse) & "," & mdTotalSlab & "," & mdTotalStair & ",")
            lstrInsertSanctionBuildingDetail.Append(mdTotalLift & "," & mdCoveredParkingArea & "," & miWcNo & "," & mdSlabResi & "," & mdSlabCommercial & ",")
            lstrInsertSanctionBuildingDetail.Append(mdSlabIndustrial & "," & mdSlabSpecial & "," & miProposed_Floors & "," & miExisting_Floors & "," & miWC_NO_Existing & ",")
            lstrInsertSanctionBuildingDetail.Append(GetQuote(msProposedUse) & "," & GetQuote(msExistingUse) & "," & miPlinthId & "," & miCompletionId & "," & miOccupancyId & ",")
            lstrInsertSanctionBuildingDetail.Append(mdExistingResi & "," & mdExistingCommercial & "," & mdExistingIndustrial & "," & mdExistingSpecialUse & "," & mdExistingProfOffice & ",")
            ' The last value closes the VALUES list, so it carries no trailing comma, unlike every
            ' earlier chunk.
            lstrInsertSanctionBuildingDetail.Append(GetQuote(msBuildingUseCode) & "," & GetQuote(msBuildingSubUseCode) & "," & mdResiConstructArea & "," & mdNonResiConstructArea).Append(")")

            ' The insert runs inside a transaction, so the RollBackTrans in the Catch has a
            ' transaction to undo if AddData fails.
            lblnTrans = BeginTrans("TCDataSource")
            ' AddData receives the table name with the statement, and its return value becomes
            ' this object's UnitID.
            mlUnitID = AddData(lstrInsertSanctionBuildingDetail.ToString, "ELLANO_SANCTIONBUILDINGFLR", "TCDataSource")
            CommitTrans(lblnTrans, "TCDataSource")
            Return mlUnitID
        Catch ex As Exception
            ' -1 is the failure value callers must test for; on success the function returns the
            ' key from AddData.
            CreateSanctionBuildingDetails = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "CreateSanctionBuildingDetails", ex.Message)
            RollBackTrans(lblnTrans, "TCDataSource")
            Exit Function
        Finally
            lstrInsertSanctionBuildingDetail = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds the UnitID of the row with the given UnitNo inside one sanction; the match does not
    ''' look at UnitType. On any exception the error is logged and the function falls through,
    ''' returning 0.
    ''' </summary>
    Public Function GetBuildingID(ByVal plPrevSanctionID As Long, ByVal plBuildingNo As Long) As Integer
        Dim lstrSQL As New System.Text.StringBuilder
        Try
            lstrSQL.Append(" Select UnitID From ELLANO_SANCTIONBUILDINGFLR  ")
            lstrSQL.Append(" WHERE  PrevSanctionID = ").Append(plPrevSanctionID)
            lstrSQL.Append(" AND UnitNo = ").Append(plBuildingNo)
            ' CInt converts whatever GetValue returns. A value that cannot convert, or that is
            ' outside Integer range, raises an exception that lands in the Catch and yields 0.
            Return CInt(GetValue(lstrSQL.ToString, "TCDataSource"))
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "GetBuildingID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads one row of the sanction into this object's fields. With plUnitID left at -1, every
    ''' unit of the sanction matches and only the first returned row is loaded; with a UnitID, only
    ''' that row can match. Callers learn of a miss by UnitID being 0 afterwards, since the function
    ''' itself returns Nothing either way.
    ''' </summary>
    Public Function GetSanctionBuildingDetails(ByVal plPrevSanctionID As Long, Optional ByVal plUnitID As Long = -1)
        Dim lobjDataSet As DataSet
        Dim lstrSQL As New System.Text.StringBuilder
        Try
            ' ParentID and CertificateID are wrapped in isnull so they arrive as -1 and 0 rather
            ' than DBNull. Ini_SanctionBuildingDetails reads every column selected here.
            lstrSQL.Append(" Select   ").Append(" PrevSanctionID, UnitID, isnull(ParentID,-1) as ParentID , UnitType, CreatedOn, LastModified, ").Append(" UnitName, NoOfPworks, Terrace, Staircase, Lift, Passage,  ").Append(" Tenements, Coverage, BuildingHeight,  ").Append(" ProposedCommercial, ProposedProfOffice, ProposedResi, ProposedIndustrial, ProposedSpecialUse,  ").Append(" BalconyCommercial, BalconyResi, BalconyIndustrial, BalconySpecialUse, ").Append(" MarginFrontSide, MarginRearSide, MarginSide1, Marginside2, TotalPropArea, TotalCarpetArea, TotalBuildUpArea, ").Append(" TotalBalconyArea,BuildingUse,FloorNo,NameOfPWork,isnull(CertificateID,0) as CertificateID, ").Append(" TotalTerraceArea, BuildingSubUse, TotalSlab, TotalStair, TotalLift, CoveredParkingArea, WcNo, ").Append(" SlabResi, SlabCommercial, SlabIndustrial, SlabSpecial,  Proposed_Floors, Existing_Floors, WC_NO_Existing, ").Append(" ProposedUse, ExistingUse, PlinthId, CompletionId, OccupancyId, ExistingResi, ExistingCommercial, ").Append(" ExistingIndustrial, ExistingSpecialUse, ExistingProfOffice, BuildingUseCode, BuildingSubUseCode, ResiConstructArea, NonResiConstructArea From ELLANO_SANCTIONBUILDINGFLR  ")
            lstrSQL.Append(" WHERE  PrevSanctionID = ").Append(plPrevSanctionID)
            If plUnitID <> -1 Then lstrSQL.Append(" AND UnitID = ").Append(plUnitID)
            ' Only the connection name is passed to GetData; its second and third arguments stay
            ' at their defaults, as in every query of this class.
            lobjDataSet = GetData(lstrSQL.ToString, , , "TCDataSource")
            ' When no row matches, the fields keep their previous values and only UnitID is
            ' cleared to 0, which is the signal to test. Example: loading sanction 7 with a UnitID
            ' of 99 that does not exist leaves UnitName as it was and sets UnitID to 0.
            If lobjDataSet.Tables(0).Rows.Count <> 0 Then
                Ini_SanctionBuildingDetails(lobjDataSet.Tables(0).Rows(0))
            Else
                mlUnitID = 0
                Exit Function
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "GetSanctionBuildingDetails", ex.Message)
            Exit Function
        Finally
            ' Runs after Ini_SanctionBuildingDetails has copied the values into the fields, so
            ' disposing the DataSet here leaves the loaded object usable.
            If lobjDataSet IsNot Nothing Then
                lobjDataSet.Dispose()
                lobjDataSet = Nothing
            End If
            lstrSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the Floor rows whose ParentID equals the given building's UnitID, with every column
    ''' except ResiConstructArea and NonResiConstructArea. Rows from here therefore cannot be passed
    ''' to Ini_SanctionBuildingDetails, which reads those two columns.
    ''' </summary>
    Public Function GetFloorDetailsByBuildingId(Optional ByVal plParentID As Long = -1) As DataSet
        Dim lobjDataSet As DataSet
        Dim lstrSQL As New System.Text.StringBuilder
        Try
            lstrSQL.Append(" Select   ").Append(" PrevSanctionID, UnitID, isnull(ParentID,-1) as ParentID , UnitType, CreatedOn, LastModified, ").Append(" UnitName, NoOfPworks, Terrace, Staircase, Lift, Passage,  ").Append(" Tenements, Coverage, BuildingHeight,  ").Append(" ProposedCommercial, ProposedProfOffice, ProposedResi, ProposedIndustrial, ProposedSpecialUse,  ").Append(" BalconyCommercial, BalconyResi, BalconyIndustrial, BalconySpecialUse, ").Append(" MarginFrontSide, MarginRearSide, MarginSide1, Marginside2, TotalPropArea, TotalCarpetArea, TotalBuildUpArea, ").Append(" TotalBalconyArea,BuildingUse,FloorNo,NameOfPWork,isnull(CertificateID,0) as CertificateID, ").Append(" TotalTerraceArea, BuildingSubUse, TotalSlab, TotalStair, TotalLift, CoveredParkingArea, WcNo, ").Append(" SlabResi, SlabCommercial, SlabIndustrial, SlabSpecial,  Proposed_Floors, Existing_Floors, WC_NO_Existing, ").Append(" ProposedUse, ExistingUse, PlinthId, CompletionId, OccupancyId, ExistingResi, ExistingCommercial, ").Append(" ExistingIndustrial, ExistingSpecialUse, ExistingProfOffice, BuildingUseCode, BuildingSubUseCode From ELLANO_SANCTIONBUILDINGFLR  ")
            ' With the default -1 the condition is ParentID = -1, which a NULL ParentID never
            ' satisfies. The isnull mapping to -1 in the select list does not apply to this WHERE
            ' clause.
            lstrSQL.Append(" WHERE  ParentID = ").Append(plParentID)
            ' Restricts the result to Floor rows, so a building's own row is never returned even
            ' if its ParentID matched.
            lstrSQL.Append(" AND UnitType = ").Append(enUnitType.Floor)
            lobjDataSet = GetData(lstrSQL.ToString, , , "TCDataSource")
            ' The Finally block disposes the very DataSet that is returned.
            Return lobjDataSet
        Catch ex As Exception
            ' After logging, the function returns Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "GetFloorDetailsByBuildingId", ex.Message)
            Exit Function
        Finally
            If lobjDataSet IsNot Nothing Then
                lobjDataSet.Dispose()
                lobjDataSet = Nothing
            End If
            lstrSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies one DataRow into the fields through the property setters, relying on implicit
    ''' conversion from each column. Every column read here must exist in the row. A DBNull in any
    ''' column other than the isnull-wrapped ParentID and CertificateID makes its conversion throw
    ''' InvalidCastException. The assignments run in order, so a throw part way through leaves the
    ''' object partly filled.
    ''' </summary>
    Friend Sub Ini_SanctionBuildingDetails(ByVal pyDataRow As DataRow)
        PrevSanctionID = pyDataRow("PrevSanctionID")
        UnitID = pyDataRow("UnitID")
        ParentID = pyDataRow("ParentID")
        UnitType = pyDataRow("UnitType")
        CreatedOn = pyDataRow("CreatedOn")
        LastModified = pyDataRow("LastModified")

        UnitName = pyDataRow("UnitName")
        NoOfPworks = pyDataRow("NoOfPworks")
        Terrace = pyDataRow("Terrace")
        Staircase = pyDataRow("Staircase")
        Lift = pyDataRow("Lift")
        Passage = pyDataRow("Passage")
        Tenements = pyDataRow("Tenements")
        Coverage = pyDataRow("Coverage")
        BuildingHeight = pyDataRow("BuildingHeight")

        ProposedCommercial = pyDataRow("ProposedCommercial")
        ProposedProfOffice = pyDataRow("ProposedProfOffice")
        ProposedResi = pyDataRow("ProposedResi")
        ProposedIndustrial = pyDataRow("ProposedIndustrial")
        ProposedSpecialUse = pyDataRow("ProposedSpecialUse")

        BalconyCommercial = pyDataRow("BalconyCommercial")
        BalconyResi = pyDataRow("BalconyResi")
        BalconyIndustrial = pyDataRow("BalconyIndustrial")
        BalconySpecialUse = pyDataRow("BalconySpecialUse")
        MarginFrontSide = pyDataRow("MarginFrontSide")
        MarginRearSide = pyDataRow("MarginRearSide")
        MarginSide1 = pyDataRow("MarginSide1")
        Marginside2 = pyDataRow("Marginside2")
        TotalPropArea = pyDataRow("TotalPropArea")
        TotalCarpetArea = pyDataRow("TotalCarpetArea")
        TotalBuildUpArea = pyDataRow("TotalBuildUpArea")
        TotalBalconyArea = pyDataRow("TotalBalconyArea")

        BuildingUse = pyDataRow("BuildingUse")
        FloorNo = pyDataRow("FloorNo")
        NameOfPWork = pyDataRow("NameOfPWork")
        CertificateID = pyDataRow("CertificateID")

        TotalTerraceArea = pyDataRow("TotalTerraceArea")
        BuildingSubUse = pyDataRow("BuildingSubUse")
        TotalSlab = pyDataRow("TotalSlab")
        TotalStair = pyDataRow("TotalStair")
        TotalLift = pyDataRow("TotalLift")
        CoveredParkingArea = pyDataRow("CoveredParkingArea")
        WcNo = pyDataRow("WcNo")
        SlabResi = pyDataRow("SlabResi")
        SlabCommercial = pyDataRow("SlabCommercial")
        SlabIndustrial = pyDataRow("SlabIndustrial")
        SlabSpecial = pyDataRow("SlabSpecial")
        Proposed_Floors = pyDataRow("Proposed_Floors")
        Existing_Floors = pyDataRow("Existing_Floors")
        WC_NO_Existing = pyDataRow("WC_NO_Existing")
        ProposedUse = pyDataRow("ProposedUse")
        ExistingUse = pyDataRow("ExistingUse")

        PlinthId = pyDataRow("PlinthId")
        CompletionId = pyDataRow("CompletionId")
        OccupancyId = pyDataRow("OccupancyId")

        ExistingResi = pyDataRow("ExistingResi")
        ExistingCommercial = pyDataRow("ExistingCommercial")
        ExistingIndustrial = pyDataRow("ExistingIndustrial")
        ExistingSpecialUse = pyDataRow("ExistingSpecialUse")

        ExistingProfOffice = pyDataRow("ExistingProfOffice")

        BuildingUseCode = pyDataRow("BuildingUseCode")
        BuildingSubUseCode = pyDataRow("BuildingSubUseCode")
        ResiConstructArea = pyDataRow("ResiConstructArea")
        NonResiConstructArea = pyDataRow("NonResiConstructArea")
    End Sub

    ''' <summary>
    ''' Writes the fields back to the row whose UnitID matches, in a single UPDATE without a
    ''' transaction. UnitNo and TotalPropArea are not in the SET list. UnitID must be set
    ''' beforehand, normally by an insert or a load.
    ''' </summary>
    Public Function UpdateSanctionBuildingDetails()
        Dim lstrUpdateSanctionBuildingDetail As New StringBuilder
        Try
            lstrUpdateSanctionBuildingDetail.Append(" UPDate ELLANO_SANCTIONBUILDINGFLR set  ")
            lstrUpdateSanctionBuildingDetail.Append(" PrevSanctionID = ").Append(PrevSanctionID).Append(",")
            ' A ParentID of 0 is stored as NULL; every other value is written as the number
            ' itself.
            If ParentID = 0 Then
                lstrUpdateSanctionBuildingDetail.Append(" ParentID = null").Append(",")
            Else
                lstrUpdateSanctionBuildingDetail.Append(" ParentID = ").Append(ParentID).Append(",")
            End If
            lstrUpdateSanctionBuildingDetail.Append(" UnitType = ").Append(UnitType).Append(",")
            ' Dates and text go through GetQuote, as in the insert, and numbers are appended
            ' directly.
            lstrUpdateSanctionBuildingDetail.Append(" CreatedOn = ").Append(GetQuote(CreatedOn)).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" LastModified = ").Append(GetQuote(LastModified)).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" UnitName = ").Append(GetQuote(UnitName)).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" NoOfPworks = ").Append(NoOfPworks).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" Terrace = ").Append(Terrace).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" Staircase = ").Append(Staircase).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" Lift = ").Append(Lift).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" Passage = ").Append(Passage).Append(",")

            lstrUpdateSanctionBuildingDetail.Append(" Tenements = ").Append(Tenements).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" Coverage = ").Append(Coverage).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" BuildingHeight = ").Append(BuildingHeight).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ProposedCommercial = ").Append(ProposedCommercial).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ProposedProfOffice = ").Append(ProposedProfOffice).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ProposedResi = ").Append(ProposedResi).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ProposedIndustrial = ").Append(ProposedIndustrial).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ProposedSpecialUse = ").Append(ProposedSpecialUse).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" BalconyCommercial = ").Append(BalconyCommercial).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" BalconyResi = ").Append(BalconyResi).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" BalconyIndustrial = ").Append(BalconyIndustrial).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" BalconySpecialUse = ").Append(BalconySpecialUse).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" MarginFrontSide = ").Append(MarginFrontSide).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" MarginRearSide = ").Append(MarginRearSide).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" MarginSide1 = ").Append(MarginSide1).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" Marginside2 = ").Append(Marginside2).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" BuildingUse = ").Append(GetQuote(BuildingUse)).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" FloorNo = ").Append(GetQuote(FloorNo)).Append(",")

            lstrUpdateSanctionBuildingDetail.Append(" TotalCarpetArea = ").Append(TotalCarpetArea).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" TotalBuildUpArea = ").Append(TotalBuildUpArea).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" TotalBalconyArea = ").Append(TotalBalconyArea).Append(",")

            lstrUpdateSanctionBuildingDetail.Append(" TotalTerraceArea = ").Append(TotalTerraceArea).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" BuildingSubUse = ").Append(GetQuote(msBuildingSubUse)).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" TotalSlab = ").Append(mdTotalSlab).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" TotalStair = ").Append(mdTotalStair).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" TotalLift = ").Append(mdTotalLift).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" CoveredParkingArea = ").Append(mdCoveredParkingArea).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" WcNo = ").Append(WcNo).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" SlabResi = ").Append(mdSlabResi).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" SlabCommercial = ").Append(mdSlabCommercial).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" SlabIndustrial = ").Append(mdSlabIndustrial).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" SlabSpecial = ").Append(mdSlabSpecial).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" Proposed_Floors = ").Append(miProposed_Floors).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" Existing_Floors = ").Append(miExisting_Floors).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" WC_NO_Existing = ").Append(miWC_NO_Existing).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" PlinthId = ").Append(miPlinthId).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" CompletionId = ").Append(miCompletionId).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" OccupancyId = ").Append(miOccupancyId).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ProposedUse = ").Append(GetQuote(msProposedUse)).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ExistingUse = ").Append(GetQuote(msExistingUse)).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ExistingResi = ").Append(mdExistingResi).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ExistingCommercial = ").Append(mdExistingCommercial).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ExistingIndustrial = ").Append(mdExistingIndustrial).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ExistingSpecialUse = ").Append(mdExistingSpecialUse).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ExistingProfOffice = ").Append(mdExistingProfOffice).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" BuildingUseCode = ").Append(GetQuote(BuildingUseCode)).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" BuildingSubUseCode = ").Append(GetQuote(BuildingSubUseCode)).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" ResiConstructArea = ").Append(mdResiConstructArea).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" NonResiConstructArea = ").Append(mdNonResiConstructArea).Append(",")
            lstrUpdateSanctionBuildingDetail.Append(" NameOfPWork = ").Append(GetQuote(NameOfPWork))

            ' Mirrors the read side: a nonzero id is written, and 0 becomes NULL. So a row read
            ' through isnull(CertificateID,0) and then written back keeps NULL.
            If CertificateID <> 0 Then
                lstrUpdateSanctionBuildingDetail = lstrUpdateSanctionBuildingDetail.Append(", CertificateID = ").Append(mlCertificateID)
            ElseIf CertificateID = 0 Then
                lstrUpdateSanctionBuildingDetail = lstrUpdateSanctionBuildingDetail.Append(", CertificateID = null")
            End If

            ' The WHERE clause is added last, after the CertificateID assignment, so every SET
            ' item must be appended before this point.
            lstrUpdateSanctionBuildingDetail.Append(" where UnitID = ").Append(UnitID)
            UpdateData(lstrUpdateSanctionBuildingDetail.ToString, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "UpdateSanctionBuildingDetails", ex.Message)
            ' Failures are logged and then rethrown, so callers of the update see the exception,
            ' unlike the other methods of this class.
            Throw ex
        Finally
            lstrUpdateSanctionBuildingDetail = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a filtered list of units as a DataSet, joining each row to its parent so that floors
    ''' carry the building's name. Each optional argument adds its condition only when it differs
    ''' from its default. pyUnitType defaults to Building and is skipped only for None. The
    ''' certificate pair adds a condition in every case except pbIsCertificateID True with
    ''' plCertificateID 0. Returns Nothing after logging if the query fails.
    ''' </summary>
    Public Function GetSanctionBuildingDetailsAll(Optional ByVal plPrevSanctionID As Long = -1, Optional ByVal pyUnitType As enUnitType = LORRETORSanctBuildingFloor.enUnitType.Building, Optional ByVal plUnitID As Long = -1, Optional ByVal plParentID As Long = -1, Optional ByVal SortOrder As String = "", Optional ByVal Orderby As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending, Optional ByVal pbIsCertificateID As Boolean = False, Optional ByVal plCertificateID As Long = 0, Optional ByVal plPworkID As Long = 0, Optional ByVal psParentID As String = "") As DataSet
        Try
            Dim lstrSQL As String = ""
            ' ProposedUse and ExistingUse are taken from the parent row B, not from A, and become
            ' '' when there is no parent. ParentID is not wrapped in isnull here, so a NULL parent
            ' comes back as DBNull, not -1.
            lstrSQL = "SELECT   A.PrevSanctionID as PrevSanctionID, A.UnitID as UnitID, A.ParentID as ParentID, A.UnitType as UnitType, A.CreatedOn as CreatedOn, A.LastModified as LastModified, " & vbCrLf & _
" A.UnitName as UnitName, A.NoOfPworks as NoOfPworks, A.Terrace as Terrace, A.Staircase as Staircase, A.Lift as Lift, A.Passage as Passage,  " & vbCrLf & _
" A.Tenements as Tenements, A.Coverage as Coverage, A.BuildingHeight as BuildingHeight,  " & vbCrLf & _
" A.ProposedCommercial as ProposedCommercial, A.ProposedProfOffice as ProposedProfOffice, A.ProposedResi as ProposedResi, A.ProposedIndustrial as ProposedIndustrial, A.ProposedSpecialUse as ProposedSpecialUse,  " & vbCrLf & _
" A.BalconyCommercial as BalconyCommercial, A.BalconyResi as BalconyResi, A.BalconyIndustrial as BalconyIndustrial, A.BalconySpecialUse as BalconySpecialUse, " & vbCrLf & _
" A.MarginFrontSide as MarginFrontSide, A.MarginRearSide as MarginRearSide, A.MarginSide1 as MarginSide1, A.Marginside2 as Marginside2, A.TotalPropArea as TotalPropArea, A.TotalCarpetArea as TotalCarpetArea, " & vbCrLf & _
" A.TotalBuildUpArea as TotalBuildUpArea, A.TotalBalconyArea as TotalBalconyArea, A.BuildingUse as BuildingUse, A.FloorNo as FloorNo, A.NameOfPWork as NameOfPWork, isnull(A.CertificateID,0) as CertificateID, " & vbCrLf & _
" B.UnitName as ParentUnitName,A.TotalTerraceArea as TotalTerraceArea, A.BuildingSubUse, A.TotalSlab, A.TotalStair, " & vbCrLf & _
" A.TotalLift, A.CoveredParkingArea, A.WcNo, A.SlabResi, A.SlabCommercial, A.SlabIndustrial, A.SlabSpecial, " & vbCrLf & _
" A.Proposed_Floors , A.Existing_Floors , A.WC_NO_Existing, Isnull(B.ProposedUse,'') as ProposedUse, Isnull(B.ExistingUse,'') as ExistingUse,  " & vbCrLf & _
" A.PlinthId, A.CompletionId, A.OccupancyId, A.ExistingResi, A.ExistingCommercial, A.ExistingIndustrial, A.ExistingSpecialUse , " & vbCrLf & _
" A.ExistingProfOffice, A.BuildingUseCode, A.BuildingSubUseCode, A.ResiConstructArea, A.NonResiConstructArea " & _
" FROM ELLANO_SANCTIONBUILDINGFLR A "
            ' The LEFT OUTER JOIN keeps rows that have no parent, such as buildings, with the B
            ' columns NULL.
            lstrSQL = lstrSQL & " LEFT OUTER JOIN ELLANO_SANCTIONBUILDINGFLR B ON B.UnitID = A.ParentID"
            ' 1=1 lets every following condition start with AND, whichever filters apply.
            lstrSQL = lstrSQL & " WHERE  1=1 "
            If plPrevSanctionID <> -1 Then lstrSQL += " AND A.PrevSanctionID = " & plPrevSanctionID
            If plUnitID <> -1 Then lstrSQL += " AND A.UnitID = " & plUnitID
            ' Building is the default, so callers who want every type must pass None explicitly.
            If pyUnitType <> enUnitType.None Then lstrSQL += " AND A.UnitType = " & pyUnitType
            ' A single plParentID takes priority; psParentID is read only when plParentID is -1.
            ' The list is split on commas, and only parts that parse as Long are kept, rebuilt
            ' from the parsed numbers. Example: " 12, x, 15 " becomes IN (12,15). A list with no
            ' valid number, such as "x", adds 1=0, so the query returns no rows.
            If plParentID <> -1 Then
                lstrSQL += " AND A.ParentID = " & plParentID
            ElseIf Trim(psParentID) <> "" Then
                Dim lstrParentIDs As New List(Of String)
                For Each lstrPart As String In psParentID.Split(","c)
                    Dim llParentID As Long
                    If Long.TryParse(Trim(lstrPart), llParentID) Then lstrParentIDs.Add(llParentID.ToString())
                Next
                If lstrParentIDs.Count > 0 Then
                    lstrSQL += " AND A.ParentID IN (" & String.Join(",", lstrParentIDs) & ")"
                Else
                    lstrSQL += " AND 1=0"
                End If
            End If
            ' Certificate filter, four cases. True with id 5: rows without a parent (ParentID NULL
            ' or 0), plus rows certified 5. True with 0: no condition. False with 5: uncertified
            ' rows (NULL or 0), plus rows certified 5. False with 0: only uncertified rows.
            If pbIsCertificateID Then
                If plCertificateID <> 0 Then
                    lstrSQL = lstrSQL & " AND ( isnull(A.ParentID,0) = 0 OR isnull(A.CertificateID,0) in (" & plCertificateID & " ))"
                End If
            Else
                If plCertificateID <> 0 Then
                    lstrSQL = lstrSQL & " AND isnull(A.CertificateID,0) in (0," & plCertificateID & " )"
                Else
                    lstrSQL = lstrSQL & " AND isnull(A.CertificateID,0) in (0)"
                End If
            End If

            ' plPworkID is compared against the NoOfPworks column; 0 means no filter.
            If plPworkID <> 0 Then lstrSQL = lstrSQL & " AND A.NoOfPworks = " & plPworkID

            ' A caller's SortOrder is used only if it is non-blank and made solely of letters,
            ' digits, underscores, dots, commas and whitespace; anything else falls back to
            ' ordering by PrevSanctionID. Example: "UnitName, UnitID" is used as given, while
            ' "UnitName;" falls back.
            If Len(Trim(SortOrder)) > 0 AndAlso Regex.IsMatch(SortOrder, "^[A-Za-z0-9_.,\s]+$") Then
                ' Every Orderby value other than Descending, including None, sorts ascending.
                If Orderby <> System.Windows.Forms.SortOrder.Descending Then
                    lstrSQL = lstrSQL & " order by " & SortOrder & " ASC "
                Else
                    lstrSQL = lstrSQL & " order by " & SortOrder & " DESC "
                End If
            Else
                If Orderby <> System.Windows.Forms.SortOrder.Descending Then
                    lstrSQL = lstrSQL & " order by PrevSanctionID ASC"
                Else
                    lstrSQL = lstrSQL & " order by PrevSanctionID DESC"
                End If
            End If
            ' The DataSet is handed back undisposed, so the caller owns it.
            GetSanctionBuildingDetailsAll = GetData(lstrSQL, , , "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "GetSanctionBuildingDetailsAll", ex.Message)
            Exit Function
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Deletes rows inside a transaction, choosing the condition by plUnitType. The function
    ''' returns nothing useful; failures are logged and rolled back rather than thrown.
    ''' </summary>
    Public Function DeleteSanctionBuildingFloor(ByVal plUnitID As Long, ByVal plUnitType As enUnitType, Optional ByVal plPrevSanctionID As Long = 0)
        Dim lblnTrans As Boolean
        Dim lstrDeleteSanctionBuildingDetail As New StringBuilder
        Try
            lblnTrans = BeginTrans("TCDataSource")
            ' For a Building the statement deletes the rows whose ParentID is plUnitID, which are
            ' its floors. The building's own row, keyed by UnitID, is not matched by this
            ' statement.
            If plUnitType = LORRETORSanctBuildingFloor.enUnitType.Building Then
                lstrDeleteSanctionBuildingDetail.Append("Delete From ELLANO_SANCTIONBUILDINGFLR where ParentID = " & plUnitID)
                DeleteData(lstrDeleteSanctionBuildingDetail.ToString, "TCDataSource")
            ElseIf plUnitType = LORRETORSanctBuildingFloor.enUnitType.All Then
                If plPrevSanctionID <> 0 Then
                    lstrDeleteSanctionBuildingDetail.Append("Delete From ELLANO_SANCTIONBUILDINGFLR where PrevSanctionID = " & plPrevSanctionID)
                    DeleteData(lstrDeleteSanctionBuildingDetail.ToString, "TCDataSource")
                End If
            Else
                ' Any other type deletes the single row whose UnitID and UnitType both match, so
                ' passing the wrong type deletes nothing.
                lstrDeleteSanctionBuildingDetail.Append("Delete From ELLANO_SANCTIONBUILDINGFLR where UnitID = " & plUnitID & " and UnitType = " & plUnitType)
                DeleteData(lstrDeleteSanctionBuildingDetail.ToString, "TCDataSource")
            End If

            CommitTrans(lblnTrans, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "DeleteSanctionBuildingFloor", ex.Message)
            RollBackTrans(lblnTrans, "TCDataSource")
            Exit Function
        Finally
            lstrDeleteSanctionBuildingDetail = Nothing
        End Try
    End Function
    ''' <summary>
    ''' DISTINCT applies to the whole select list, not just the parenthesised NoOfPworks. The result
    ''' therefore has one row per distinct pair of NoOfPworks and UnitType within the sanction.
    ''' Example: two floors and one building, all with NoOfPworks 3, give two rows, (3, 2) and (3,
    ''' 1). Returns Nothing after logging on failure.
    ''' </summary>
    Public Function GetDistinctPwork(ByVal plPrevSanctionID As Long) As DataSet
        Dim strSql As String
        Try

            strSql = "Select Distinct (NoOfPworks), UnitType, PrevSanctionID From ELLANO_SANCTIONBUILDINGFLR Where PrevSanctionID=" & plPrevSanctionID
            Return GetData(strSql, , , "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "GetDistinctPwork", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums Tenements over every unit, buildings and floors alike, of all sanctions that belong to
    ''' the proposal. It can optionally count only units whose chosen proposed-use area is above
    ''' zero. Example: two rows with Tenements 4 and 6, where only the first has ProposedResi 50,
    ''' give 10 for All and 4 for Resi. With no matching rows SUM yields NULL, so the result is
    ''' DBNull; on error it is Nothing.
    ''' </summary>
    Public Function GetNoOfTenement(ByVal plProposalId As Integer, Optional ByVal menFSIType As enFSIType = enFSIType.All)
        Dim strSql As String
        Try
            ' The join through ELLANO_PrevSanctionData is what lets a ProposalId select rows; a
            ' proposal with several sanctions contributes all of their units.
            strSql = "Select SUM(Tenements) as Tenements From ELLANO_SANCTIONBUILDINGFLR  BL Inner Join ELLANO_PrevSanctionData PR  ON BL.PrevSanctionID=PR.PrevSanctionID WHERE PR.ProposalId = " & plProposalId
            If menFSIType <> enFSIType.All Then
                Select Case menFSIType
                    Case enFSIType.Resi
                        strSql = strSql & " And ProposedResi > 0"
                    Case enFSIType.Comm
                        strSql = strSql & " And ProposedCommercial > 0"
                    Case enFSIType.Indus
                        strSql = strSql & " And ProposedIndustrial > 0"
                    Case enFSIType.Office
                        strSql = strSql & " And ProposedProfOffice > 0"
                    Case enFSIType.Special
                        strSql = strSql & " And ProposedSpecialUse > 0"
                End Select
            End If
            ' SUM without GROUP BY returns exactly one row, so Rows(0) exists whenever the query
            ' itself succeeds.
            GetNoOfTenement = GetData(strSql, , , "TCDataSource").Tables(0).Rows(0)("Tenements")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "GetNoOfTenement", ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Totals the four slab columns over Building rows (UnitType 1) of all sanctions for the
    ''' proposal, plus a grand total. Total adds the four columns row by row, so a row with any of
    ''' them NULL drops out of Total, while its other columns still count in their own sums.
    ''' Example: SlabResi 100 and SlabCommercial 40 on one building, with 0 elsewhere, give Total
    ''' 140.
    ''' </summary>
    Public Function GetSlabArea(ByVal plProposalId As Integer) As DataSet
        Dim strSql As String
        Try
            strSql = "Select SUM(SlabResi) as SlabResi,  SUM(SlabCommercial) as SlabCommercial, SUM(SlabIndustrial) as SlabIndustrial ,  SUM(SlabSpecial) as SlabSpecial, Sum(SlabResi + SlabCommercial + SlabIndustrial + SlabSpecial) as Total From ELLANO_SANCTIONBUILDINGFLR SBF Inner Join ELLANO_PrevSanctionData Prv On Prv.PrevSanctionID=SBF.PrevSanctionID WHERE  SBF.UnitType=1 And Prv.ProposalId = " & plProposalId
            GetSlabArea = GetData(strSql, , , "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "GetSlabArea", ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns one row holding the greatest BuildingHeight among units of the given type across the
    ''' proposal's sanctions, or NULL when there are none.
    ''' </summary>
    Public Function GetMAxBuldgHeight(ByVal plProposalId As Integer, ByVal UnitType As enUnitType) As DataSet
        Dim strSql As String
        Try
            strSql = "Select MAX(Buildingheight) as Buildingheight From ELLANO_SANCTIONBUILDINGFLR SBF Inner Join ELLANO_PrevSanctionData Prv On Prv.PrevSanctionID=SBF.PrevSanctionID WHERE  Prv.ProposalId = " & plProposalId & " And SBF.UnitType=" & UnitType
            GetMAxBuldgHeight = GetData(strSql, , , "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "GetMAxBuldgHeight", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Pairs each building of the sanction with each of its floors. The inner join drops buildings
    ''' that have no floors and repeats the building's columns once per floor. The building's key
    ''' and name are aliased BuildingID and BuildingName, so they stay apart from the floor's UnitID
    ''' and UnitName in FD.*. Rows come ordered by building and then by floor.
    ''' </summary>
    Public Function GetBuildingFloorDetails(ByVal plPrevSanctionId As Integer) As DataSet
        Dim strSql As String
        Try
            strSql = "Select SB.UnitID as BuildingID, SB.UnitName as BuildingName,SB.BuildingUse as BuildingUse,SB.NameOfPwork, FD.* From ELLANO_SANCTIONBUILDINGFLR SB " & _
                        "Inner Join ELLANO_SANCTIONBUILDINGFLR FD On FD.ParentId=SB.UnitId Where SB.PrevSanctionID = " & plPrevSanctionId & " Order By SB.UnitID, FD.UnitId "
            GetBuildingFloorDetails = GetData(strSql, , , "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "GetBuildingFloorDetails", ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Asks the database function dbo.CheckFloors about the building and certificate, and returns
    ''' True only when it yields 1. Any other value, an empty result or an error gives False; an
    ''' error is logged first.
    ''' </summary>
    Public Function CheckFloorsByBuildingId(ByVal plBuildingId As Integer, ByVal plCertificateId As Integer) As Boolean
        Dim strSql As String
        Dim loDs As DataSet
        Try
            Dim ltotal As Integer = 0
            ' Both ids are concatenated into the call as numbers, and the decision itself is made
            ' inside the database function.
            strSql = "Select DBO.CheckFloors(" & plBuildingId & "," & plCertificateId & ") as Total "
            loDs = GetData(strSql, , , "TCDataSource")
            If loDs.Tables(0).Rows.Count > 0 Then
                If loDs.Tables(0).Rows(0)("Total") = 1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctBuildingFloor", "CheckFloorsByBuildingId", ex.Message)
        Finally
        End Try
    End Function

End Class
