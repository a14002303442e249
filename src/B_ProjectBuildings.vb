' Maps one row of the B_ProjectBuildings table onto this object and runs the insert, load, update,
' delete and summary queries for it. Each instance keeps one building's values in private fields
' behind plain properties. Save and UpdateProjectBuildings write those fields out as SQL text
' built in a StringBuilder, and GetProjectBuildingsById reads a row back into them through
' Ini_B_ProjectBuildings. The list and maximum queries ignore the instance fields and hand their
' results straight back. Every statement goes to the "TCDataSource" source through the imported
' data-access helpers; Save reports failure as -1, UpdateProjectBuildings logs and rethrows, and
' the other query methods log and carry on.
Option Explicit On
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions


''' <summary>
''' An instance is tied to a row only once BuildingId is set, either by Save, by a successful
''' GetProjectBuildingsById or by the caller. UpdateProjectBuildings uses that id as its key, so it
''' must be set before an update.
''' </summary>
Public Class B_ProjectBuildings
    ''' <summary>
    ''' Holds the value returned by AddData after Save and the loaded row's id after
    ''' GetProjectBuildingsById. It is reset to 0 when the lookup finds no row, so callers can test
    ''' it for 0 to detect a missing building.
    ''' </summary>
    Private miBuildingId As Integer
    ''' <summary>
    ''' A value of 0 or below is written to the database as NULL by Save. The SELECTs turn NULL back
    ''' into 0 with Isnull, so an unset plot round-trips as 0.
    ''' </summary>
    Private miPlotId As Integer
    Private miProposalId As Integer
    Private msBuildingDetailName As String
    Private msBuildingName As String
    ''' <summary>
    ''' Kept as the enum type in memory but concatenated into the INSERT text alongside the numeric
    ''' fields.
    ''' </summary>
    Private menBuildingUse As clsEnums.enBuildingUse
    Private mlBuildingSubUse As Long
    Private menBuildingType As clsEnums.enBuildingType
    Private mdSeatingCapacity As Double
    Private mdMargin_Front As Double
    Private mdMargin_Rear As Double
    Private mdMargin_Side1 As Double
    Private mdMargin_Side2 As Double
    Private mdBuildingHeight As Double
    Private mlNoofFloors As Long
    Private mdBasementArea As Double
    Private mdRequiredParking As Double
    Private mdGiftParking As Double
    Private mdPermissibleBasement As Double
    Private mdRefugeFloorLevel As Double
    Private mdFireConnection As Double
    Private mdWalkWayConnection As Double
    Private mdPorchProjection As Double
    Private mdBuiltUpArea As Double
    Private mdTerraceArea As Double
    Private miNoOfWCs As Integer
    Private miBuildingStructure As Integer
    Private miNoOfCellar_Floor As Integer
    Private miNoOfStilt_Floor As Integer
    Private miNoOfGround_Floor As Integer
    Private miNoOfMezzanine_Floor As Integer
    Private miNoOfUpper_Floor As Integer
    Private mdBuildHeightWithParking As Double
    Private mdBuildHeightWithGroundLevel As Double
    ''' <summary>
    ''' 0 marks a top-level building: GetAllProjectBuildings filters on ParentId = 0 when asked for
    ''' all buildings. DeleteByID also removes every row whose ParentId equals the deleted id.
    ''' </summary>
    Private miParentId As Integer
    Private miAreaZone As Integer
    Private miBuildingCategory As Integer

#Region "Properties"

    ''' <summary>
    ''' Settable from outside so a caller can target an existing row for UpdateProjectBuildings
    ''' without loading it first.
    ''' </summary>
    Public Property BuildingId() As Integer
        Get
            Return miBuildingId
        End Get
        Set(ByVal Value As Integer)
            miBuildingId = Value
        End Set
    End Property

    ''' <summary>
    ''' Only Save writes this value. UpdateProjectBuildings leaves the PlotId column unchanged, so a
    ''' change made here after insert is not persisted by an update.
    ''' </summary>
    Public Property PlotId() As Integer
        Get
            Return miPlotId
        End Get
        Set(ByVal Value As Integer)
            miPlotId = Value
        End Set
    End Property

    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property

    Public Property BuildingDetailName() As String
        Get
            Return msBuildingDetailName
        End Get
        Set(ByVal Value As String)
            msBuildingDetailName = Value
        End Set
    End Property

    Public Property BuildingName() As String
        Get
            Return msBuildingName
        End Get
        Set(ByVal Value As String)
            msBuildingName = Value
        End Set
    End Property

    Public Property BuildingUse() As clsEnums.enBuildingUse
        Get
            Return menBuildingUse
        End Get
        Set(ByVal Value As clsEnums.enBuildingUse)
            menBuildingUse = Value
        End Set
    End Property

    Public Property BuildingSubUse() As Long
        Get
            Return mlBuildingSubUse
        End Get
        Set(ByVal Value As Long)
            mlBuildingSubUse = Value
        End Set
    End Property

    Public Property BuildingType() As clsEnums.enBuildingType
        Get
            Return menBuildingType
        End Get
        Set(ByVal Value As clsEnums.enBuildingType)
            menBuildingType = Value
        End Set
    End Property

    Public Property SeatingCapacity() As Double
        Get
            Return mdSeatingCapacity
        End Get
        Set(ByVal Value As Double)
            mdSeatingCapacity = Value
        End Set
    End Property

    Public Property Margin_Front() As Double
        Get
            Return mdMargin_Front
        End Get
        Set(ByVal Value As Double)
            mdMargin_Front = Value
        End Set
    End Property

    Public Property Margin_Rear() As Double
        Get
            Return mdMargin_Rear
        End Get
        Set(ByVal Value As Double)
            mdMargin_Rear = Value
        End Set
    End Property

    Public Property Margin_Side1() As Double
        Get
            Return mdMargin_Side1
        End Get
        Set(ByVal Value As Double)
            mdMargin_Side1 = Value
        End Set
    End Property

    Public Property Margin_Side2() As Double
        Get
            Return mdMargin_Side2
        End Get
        Set(ByVal Value As Double)
            mdMargin_Side2 = Value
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

    Public Property NoofFloors() As Long
        Get
            Return mlNoofFloors
        End Get
        Set(ByVal Value As Long)
            mlNoofFloors = Value
        End Set
    End Property

    Public Property BasementArea() As Double
        Get
            Return mdBasementArea
        End Get
        Set(ByVal Value As Double)
            mdBasementArea = Value
        End Set
    End Property

    Public Property RequiredParking() As Double
        Get
            Return mdRequiredParking
        End Get
        Set(ByVal Value As Double)
            mdRequiredParking = Value
        End Set
    End Property

    Public Property GiftParking() As Double
        Get
            Return mdGiftParking
        End Get
        Set(ByVal Value As Double)
            mdGiftParking = Value
        End Set
    End Property

    Public Property PermissibleBasement() As Double
        Get
            Return mdPermissibleBasement
        End Get
        Set(ByVal Value As Double)
            mdPermissibleBasement = Value
        End Set
    End Property

    Public Property RefugeFloorLevel() As Double
        Get
            Return mdRefugeFloorLevel
        End Get
        Set(ByVal Value As Double)
            mdRefugeFloorLevel = Value
        End Set
    End Property

    Public Property FireConnection() As Double
        Get
            Return mdFireConnection
        End Get
        Set(ByVal Value As Double)
            mdFireConnection = Value
        End Set
    End Property

    Public Property WalkWayConnection() As Double
        Get
            Return mdWalkWayConnection
        End Get
        Set(ByVal Value As Double)
            mdWalkWayConnection = Value
        End Set
    End Property

    Public Property PorchProjection() As Double
        Get
            Return mdPorchProjection
        End Get
        Set(ByVal Value As Double)
            mdPorchProjection = Value
        End Set
    End Property

    Public Property BuiltUpArea() As Double
        Get
            Return mdBuiltUpArea
        End Get
        Set(ByVal Value As Double)
            mdBuiltUpArea = Value
        End Set
    End Property

    Public Property TerraceArea() As Double
        Get
            Return mdTerraceArea
        End Get
        Set(ByVal Value As Double)
            mdTerraceArea = Value
        End Set
    End Property

    Public Property NoOfWCs() As Integer
        Get
            Return miNoOfWCs
        End Get
        Set(ByVal Value As Integer)
            miNoOfWCs = Value
        End Set
    End Property

    Public Property BuildingStructure() As Integer
        Get
            Return miBuildingStructure
        End Get
        Set(ByVal Value As Integer)
            miBuildingStructure = Value
        End Set
    End Property

    Public Property NoOfCellar_Floor() As Integer
        Get
            Return miNoOfCellar_Floor
        End Get
        Set(ByVal Value As Integer)
            miNoOfCellar_Floor = Value
        End Set
    End Property

    Public Property NoOfStilt_Floor() As Integer
        Get
            Return miNoOfStilt_Floor
        End Get
        Set(ByVal Value As Integer)
            miNoOfStilt_Floor = Value
        End Set
    End Property

    Public Property NoOfGround_Floor() As Integer
        Get
            Return miNoOfGround_Floor
        End Get
        Set(ByVal Value As Integer)
            miNoOfGround_Floor = Value
        End Set
    End Property

    Public Property NoOfMezzanine_Floor() As Integer
        Get
            Return miNoOfMezzanine_Floor
        End Get
        Set(ByVal Value As Integer)
            miNoOfMezzanine_Floor = Value
        End Set
    End Property

    Public Property NoOfUpper_Floor() As Integer
        Get
            Return miNoOfUpper_Floor
        End Get
        Set(ByVal Value As Integer)
            miNoOfUpper_Floor = Value
        End Set
    End Property

    Public Property BuildHeightWithParking() As Double
        Get
            Return mdBuildHeightWithParking
        End Get
        Set(ByVal Value As Double)
            mdBuildHeightWithParking = Value
        End Set
    End Property

    Public Property BuildHeightWithGroundLevel() As Double
        Get
            Return mdBuildHeightWithGroundLevel
        End Get
        Set(ByVal Value As Double)
            mdBuildHeightWithGroundLevel = Value
        End Set
    End Property

    ''' <summary>
    ''' See miParentId: 0 keeps the building in the top-level list, and any other value makes it a
    ''' child removed along with its parent in DeleteByID.
    ''' </summary>
    Public Property ParentId() As Integer
        Get
            Return miParentId
        End Get
        Set(ByVal Value As Integer)
            miParentId = Value
        End Set
    End Property

    Public Property AreaZone() As Integer
        Get
            Return miAreaZone
        End Get
        Set(ByVal Value As Integer)
            miAreaZone = Value
        End Set
    End Property

    Public Property BuildingCategory() As Integer
        Get
            Return miBuildingCategory
        End Get
        Set(ByVal Value As Integer)
            miBuildingCategory = Value
        End Set
    End Property
#End Region

    'Save Method 
    Public Function Save() As Object
        ' Inserts the current field values as a new row and returns the new id, or -1 on any
        ' exception. The insert runs inside a BeginTrans/CommitTrans pair on "TCDataSource".
        Dim lsSql As StringBuilder = New StringBuilder
        ' Stays False if BeginTrans throws before assigning it; that same flag is passed to
        ' RollBackTrans in the Catch.
        Dim lbIsTransSucceed As Boolean

        Try
            With lsSql
                .Append("Insert Into B_ProjectBuildings ") _
                          .Append(" ( PlotId, ProposalId, BuildingDetailName, BuildingName , BuildingUse , BuildingSubUse,BuildingType ,") _
                          .Append("SeatingCapacity ,Margin_Front,Margin_Rear,Margin_Side1,Margin_Side2 ,BuildingHeight,NoofFloors,BasementArea, ") _
                          .Append("RequiredParking,GiftParking,PermissibleBasement,RefugeFloorLevel,FireConnection,WalkWayConnection,PorchProjection, ") _
                          .Append(" BuiltUpArea,TerraceArea,NoOfWCs, BuildingStructure, NoOfCellar_Floor, NoOfStilt_Floor, NoOfGround_Floor, NoOfMezzanine_Floor, ") _
                          .Append(" NoOfUpper_Floor, BuildHeightWithParking, BuildHeightWithGroundLevel, ParentId, AreaZone, BuildingCategory ) ") _
                          .Append(" Values (")
                ' Example: miPlotId = 12 appends "12, ", while miPlotId = 0 or -5 appends "NULL,
                ' ". The column list order above must match the value order below exactly, because
                ' the values are positional.
                If miPlotId > 0 Then
                    .Append(miPlotId).Append(", ")
                Else
                    .Append("NULL, ")
                End If
                ' The two name fields go through GetQuote. All the numeric and enum fields are
                ' concatenated as bare literals in the same order as the column list, ending with
                ' the closing parenthesis.
                .Append(miProposalId & "," & GetQuote(msBuildingDetailName, False) & "," & GetQuote(msBuildingName, False) & ",") _
                 .Append(menBuildingUse & "," & mlBuildingSubUse & "," & menBuildingType & "," & mdSeatingCapacity & "," & mdMargin_Front & ",") _
                 .Append(mdMargin_Rear & "," & mdMargin_Side1 & "," & mdMargin_Side2 & "," & mdBuildingHeight & "," & mlNoofFloors & ",") _
                 .Append(mdBasementArea & "," & mdRequiredParking & "," & mdGiftParking & "," & mdPermissibleBasement & "," & mdRefugeFloorLevel & ",") _
                 .Append(mdFireConnection & "," & mdWalkWayConnection & "," & mdPorchProjection & "," & mdBuiltUpArea & ",") _
                 .Append(mdTerraceArea & "," & miNoOfWCs & "," & miBuildingStructure & "," & miNoOfCellar_Floor & "," & miNoOfStilt_Floor & "," & miNoOfGround_Floor & ",") _
                 .Append(miNoOfMezzanine_Floor & "," & miNoOfUpper_Floor & "," & mdBuildHeightWithParking & "," & mdBuildHeightWithGroundLevel & "," & miParentId & "," & miAreaZone & "," & miBuildingCategory & ")")

            End With
            ' The transaction starts only after the SQL text is fully built, so an error while
            ' building the text never opens a transaction.
            lbIsTransSucceed = BeginTrans("TCDataSource")
            ' AddData's return value becomes this object's BuildingId, so after a successful Save
            ' the instance can be passed straight to UpdateProjectBuildings or DeleteByID.
            miBuildingId = AddData(lsSql.ToString, "B_ProjectBuildings", "TCDataSource", Nothing)
            ' CommitTrans receives the flag BeginTrans returned, so the commit depends on how the
            ' transaction was opened.
            CommitTrans(lbIsTransSucceed, "TCDataSource")

            Return miBuildingId
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildings", "Save", ex.Message)
            ' Any failure in BeginTrans, AddData or CommitTrans lands here. The rollback uses the
            ' same flag as the commit would have.
            RollBackTrans(lbIsTransSucceed, "TCDataSource")
            ' -1 is the failure signal. miBuildingId is not reset here, so it keeps whatever value
            ' it had before the call, or the value AddData assigned if the commit then failed.
            Return -1
        Finally
            lsSql = Nothing
        End Try
    End Function

     ''' <summary>
     ''' Loads one row into this instance rather than returning it; callers read the properties
     ''' afterwards. If the id matches nothing, only BuildingId is reset to 0 and all other fields
     ''' keep their previous values. Errors are logged and swallowed, leaving the fields as they
     ''' were.
     ''' </summary>
     Public Function GetProjectBuildingsById(ByVal BuildingId As Integer)
        Dim lsSql As New StringBuilder
        Dim DsProjectBuildings As DataSet
        Try

            ' Isnull(PlotId,0) keeps a NULL plot from reaching Ini_B_ProjectBuildings as DBNull.
            ' The column list here must contain every name Ini_B_ProjectBuildings reads.
            lsSql.Append("Select BuildingId,Isnull(PlotId,0) as PlotId, ProposalId, BuildingDetailName, BuildingName , BuildingUse , BuildingSubUse,BuildingType , ") _
                 .Append(" SeatingCapacity ,Margin_Front,Margin_Rear,Margin_Side1,Margin_Side2 ,BuildingHeight, NoofFloors, ") _
                 .Append(" BasementArea ,RequiredParking,GiftParking,PermissibleBasement,RefugeFloorLevel , ") _
                 .Append(" FireConnection,WalkWayConnection,PorchProjection,BuiltUpArea,TerraceArea,NoOfWCs, BuildingStructure, ") _
                 .Append(" NoOfCellar_Floor, NoOfStilt_Floor, NoOfGround_Floor, NoOfMezzanine_Floor, ") _
                 .Append(" NoOfUpper_Floor, BuildHeightWithParking, BuildHeightWithGroundLevel, ParentId, AreaZone, BuildingCategory  ") _
                 .Append(" From B_ProjectBuildings ") _
                 .Append(" Where BuildingId = ").Append(BuildingId)


            ' The id is appended as an Integer, so the WHERE clause always holds a plain number.
            DsProjectBuildings = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)

            ' BuildingId is the lookup key, so at most the first row is used; any further rows
            ' would be ignored.
            If DsProjectBuildings.Tables(0).Rows.Count <> 0 Then
                Ini_B_ProjectBuildings(DsProjectBuildings.Tables(0).Rows(0))
            Else
                ' Zeroing the id is the only "not found" signal this method gives.
                miBuildingId = 0
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildings", "GetProjectBuildingsById", ex.Message)
        Finally
            ' The DataSet is released here whether or not the row was copied, since every needed
            ' value has already been read into the fields.
            If DsProjectBuildings IsNot Nothing Then DsProjectBuildings.Dispose()
            DsProjectBuildings = Nothing
            lsSql = Nothing
        End Try


    End Function


    ''' <summary>
    ''' Lists buildings whose plot belongs to the given colony; -1 means any colony. Errors are
    ''' logged, and the caller then gets no DataSet back.
    ''' </summary>
    Public Function GetByColonyID(ByVal miColonyID As Integer) As DataSet

        Dim DsPlots As DataSet
        Dim lsSql As New System.Text.StringBuilder

        Try

            ' The inner join drops every building with a NULL PlotId, or with a plot missing from
            ' B_Colony_Plots, even when miColonyID is -1. The "Where 1=1" lets the optional colony
            ' filter start with AND.
            lsSql.Append("Select BuildingId,Isnull(BCP.PlotId,0) as PlotId, BP.ProposalId, BuildingDetailName, BuildingName , BuildingUse ,") _
                 .Append(" BuildingSubUse,BuildingType ,SeatingCapacity ,Margin_Front,Margin_Rear,Margin_Side1,Margin_Side2 ,BuildingHeight,NoofFloors, ") _
                 .Append(" BasementArea,RequiredParking ,GiftParking ,PermissibleBasement,RefugeFloorLevel,FireConnection,WalkWayConnection ,PorchProjection, ") _
                 .Append(" BuiltUpArea,TerraceArea,NoOfWCs, BuildingStructure, NoOfCellar_Floor, NoOfStilt_Floor, NoOfGround_Floor, NoOfMezzanine_Floor, ") _
                 .Append(" NoOfUpper_Floor, BuildHeightWithParking, BuildHeightWithGroundLevel, ParentId, AreaZone, BuildingCategory ") _
                 .Append(" From  B_ProjectBuildings BP inner join  B_Colony_Plots BCP on BP.PlotId =BCP.PlotID  Where 1=1 ")
            ' Example: miColonyID = 4 adds " AND BCP.ColonyID = 4"; miColonyID = -1 adds nothing
            ' and returns all joined rows.
            If miColonyID <> -1 Then
                lsSql = lsSql.Append(" AND BCP.ColonyID = ").Append(miColonyID)
            End If

            DsPlots = GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)
            Return DsPlots

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildings", "GetByColonyID", ex.Message)

        Finally
            If DsPlots IsNot Nothing Then DsPlots.Dispose()
            DsPlots = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies a row shaped like the SELECT in GetProjectBuildingsById into the properties. Each
    ''' value relies on implicit conversion from Object. Only PlotId is null-guarded by that SELECT;
    ''' a NULL in any other column fails the conversion and throws to the caller.
    ''' </summary>
    Friend Sub Ini_B_ProjectBuildings(ByVal pyDataRow As DataRow)
        ' Column lookups by name on a DataRow ignore case, which is why "ProposalID" below still
        ' finds the ProposalId column.
        PlotId = pyDataRow("PlotId")
        BuildingId = pyDataRow("BuildingId")
        ProposalId = pyDataRow("ProposalID")
        BuildingDetailName = pyDataRow("BuildingDetailName")
        BuildingName = pyDataRow("BuildingName")
        BuildingUse = pyDataRow("BuildingUse")
        BuildingSubUse = pyDataRow("BuildingSubUse")
        BuildingType = pyDataRow("BuildingType")
        SeatingCapacity = pyDataRow("SeatingCapacity")
        Margin_Front = pyDataRow("Margin_Front")
        Margin_Rear = pyDataRow("Margin_Rear")
        Margin_Side1 = pyDataRow("Margin_Side1")
        Margin_Side2 = pyDataRow("Margin_Side2")
        BuildingHeight = pyDataRow("BuildingHeight")
        NoofFloors = pyDataRow("NoofFloors")
        BasementArea = pyDataRow("BasementArea")
        RequiredParking = pyDataRow("RequiredParking")
        GiftParking = pyDataRow("GiftParking")
        PermissibleBasement = pyDataRow("PermissibleBasement")
        RefugeFloorLevel = pyDataRow("RefugeFloorLevel")
        FireConnection = pyDataRow("FireConnection")
        WalkWayConnection = pyDataRow("WalkWayConnection")
        PorchProjection = pyDataRow("PorchProjection")
        BuiltUpArea = pyDataRow("BuiltUpArea")
        TerraceArea = pyDataRow("TerraceArea")
        NoOfWCs = pyDataRow("NoOfWCs")
        BuildingStructure = pyDataRow("BuildingStructure")
        NoOfCellar_Floor = pyDataRow("NoOfCellar_Floor")
        NoOfStilt_Floor = pyDataRow("NoOfStilt_Floor")
        NoOfGround_Floor = pyDataRow("NoOfGround_Floor")
        NoOfMezzanine_Floor = pyDataRow("NoOfMezzanine_Floor")
        NoOfUpper_Floor = pyDataRow("NoOfUpper_Floor")
        BuildHeightWithParking = pyDataRow("BuildHeightWithParking")
        BuildHeightWithGroundLevel = pyDataRow("BuildHeightWithGroundLevel")
        ParentId = pyDataRow("ParentId")
        AreaZone = pyDataRow("AreaZone")
        BuildingCategory = pyDataRow("BuildingCategory")

    End Sub

    ''' <summary>
    ''' Allow-list of column names that GetAllProjectBuildings accepts in psSortBy. It matches the
    ''' selected columns, so adding a column to the SELECT needs a matching entry here before it can
    ''' be sorted on.
    ''' </summary>
    Private Shared ReadOnly msSortColumns As String() = { _
        "BuildingId", "PlotId", "ProposalId", "BuildingDetailName", "BuildingName", "BuildingUse", _
        "BuildingSubUse", "BuildingType", "SeatingCapacity", "Margin_Front", "Margin_Rear", "Margin_Side1", _
        "Margin_Side2", "BuildingHeight", "NoofFloors", "BasementArea", "RequiredParking", "GiftParking", _
        "PermissibleBasement", "RefugeFloorLevel", "FireConnection", "WalkWayConnection", "PorchProjection", _
        "BuiltUpArea", "TerraceArea", "NoOfWCs", "BuildingStructure", "NoOfCellar_Floor", "NoOfStilt_Floor", _
        "NoOfGround_Floor", "NoOfMezzanine_Floor", "NoOfUpper_Floor", "BuildHeightWithParking", _
        "BuildHeightWithGroundLevel", "ParentId", "AreaZone", "BuildingCategory"}

    ''' <summary>
    ''' Accepts only ASC or DESC in any letter case. Surrounding spaces make it fail, which is why
    ''' callers trim first.
    ''' </summary>
    Private Shared Function IsSortDirection(ByVal psValue As String) As Boolean
        Return String.Equals(psValue, "ASC", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(psValue, "DESC", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Checks that psSortBy is a comma-separated list of known columns, each optionally followed by
    ''' one direction word. Any other text is rejected, so nothing outside this grammar reaches the
    ''' ORDER BY.
    ''' </summary>
    Private Shared Function IsSortColumnList(ByVal psSortBy As String) As Boolean
        ' Example: "BuildingName desc, PlotId" splits into "BuildingName desc" and " PlotId",
        ' which give tokens [BuildingName, desc] and [PlotId]. Both parts pass.
        For Each lsPart As String In psSortBy.Split(","c)
            Dim lsTokens As String() = lsPart.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            ' An empty part, as from a trailing comma in "PlotId,", gives 0 tokens and fails.
            ' "PlotId ASC x" gives 3 tokens and also fails.
            If lsTokens.Length = 0 OrElse lsTokens.Length > 2 Then Return False
            Dim lsColumn As String = lsTokens(0)
            ' The column name match ignores case, so "plotid" passes. The text is then used as
            ' written, which the database resolves.
            If Not Array.Exists(msSortColumns, Function(c) String.Equals(c, lsColumn, StringComparison.OrdinalIgnoreCase)) Then Return False
            ' A second token must be a direction word; "PlotId Up" is rejected.
            If lsTokens.Length = 2 AndAlso Not IsSortDirection(lsTokens(1)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns buildings filtered by any mix of plot, proposal, partial name and top-level-only,
    ''' with optional sorting. -1 and "" mean "no filter". psDataSource is accepted, but the query
    ''' is sent to "TCDataSource". Errors are logged and the caller gets no DataSet.
    ''' </summary>
    Public Function GetAllProjectBuildings(Optional ByVal miPlotId As Integer = -1, Optional ByVal miProposalID As Integer = -1, _
         Optional ByVal msBuildingName As String = "", Optional ByVal psDataSource As String = "TCDataSource", _
         Optional ByVal psSortBy As String = "", Optional ByVal psOrderBy As String = "DESC", Optional ByVal pbAllBuildings As Boolean = False) As DataSet

        Dim DsProjectBuildings As DataSet
        Dim lsSql As New StringBuilder
        Try


            ' "Where 1=1" lets each optional filter below be appended with a leading AND, in any
            ' combination.
            lsSql.Append("Select BuildingId,Isnull(PlotId,0) as PlotId, ProposalId, BuildingDetailName, BuildingName , BuildingUse ,") _
                 .Append(" BuildingSubUse,BuildingType ,SeatingCapacity ,Margin_Front,Margin_Rear,Margin_Side1,Margin_Side2 ,BuildingHeight,NoofFloors, ") _
                 .Append(" BasementArea,RequiredParking ,GiftParking ,PermissibleBasement,RefugeFloorLevel,FireConnection,WalkWayConnection ,PorchProjection, ") _
                 .Append(" BuiltUpArea,TerraceArea,NoOfWCs, BuildingStructure, ") _
                 .Append(" NoOfCellar_Floor, NoOfStilt_Floor, NoOfGround_Floor, NoOfMezzanine_Floor, ") _
                 .Append(" NoOfUpper_Floor, BuildHeightWithParking, BuildHeightWithGroundLevel , ParentId, AreaZone, BuildingCategory ") _
                 .Append(" From B_ProjectBuildings Where 1=1 ")

            ' The comparison uses Isnull(PlotId,0), so passing 0 matches buildings saved without a
            ' plot (PlotId 0 or below at Save).
            If miPlotId <> -1 Then
                lsSql.Append(" AND Isnull(PlotId,0) = ").Append(miPlotId)
            End If
            If miProposalID <> -1 Then
                lsSql.Append(" AND ProposalId = ").Append(miProposalID)
            End If
            ' The emptiness test trims, but the pattern uses the untrimmed text. So "   " adds no
            ' filter, while " A" searches for the substring " A".
            If Trim(msBuildingName) <> "" Then
                ' Quotes are doubled before the text goes inside the literal, and both sides are
                ' upper-cased for a case-insensitive contains. Example: O'Hara becomes Like
                ' Upper('%O''Hara%').
                lsSql.Append(" AND Upper(BuildingName) Like Upper('%").Append(msBuildingName.Replace("'", "''")).Append("%')")
            End If
            ' True keeps only top-level rows. False, the default, returns parents and children
            ' together.
            If pbAllBuildings = True Then
                lsSql.Append(" AND ParentId = 0")
            End If

            ' Sorting happens only when psSortBy passes the allow-list and psOrderBy is empty or a
            ' direction word. Any failure drops the ORDER BY entirely, with no error, and the rows
            ' come back unsorted.
            If Trim(psSortBy) <> "" AndAlso IsSortColumnList(psSortBy) _
                AndAlso (Trim(psOrderBy) = "" OrElse IsSortDirection(Trim(psOrderBy))) Then
                ' psOrderBy lands after the last listed column. Example: psSortBy "PlotId,
                ' BuildingName" with "DESC" gives "Order By  PlotId, BuildingName DESC", so only
                ' BuildingName is descending.
                lsSql.Append(" Order By  " & psSortBy & " " & Trim(psOrderBy))
            End If

            DsProjectBuildings = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)
            Return DsProjectBuildings
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildings", "GetAllProjectBuildings", ex.Message)
        Finally
            If DsProjectBuildings IsNot Nothing Then DsProjectBuildings.Dispose()
            DsProjectBuildings = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every column except BuildingId and PlotId for the row whose id is in BuildingId. It
    ''' runs without an explicit transaction. Unlike the other methods, it rethrows after logging,
    ''' so the caller sees the failure.
    ''' </summary>
    Public Function UpdateProjectBuildings()

        Dim lsSql As New StringBuilder
        Try
            With lsSql
                ' Values are read through the properties rather than the fields. Names pass
                ' through GetQuote, numbers are appended as literals, and each assignment ends
                ' with a comma except NoOfWCs, which closes the SET list.
                .Append(" UPDate B_ProjectBuildings set  ") _
                               .Append(" ProposalId  = ").Append(ProposalId).Append(",") _
                               .Append(" BuildingDetailName  = ").Append(GetQuote(BuildingDetailName, False)).Append(",") _
                               .Append(" BuildingName  = ").Append(GetQuote(BuildingName, False)).Append(",") _
                               .Append(" BuildingUse   = ").Append(BuildingUse).Append(",") _
                               .Append(" BuildingSubUse   = ").Append(BuildingSubUse).Append(",") _
                               .Append(" BuildingType    = ").Append(BuildingType).Append(",") _
                               .Append(" SeatingCapacity    = ").Append(SeatingCapacity).Append(",") _
                               .Append(" Margin_Front    = ").Append(Margin_Front).Append(",") _
                               .Append(" Margin_Rear    = ").Append(Margin_Rear).Append(",") _
                               .Append(" Margin_Side1    = ").Append(Margin_Side1).Append(",") _
                               .Append(" Margin_Side2    = ").Append(Margin_Side2).Append(",") _
                               .Append(" NoofFloors     = ").Append(NoofFloors).Append(",") _
                               .Append(" BuildingHeight     = ").Append(BuildingHeight).Append(",") _
                               .Append(" BasementArea     = ").Append(BasementArea).Append(",") _
                               .Append(" RequiredParking     = ").Append(RequiredParking).Append(",") _
                               .Append(" GiftParking     = ").Append(GiftParking).Append(",") _
                               .Append(" PermissibleBasement     = ").Append(PermissibleBasement).Append(",") _
                               .Append(" RefugeFloorLevel     = ").Append(RefugeFloorLevel).Append(",") _
                               .Append(" FireConnection     = ").Append(FireConnection).Append(",") _
                               .Append(" WalkWayConnection     = ").Append(WalkWayConnection).Append(",") _
                               .Append(" PorchProjection     = ").Append(PorchProjection).Append(",") _
                               .Append(" BuiltUpArea     = ").Append(BuiltUpArea).Append(",") _
                               .Append(" TerraceArea     = ").Append(TerraceArea).Append(",") _
                               .Append(" NoOfCellar_Floor     = ").Append(NoOfCellar_Floor).Append(",") _
                               .Append(" NoOfStilt_Floor     = ").Append(NoOfStilt_Floor).Append(",") _
                               .Append(" NoOfGround_Floor     = ").Append(NoOfGround_Floor).Append(",") _
                               .Append(" NoOfMezzanine_Floor     = ").Append(NoOfMezzanine_Floor).Append(",") _
                               .Append(" NoOfUpper_Floor     = ").Append(NoOfUpper_Floor).Append(",") _
                               .Append(" BuildHeightWithParking     = ").Append(BuildHeightWithParking).Append(",") _
                               .Append(" BuildHeightWithGroundLevel     = ").Append(BuildHeightWithGroundLevel).Append(",") _
                               .Append(" BuildingStructure     = ").Append(BuildingStructure).Append(",") _
                               .Append(" ParentId     = ").Append(ParentId).Append(",") _
                               .Append(" AreaZone     = ").Append(AreaZone).Append(",") _
                               .Append(" BuildingCategory =").Append(BuildingCategory).Append(",") _
                               .Append(" NoOfWCs     = ").Append(NoOfWCs)
                ' If BuildingId is 0, as after a failed lookup or before any Save, the update
                ' matches no row unless one actually has id 0.
                .Append(" where BuildingId   = ").Append(BuildingId)

            End With
            ' The row count is not checked, so an update that matches nothing completes silently.
            UpdateData(lsSql.ToString, "TCDataSource", Nothing)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildings", "UpdateB_ProjectBuildings", ex.Message)
            ' The exception is passed on after logging, so the caller's own handler decides what
            ' happens next.
            Throw ex

        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the building and, in the same statement, every row whose ParentId equals it. Only
    ''' direct children are matched. Failures are logged and rolled back but not rethrown, so the
    ''' caller cannot tell success from failure.
    ''' </summary>
    Public Function DeleteByID(ByVal BuildingId As Integer)

        Dim lbIsTransSucceed As Boolean
        Dim lsSql As String


        Try

            ' The transaction wraps a single DELETE, so the parent and its children are removed
            ' together or not at all.
            lbIsTransSucceed = BeginTrans("TCDataSource")
            ' Example: BuildingId 7 removes row 7 and rows with ParentId 7. A row whose ParentId
            ' is one of those children is not matched.
            lsSql = " Delete From B_ProjectBuildings where BuildingId  = " & BuildingId & " Or ParentId=" & BuildingId
            DeleteData(lsSql.ToString, "TCDataSource", Nothing)
            CommitTrans(lbIsTransSucceed, "TCDataSource")


        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildings", "DeleteByID", ex.Message)
            ' The rollback receives the flag from BeginTrans, which stays False if BeginTrans
            ' itself threw.
            RollBackTrans(lbIsTransSucceed, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes all buildings of one proposal, parents and children alike, since ParentId is not
    ''' consulted. Failures are logged and rolled back, not rethrown.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miPoposalId As Integer)

        Dim lbIsTransSucceed As Boolean
        Dim lsSql As String


        Try

            lbIsTransSucceed = BeginTrans("TCDataSource")
            ' The id is an Integer, so the statement always compares ProposalID to a plain number.
            lsSql = " Delete From B_ProjectBuildings where ProposalID = " & miPoposalId
            DeleteData(lsSql.ToString, "TCDataSource", Nothing)
            CommitTrans(lbIsTransSucceed, "TCDataSource")


        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildings", "DeleteByProposalID", ex.Message)
            RollBackTrans(lbIsTransSucceed, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the tallest BuildingHeight among the proposal's buildings. It returns 0 when the
    ''' proposal has none, and also 0 after a logged error, because the function then ends without a
    ''' Return and yields the Double default.
    ''' </summary>
    Public Function GetMaxBuildingHeight(ByVal miProposalID As Integer) As Double
        Dim lsSql As String
        Dim DsBuildings As DataSet
        Dim ldtemp As Double
        Try

            ' A MAX without GROUP BY always yields one row, and IsNull turns the empty-set NULL
            ' into 0, so the Else branch below is only a guard.
            lsSql = "Select IsNull(Max(BuildingHeight),0) as  BuildingHeight From B_ProjectBuildings " _
                    & "Where ProposalId=" & miProposalID

            DsBuildings = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)
            If DsBuildings.Tables(0).Rows.Count > 0 Then
                ldtemp = DsBuildings.Tables(0).Rows(0).Item("BuildingHeight")
            Else
                ldtemp = 0
            End If
            ' The value comes from the single aggregate row. Example: heights 9.5, 12 and 15 give
            ' 15.
            Return ldtemp
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildings", "GetMaxBuildingHeight", ex.Message)
        Finally
            If DsBuildings IsNot Nothing Then DsBuildings.Dispose()
            DsBuildings = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetMaxBuildingHeight, applied to NoofFloors. The stored Long count is
    ''' returned as a Double, 0 when the proposal has no buildings or when an error was logged.
    ''' </summary>
    Public Function GetMaxFloor(ByVal miProposalID As Integer) As Double
        Dim lsSql As String
        Dim DsBuildings As DataSet
        Dim ldtemp As Double
        Try

            ' IsNull(Max(NoofFloors),0) gives one row even when no building matches. Example:
            ' floor counts 3, 5 and 4 return 5.
            lsSql = "Select IsNull(Max(NoofFloors),0) as  NoofFloors From B_ProjectBuildings " _
                    & "Where ProposalId=" & miProposalID

            DsBuildings = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)
            If DsBuildings.Tables(0).Rows.Count > 0 Then
                ldtemp = DsBuildings.Tables(0).Rows(0).Item("NoofFloors")
            Else
                ldtemp = 0
            End If
            Return ldtemp
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildings", "GetMaxFloor", ex.Message)
        Finally
            If DsBuildings IsNot Nothing Then DsBuildings.Dispose()
            DsBuildings = Nothing
            lsSql = Nothing
        End Try
    End Function

End Class
