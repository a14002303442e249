' Persists one floor of a sanction building in the B_SanctionFloors table and answers aggregate
' queries over floors. An instance is a flat set of column values: SaveSanctionFloors inserts them
' and stores the new FloorId, UpdateBuildingFloor writes them back by FloorId, and
' GetFloorDetailsById fills them from one row through Ini_FloorDetails. The remaining methods take
' their keys as arguments and only read or change the database, leaving the instance's fields as
' they are. Every statement is built as SQL text and run against the "TCDataSource" connection.
' Insert and delete run inside a transaction that is committed on success and rolled back after
' logging on failure.
Imports RALNETEC.BPAMS.B_SanctionBuildings
Imports RALNETEC.DataAccess
Public Class B_SanctionFloors

    ''' <summary>
    ''' Each field holds one column of B_SanctionFloors. The properties below are plain
    ''' pass-throughs with no validation, so any value set on them reaches the SQL unchanged.
    ''' </summary>
    Private mlFloorID As Long
    Private mlBuildingID As Long
    Private msFloorName As String
    Private mdSlabArea As Double
    Private mdFloorHeight As Double
    Private miNoOfUnits As Integer
    ''' <summary>
    ''' Matched against enBuildStatus values when the read methods filter by status.
    ''' </summary>
    Private miDeleteStatus As Short
    ''' <summary>
    ''' A value of 0 or less means no building use; SaveSanctionFloors writes it as NULL, and the
    ''' reads turn NULL back into 0.
    ''' </summary>
    Private mlBuildingUseId As Long
    Private mdACTUALPROPFSIAREA As Double
    Private mdEXISTINGFSIAREA As Double
    Private mdFLOORBUA As Double
    ''' <summary>
    ''' Text column, so it goes through GetQuote in the insert and update statements rather than
    ''' being concatenated raw.
    ''' </summary>
    Private msIND_BAL_AREA As String
    Private miFloorType As Integer
    ''' <summary>
    ''' Integer storage behind an Object property: whatever is assigned to FloorUse is converted to
    ''' Integer on set and boxed again on get.
    ''' </summary>
    Private miFloorUse As Integer
    Private miFloorSequenceId As Integer
    Private mdFloorParking As Double
    ''' <summary>
    ''' Stored as Short while IsFloorExists exposes Integer, so setting a value outside the Short
    ''' range fails with an overflow on assignment.
    ''' </summary>
    Private miIsFloorExists As Short
    Private mdFireStairWidth As Double
    Private mdComnStairWidth As Double
    Private mdRESIDENDIAL_RCC As Double
    Private mdCOMMERCIAL_RCC As Double
    Private mdINDUSTRIAL_RCC As Double
    Private mdSPECIAL_RCC As Double
    Private mdExistingBUA As Double
    Private mdPrevSanctionFSIArea As Double

    Public Property SPECIAL_RCC() As Double
        Get
            Return mdSPECIAL_RCC
        End Get
        Set(ByVal Value As Double)
            mdSPECIAL_RCC = Value
        End Set
    End Property

    Public Property INDUSTRIAL_RCC() As Double
        Get
            Return mdINDUSTRIAL_RCC
        End Get
        Set(ByVal Value As Double)
            mdINDUSTRIAL_RCC = Value
        End Set
    End Property

    Public Property COMMERCIAL_RCC() As Double
        Get
            Return mdCOMMERCIAL_RCC
        End Get
        Set(ByVal Value As Double)
            mdCOMMERCIAL_RCC = Value
        End Set
    End Property

    Public Property RESIDENDIAL_RCC() As Double
        Get
            Return mdRESIDENDIAL_RCC
        End Get
        Set(ByVal Value As Double)
            mdRESIDENDIAL_RCC = Value
        End Set
    End Property

    Public Property FloorId() As Long
        Get
            Return mlFloorID
        End Get
        Set(ByVal Value As Long)
            mlFloorID = Value
        End Set
    End Property
    Public Property BuildingId() As Long
        Get
            Return mlBuildingID
        End Get
        Set(ByVal Value As Long)
            mlBuildingID = Value
        End Set
    End Property
    Public Property FloorName() As String
        Get
            Return msFloorName
        End Get
        Set(ByVal Value As String)
            msFloorName = Value
        End Set
    End Property
    Public Property SlabArea() As Double
        Get
            Return mdSlabArea
        End Get
        Set(ByVal Value As Double)
            mdSlabArea = Value
        End Set
    End Property
    Public Property FloorHeight() As Double
        Get
            Return mdFloorHeight
        End Get
        Set(ByVal Value As Double)
            mdFloorHeight = Value
        End Set
    End Property
    Public Property NoOfUnits() As Integer
        Get
            Return miNoOfUnits
        End Get
        Set(ByVal Value As Integer)
            miNoOfUnits = Value
        End Set
    End Property
    Public Property DeleteStatus() As Short
        Get
            Return miDeleteStatus
        End Get
        Set(ByVal Value As Short)
            miDeleteStatus = Value
        End Set
    End Property
    Public Property BuildingUseId() As Long
        Get
            Return mlBuildingUseId
        End Get
        Set(ByVal Value As Long)
            mlBuildingUseId = Value
        End Set
    End Property
    Public Property ACTUALPROPFSIAREA() As Double
        Get
            Return mdACTUALPROPFSIAREA
        End Get
        Set(ByVal Value As Double)
            mdACTUALPROPFSIAREA = Value
        End Set
    End Property

    Public Property EXISTINGFSIAREA() As Double
        Get
            Return mdEXISTINGFSIAREA
        End Get
        Set(ByVal Value As Double)
            mdEXISTINGFSIAREA = Value
        End Set
    End Property

    Public Property FLOORBUA() As Double
        Get
            Return mdFLOORBUA
        End Get
        Set(ByVal Value As Double)
            mdFLOORBUA = Value
        End Set
    End Property

    Public Property IND_BAL_AREA() As String
        Get
            Return msIND_BAL_AREA
        End Get
        Set(ByVal Value As String)
            msIND_BAL_AREA = Value
        End Set
    End Property

    Public Property FloorTypes() As Integer
        Get
            Return miFloorType
        End Get
        Set(ByVal Value As Integer)
            miFloorType = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object, yet the backing field is Integer. A numeric string such as "3" is converted to
    ''' 3, and a non-numeric value throws on set.
    ''' </summary>
    Public Property FloorUse() As Object
        Get
            Return miFloorUse
        End Get
        Set(ByVal Value As Object)
            miFloorUse = Value
        End Set
    End Property

    Public Property FloorSequenceId() As Object
        Get
            Return miFloorSequenceId
        End Get
        Set(ByVal Value As Object)
            miFloorSequenceId = Value
        End Set
    End Property

    Public Property FloorParking() As Double
        Get
            Return mdFloorParking
        End Get
        Set(ByVal Value As Double)
            mdFloorParking = Value
        End Set
    End Property

    ''' <summary>
    ''' Widens the Short field on get and narrows on set, so only values from -32768 to 32767 can be
    ''' held.
    ''' </summary>
    Public Property IsFloorExists() As Integer
        Get
            Return miIsFloorExists
        End Get
        Set(ByVal Value As Integer)
            miIsFloorExists = Value
        End Set
    End Property

    Public Property ComnStairWidth() As Double
        Get
            Return mdComnStairWidth
        End Get
        Set(ByVal Value As Double)
            mdComnStairWidth = Value
        End Set
    End Property

    Public Property FireStairWidth() As Double
        Get
            Return mdFireStairWidth
        End Get
        Set(ByVal Value As Double)
            mdFireStairWidth = Value
        End Set
    End Property

    Public Property ExistingBUA() As Double
        Get
            Return mdExistingBUA
        End Get
        Set(ByVal Value As Double)
            mdExistingBUA = Value
        End Set
    End Property
    Public Property PrevSanctionFSIArea() As Double
        Get
            Return mdPrevSanctionFSIArea
        End Get
        Set(ByVal Value As Double)
            mdPrevSanctionFSIArea = Value
        End Set
    End Property
    ''' <summary>
    ''' Inserts the current field values as a new row and stores the value returned by AddData in
    ''' FloorId before returning it. On any exception FloorId is set to -1, the error is logged and
    ''' the transaction is rolled back. The function then ends without a Return, so callers should
    ''' read FloorId to detect the failure.
    ''' </summary>
    Public Function SaveSanctionFloors()
        Dim blnIsSaved As Boolean
        Dim sql As New System.Text.StringBuilder
        Dim sqlw As New System.Text.StringBuilder
        Try
            sql.Append("Insert Into B_SanctionFloors ").Append(" (BuildingId, FloorName, SlabArea,FloorHeight, NoOfUnits, DeleteStatus,BuildingUseId, ACTUALPROPFSIAREA,") _
            .Append(" EXISTINGFSIAREA, FLOORBUA, IND_BAL_AREA, FloorType, FloorUse, FloorSequenceId , FloorParking,IsFloorExists, ComnStairWidth, " _
            & " FireStairWidth,RESIDENDIAL_RCC,COMMERCIAL_RCC,INDUSTRIAL_RCC,SPECIAL_RCC, ExistingBUA, PrevSanctionFSIArea )") _
            .Append(" Values (")

            ' Values must follow exactly the order of the column list above. A missing or extra
            ' comma shifts every later value into the wrong column or breaks the statement.
            sql.Append(mlBuildingID & "," _
            & RALNETEC.DataAccess.clsFunctions.GetQuote(msFloorName) _
            & "," & mdSlabArea & "," & mdFloorHeight & "," & miNoOfUnits & "," & miDeleteStatus & ",")
            ' Any id of 0 or less becomes SQL NULL. For example BuildingUseId 0 is inserted as
            ' NULL and reads back as 0 through the Isnull in the select methods.
            If mlBuildingUseId > 0 Then
                sql.Append(mlBuildingUseId).Append(",")
            Else
                sql.Append("NULL").Append(",")
            End If

            ' ExistingBUA and PrevSanctionFSIArea are read through their properties here; they
            ' return the same fields as the other values.
            sql.Append(mdACTUALPROPFSIAREA & "," _
            & mdEXISTINGFSIAREA & "," & mdFLOORBUA & "," & RALNETEC.DataAccess.clsFunctions.GetQuote(msIND_BAL_AREA) & "," _
            & miFloorType & "," & miFloorUse & "," _
            & miFloorSequenceId & "," & mdFloorParking & "," & miIsFloorExists & "," & mdComnStairWidth & "," _
            & mdFireStairWidth & "," & mdRESIDENDIAL_RCC & "," & mdCOMMERCIAL_RCC & "," & mdINDUSTRIAL_RCC _
            & "," & mdSPECIAL_RCC & "," & ExistingBUA & "," & PrevSanctionFSIArea _
            & ")")
            ' The flag returned by BeginTrans is kept and passed to CommitTrans or RollBackTrans
            ' so that both use the outcome of the same begin.
            blnIsSaved = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The new row's id comes from AddData's return value and overwrites any FloorId the
            ' object already had.
            mlFloorID = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(sql.ToString, "B_SanctionFloor", "TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(blnIsSaved, "TCDataSource")
            Return mlFloorID

        Catch ex As Exception
            ' -1 marks a failed save in FloorId; a successful save leaves whatever id AddData
            ' returned.
            mlFloorID = -1
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionFloor", "SaveSanctionFloors", ex.Message)
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(blnIsSaved, "TCDataSource")
        Finally
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Used in the shown code only to choose between the two queries in GetTotalFloorBuiltUpArea.
    ''' It is not compared with the FloorType column, which the FloorTypes property carries.
    ''' </summary>
    Public Enum FloorType
        GroundFloor = 1
        UpperFloor = 2
    End Enum

    ''' <summary>
    ''' Loads one floor by id into this instance. If no row matches, FloorId is set to 0 and every
    ''' other field keeps its previous value, so callers test FloorId after the call. Errors are
    ''' logged and not rethrown.
    ''' </summary>
    Public Function GetFloorDetailsById(ByVal plFloorID As Long, Optional ByVal miStatus As enBuildStatus = enBuildStatus.All)
        Dim lDs As DataSet
        Dim sql As New System.Text.StringBuilder
        Try
            sql.Append(" Select   ") _
            .Append(" BuildingId, FloorId, FloorName, SlabArea, FloorHeight, NoOfUnits , DeleteStatus, ") _
            .Append(" Isnull(BuildingUseId,0) as BuildingUseId, ACTUALPROPFSIAREA, EXISTINGFSIAREA, FLOORBUA, ") _
            .Append(" IND_BAL_AREA, FloorType, FloorUse, FloorSequenceId, FloorParking,IsFloorExists, ComnStairWidth,  ") _
            .Append(" FireStairWidth,RESIDENDIAL_RCC,COMMERCIAL_RCC,INDUSTRIAL_RCC,SPECIAL_RCC, ExistingBUA, PrevSanctionFSIArea  ") _
            .Append(" From B_SanctionFloors  ")
            sql.Append(" WHERE  FloorId = ").Append(plFloorID)
            ' enBuildStatus.All omits the status filter; any other value is appended as its
            ' number, so a deleted-status value returns only rows carrying that status.
            If miStatus <> enBuildStatus.All Then
                sql.Append(" And DeleteStatus=").Append(miStatus)
            End If
            lDs = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sql.ToString, , , "TCDataSource")
            ' Only the first row is used, which is enough because FloorId selects at most one
            ' floor.
            If lDs.Tables(0).Rows.Count <> 0 Then
                Ini_FloorDetails(lDs.Tables(0).Rows(0))
            Else
                ' Zero signals "not found" to the caller, since a stored floor never has FloorId 0
                ' here.
                mlFloorID = 0
            End If
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionFloors", "GetFloorDetailsById", ex.Message)
        Finally
            If lDs IsNot Nothing Then lDs.Dispose()
            lDs = Nothing
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies one result row into the properties by column name, so the row must contain every
    ''' column listed in the selects above. BuildingUseId is not copied, even though both selects
    ''' return it.
    ''' </summary>
    Friend Sub Ini_FloorDetails(ByVal pyDataRow As DataRow)
        ' A DBNull in any of these columns cannot convert to the numeric or String properties and
        ' raises an exception, which the calling method catches and logs.
        BuildingId = pyDataRow("BuildingId")
        FloorId = pyDataRow("FloorId")
        FloorName = pyDataRow("FloorName")
        SlabArea = pyDataRow("SlabArea")
        FloorHeight = pyDataRow("FloorHeight")
        NoOfUnits = pyDataRow("NoOfUnits")
        DeleteStatus = pyDataRow("DeleteStatus")
        ACTUALPROPFSIAREA = pyDataRow("ACTUALPROPFSIAREA")
        EXISTINGFSIAREA = pyDataRow("EXISTINGFSIAREA")
        FLOORBUA = pyDataRow("FLOORBUA")
        IND_BAL_AREA = pyDataRow("IND_BAL_AREA")
        ' The column is FloorType, but the property is FloorTypes, because FloorType is already
        ' the name of the nested enum.
        FloorTypes = pyDataRow("FloorType")
        FloorUse = pyDataRow("FloorUse")
        FloorSequenceId = pyDataRow("FloorSequenceId")
        FloorParking = pyDataRow("FloorParking")
        IsFloorExists = pyDataRow("IsFloorExists")
        ComnStairWidth = pyDataRow("ComnStairWidth")
        FireStairWidth = pyDataRow("FireStairWidth")
        RESIDENDIAL_RCC = pyDataRow("RESIDENDIAL_RCC")
        COMMERCIAL_RCC = pyDataRow("COMMERCIAL_RCC")
        INDUSTRIAL_RCC = pyDataRow("INDUSTRIAL_RCC")
        SPECIAL_RCC = pyDataRow("SPECIAL_RCC")

        ExistingBUA = pyDataRow("ExistingBUA")
        PrevSanctionFSIArea = pyDataRow("PrevSanctionFSIArea")

    End Sub

    ''' <summary>
    ''' Returns all floors of one building as a DataSet, optionally filtered by delete status and by
    ''' a comma-separated list of building use ids, ordered by FloorId. On error the failure is
    ''' logged and Nothing is returned.
    ''' </summary>
    Public Function GetBuildingFloors(ByVal plBuildingId As Long, Optional ByVal miStatus As enBuildStatus = enBuildStatus.All, Optional ByVal psBuildingUseId As String = "", Optional ByVal msSortBy As String = "Asc") As DataSet
        Dim lDs As DataSet
        Dim sql As New System.Text.StringBuilder
        Try
            sql.Append(" Select  ") _
            .Append(" BuildingId, FloorId, FloorName, SlabArea, FloorHeight, NoOfUnits, DeleteStatus, ") _
            .Append(" Isnull(BuildingUseId,0) as BuildingUseId, ACTUALPROPFSIAREA, EXISTINGFSIAREA, FLOORBUA,") _
            .Append(" IND_BAL_AREA, FloorType, FloorUse, FloorSequenceId, FloorParking ,IsFloorExists, ComnStairWidth ,") _
            .Append(" FireStairWidth,RESIDENDIAL_RCC,COMMERCIAL_RCC,INDUSTRIAL_RCC,SPECIAL_RCC, ExistingBUA, PrevSanctionFSIArea ") _
            .Append(" From B_SanctionFloors  ")
            sql.Append(" WHERE  BuildingId = ").Append(plBuildingId)
            If miStatus <> enBuildStatus.All Then
                sql.Append(" And DeleteStatus=").Append(miStatus)
            End If
            ' A blank or whitespace-only list applies no use filter. Otherwise the list is cleaned
            ' by SafeIdList first, so "2, 5" becomes IN (2,5).
            If Trim(psBuildingUseId) <> "" Then
                sql.Append(" And BuildingUseId IN (").Append(SafeIdList(psBuildingUseId)).Append(")")
            End If
            ' Only a trimmed, case-insensitive "DESC" gives descending order. Any other text,
            ' including an empty string, falls back to ascending, so no caller text enters the
            ' ORDER BY.
            sql.Append(" Order By FloorId ").Append(If(UCase(Trim(msSortBy)) = "DESC", "Desc", "Asc"))
            lDs = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sql.ToString, , , "TCDataSource")
            Return lDs
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionFloors", "GetFloorDetails", ex.Message)
        Finally
            If lDs IsNot Nothing Then lDs.Dispose()
            lDs = Nothing
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns a comma-separated string into a list of whole numbers for an SQL IN clause. Items that
    ''' do not parse as Long are dropped, and parsed items are written back in canonical form. For
    ''' example " 3, x,07" yields "3,7".
    ''' </summary>
    Private Function SafeIdList(ByVal psList As String) As String
        Dim lsItems As New List(Of String)
        Dim lValue As Long
        For Each lsItem As String In Split(psList, ",")
            ' Trim lets spaces around commas pass, while an empty item between two commas fails
            ' TryParse and is skipped.
            If Long.TryParse(Trim(lsItem), lValue) Then lsItems.Add(lValue.ToString)
        Next
        ' With nothing valid left, the clause becomes IN (NULL), which matches no rows. So a list
        ' of only bad items narrows the query to nothing instead of producing broken SQL.
        If lsItems.Count = 0 Then Return "NULL"
        Return String.Join(",", lsItems.ToArray)
    End Function

    ''' <summary>
    ''' Returns the FloorCount column from the first row produced by the database function
    ''' getNoOfFloorsCount for the given proposal. If the query fails or returns no row, the error
    ''' is logged and the function returns 0, the default for Integer.
    ''' </summary>
    Public Function GetMaxFloorsOfBuilding(ByVal iProposlaId As Int32) As Integer
        Try
            Dim lsSql As String
            ' DBUser is placed directly before the function name to qualify it, so it must end in
            ' whatever separator the database expects.
            lsSql = " Select " & RALNETEC.DataAccess.clsDataAccessFunctions.DBUser & "getNoOfFloorsCount(" & iProposlaId & ") as FloorCount "
            Dim lDs As DataSet
            lDs = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")
            Dim iCount As Integer
            iCount = lDs.Tables(0).Rows(0).Item("FloorCount")
            Return iCount
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionFloors", "GetMaxFloorsOfBuilding", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the floors of one building, optionally only those whose FloorType is in a
    ''' comma-separated list. On error it logs and returns 0.
    ''' </summary>
    Public Function GetBuildingFloorCount(ByVal iBId As Int32, Optional ByVal psFloorType As String = "") As Integer
        Try
            Dim sqlstr As String

            ' The inner join means floors whose BuildingId has no row in B_SanctionBuildings are
            ' not counted.
            sqlstr = "Select Count(F.FloorId) as FloorCount from B_SanctionFloors F " & _
                            " Inner Join B_SanctionBuildings B On B.BuildingId=F.BuildingId " & _
                            "Where B.BuildingId=" & iBId
            ' An empty psFloorType counts every type. "1,2" counts both types, and a list with no
            ' valid number counts nothing because of IN (NULL).
            If Trim(psFloorType) <> "" Then
                sqlstr = sqlstr & " And FloorType In (" & SafeIdList(psFloorType) & ")"
            End If
            Dim objDs As DataSet
            objDs = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sqlstr, "", Nothing, "TCDataSource")
            If objDs.Tables(0).Rows.Count > 0 Then
                Return objDs.Tables(0).Rows(0).Item("FloorCount")
            Else
                Return 0
            End If
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionFloors", "GetfBuildingFloorCount", ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Overwrites the row matching FloorId with the current field values. Unlike the save and
    ''' delete methods, it runs without a transaction and rethrows after logging, so the caller sees
    ''' the failure.
    ''' </summary>
    Public Function UpdateBuildingFloor()
        Dim sql As New System.Text.StringBuilder
        Try
            ' BuildingUseId, ComnStairWidth and FireStairWidth are not part of this SET list, so
            ' changing those properties alters the stored row only through SaveSanctionFloors.
            sql.Append(" UPDate B_SanctionFloors set  ") _
            .Append(" BuildingId = ").Append(mlBuildingID).Append(",") _
            .Append(" FloorName = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msFloorName)).Append(",") _
            .Append(" SlabArea = ").Append(mdSlabArea).Append(",") _
            .Append(" FloorHeight = ").Append(mdFloorHeight).Append(",") _
            .Append(" NoOfUnits = ").Append(miNoOfUnits).Append(",") _
            .Append(" ACTUALPROPFSIAREA = ").Append(mdACTUALPROPFSIAREA).Append(",") _
            .Append(" EXISTINGFSIAREA = ").Append(mdEXISTINGFSIAREA).Append(",") _
            .Append(" FLOORBUA = ").Append(mdFLOORBUA).Append(",") _
            .Append(" IND_BAL_AREA = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msIND_BAL_AREA)).Append(",") _
            .Append(" FloorType = ").Append(miFloorType).Append(",") _
            .Append(" FloorUse = ").Append(miFloorUse).Append(",") _
            .Append(" FloorSequenceId = ").Append(miFloorSequenceId).Append(",") _
            .Append(" FloorParking = ").Append(mdFloorParking).Append(",") _
            .Append(" IsFloorExists = ").Append(miIsFloorExists).Append(",") _
            .Append(" RESIDENDIAL_RCC = ").Append(mdRESIDENDIAL_RCC).Append(",") _
            .Append(" COMMERCIAL_RCC = ").Append(mdCOMMERCIAL_RCC).Append(",") _
            .Append(" INDUSTRIAL_RCC = ").Append(mdINDUSTRIAL_RCC).Append(",") _
            .Append(" SPECIAL_RCC = ").Append(mdSPECIAL_RCC).Append(",") _
            .Append(" ExistingBUA = ").Append(ExistingBUA).Append(",") _
            .Append(" PrevSanctionFSIArea = ").Append(PrevSanctionFSIArea).Append(",") _
            .Append(" DeleteStatus = ").Append(miDeleteStatus)

            ' FloorId must already hold the stored id, for example after a save or a successful
            ' GetFloorDetailsById. With 0 or -1 no row matches and nothing is updated.
            sql.Append(" where FloorId = ").Append(FloorId)
            RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(sql.ToString, "TCDataSource")
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionFloor", "UpdateBuildingFloor", ex.Message)
            Throw ex
        Finally
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets NoOfUnits to the number of B_SanctionUnits rows for the floor, so a floor with no units
    ''' gets 0. Only the database is changed; the NoOfUnits field of this instance is not refreshed.
    ''' </summary>
    Public Function UpdateFloorUnits(ByVal piFloorId As Integer)
        Dim sSql As String
        Try
            ' The count subquery and the target row use the same id, so the stored count always
            ' reflects the units table at the moment of the update.
            sSql = " UPDate B_SanctionFloors Set NoOfUnits= (Select Count(*) From B_SanctionUnits Where FloorId=" & piFloorId & ") Where FloorId=" & piFloorId
            RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(sSql, "TCDataSource")
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionFloor", "UpdateFloorUnits", ex.Message)
            Throw ex
        Finally
            sSql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Removes the floor row itself rather than marking DeleteStatus. Errors are logged and the
    ''' transaction is rolled back, but nothing is rethrown or returned to signal the failure.
    ''' </summary>
    Public Function DeleteFloors(ByVal plFloorID As Long, Optional ByVal plBuildingId As Long = 0)
        Dim blnIsSaved As Boolean
        Dim sSql As String
        Try
            blnIsSaved = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            sSql = "Delete From B_SanctionFloors where FloorId = " & plFloorID
            ' A positive building id adds a guard, so the row is deleted only if it belongs to
            ' that building. For example, floor 10 and building 3 give "... FloorId = 10 And
            ' BuildingId=3", and a mismatch deletes nothing.
            If plBuildingId > 0 Then
                sSql = sSql & " And BuildingId=" & plBuildingId
            End If
            RALNETEC.DataAccess.clsDataAccessFunctions.DeleteData(sSql.ToString, "TCDataSource")
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(blnIsSaved, "TCDataSource")

        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionFloors", "DeleteFloors", ex.Message)
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(blnIsSaved, "TCDataSource")
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns SUM(FloorBUA) minus SUM(EXISTINGFSIAREA) over every floor of the proposal's plots
    ''' with the given IsCheckBy value. Floors are split by FloorName into the ground, parking,
    ''' cellar and basement group or the rest. For example, two ground floors with FloorBUA 100 and
    ''' 80 and EXISTINGFSIAREA 30 and 0 give 150.
    ''' </summary>
    Public Function GetTotalFloorBuiltUpArea(ByVal iProposlaId As Integer, ByVal piIscheckBy As Short, ByVal penFloorType As FloorType) As Double
        Dim sSql As String
        Try
            ' Matching is on the exact stored floor name text, so a floor named outside this list,
            ' or spelled differently, always counts as an upper floor.
            If penFloorType = FloorType.GroundFloor Then
                sSql = "Select Isnull((SUM(FloorBUA) - SUM(EXISTINGFSIAREA)),0) As TotalArea" _
               & "  From B_SanctionFloors BF " _
               & " Inner Join B_SanctionBuildings B On BF.BuildingId=B.BuildingId" _
               & " Inner Join B_SanctionPlots P On P.PlotId=B.PlotId" _
               & " Where BF.FloorName IN ('GROUND FLOOR', 'GROUND AND PARKING FLOOR', 'PARKING FLOOR', 'CELLAR FLOOR', 'BASEMENT FLOOR', 'BASEMENT FIFTH FLOOR', 'BASEMENT FOURTH FLOOR', 'BASEMENT THIRD FLOOR', 'BASEMENT SECOND FLOOR' , 'BASEMENT FIRST FLOOR' ) And" _
               & " P.IsCheckBy=" & piIscheckBy & " And P.ProposalId=" & iProposlaId

            ElseIf penFloorType = FloorType.UpperFloor Then
                ' The same name list negated, so for any proposal the two branches together cover
                ' each floor exactly once.
                sSql = "Select Isnull((SUM(FloorBUA) - SUM(EXISTINGFSIAREA)),0) As TotalArea" _
                   & "  From B_SanctionFloors BF " _
                   & " Inner Join B_SanctionBuildings B On BF.BuildingId=B.BuildingId" _
                   & " Inner Join B_SanctionPlots P On P.PlotId=B.PlotId" _
                   & " Where BF.FloorName Not In ('GROUND FLOOR', 'GROUND AND PARKING FLOOR', 'PARKING FLOOR', 'CELLAR FLOOR', 'BASEMENT FLOOR', 'BASEMENT FIFTH FLOOR', 'BASEMENT FOURTH FLOOR', 'BASEMENT THIRD FLOOR', 'BASEMENT SECOND FLOOR' , 'BASEMENT FIRST FLOOR' ) " _
                   & " And P.IsCheckBy = " & piIscheckBy & " And P.ProposalId = " & iProposlaId
            End If
            Dim objDs As DataSet
            objDs = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sSql, , , "TCDataSource")
            ' Isnull turns an empty sum into 0, so a proposal with no matching floors returns 0
            ' rather than raising on a DBNull.
            Return objDs.Tables(0).Rows(0).Item("TotalArea")
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionFloors", "GetTotalFloorBuiltUpArea", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums SlabArea over all floors of the proposal's plots with the given IsCheckBy value. A
    ''' positive piBuildingId limits the sum to that building, and no matching floors yields 0
    ''' through Isnull. On error it logs and returns 0.
    ''' </summary>
    Public Function GetTotalFloorSlabArea(ByVal iProposlaId As Integer, ByVal piIscheckBy As Short, Optional ByVal piBuildingId As Integer = 0) As Double
        Dim sSql As String
        Try
            sSql = "Select Isnull((SUM(SlabArea)),0) As TotalSlabArea" _
           & "  From B_SanctionFloors BF " _
           & " Inner Join B_SanctionBuildings B On BF.BuildingId=B.BuildingId" _
           & " Inner Join B_SanctionPlots P On P.PlotId=B.PlotId" _
           & " Where P.IsCheckBy=" & piIscheckBy & " And P.ProposalId=" & iProposlaId
            ' The default of 0 means every building of the proposal; for example, building ids 4
            ' and 5 with slab areas 200 and 150 total 350 unless one is chosen here.
            If piBuildingId > 0 Then
                sSql = sSql & " And B.BuildingId=" & piBuildingId
            End If
            Dim objDs As DataSet
            objDs = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sSql, , , "TCDataSource")
            Return objDs.Tables(0).Rows(0).Item("TotalSlabArea")

        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionFloors", "GetTotalFloorSlabArea", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts one building's floors whose FloorType is in the given list. Unlike
    ''' GetBuildingFloorCount, the list is required and there is no join to B_SanctionBuildings.
    ''' </summary>
    Public Function GetFloorcounttypewise(ByVal iBId As Int32, ByVal floortype As String) As Integer
        Try
            Dim sqlstr As String
            ' An empty or fully invalid type list becomes IN (NULL), so the count is 0 rather than
            ' the building's total.
            sqlstr = "Select Count(F.FloorId) as FloorCount from B_SanctionFloors F Where FloorType in (" & SafeIdList(floortype) & ") " & " AND BuildingId=" & iBId
            Dim objDs As DataSet
            objDs = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sqlstr, "", Nothing, "TCDataSource")
            If objDs.Tables(0).Rows.Count > 0 Then
                Return objDs.Tables(0).Rows(0).Item("FloorCount")
            Else
                Return 0
            End If
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionFloors", "GetfBuildingFloorCount", ex.Message)

        End Try
    End Function
End Class
