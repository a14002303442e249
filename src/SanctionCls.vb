' Maps three database tables onto classes whose properties mirror the columns. Each class builds
' its SQL text by joining property values into strings and runs it through shared data-access
' helpers. B_SancUnitStruct and B_SancUnitSerTrack use the helpers' default connection, while
' B_SanctionUnits names the TCDataSource connection on every call. Records are loaded by an
' Init-style routine that copies one DataRow into the fields, so a fetch must happen before Update
' reflects stored values. The returned ID of an insert becomes the key that later Update and
' Delete statements filter on.
Imports System
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports RALNETEC.DataAccess

#Region "Sanction"

#End Region

#Region "Sanction Units Struture"
''' <summary>
''' A project's unit structure where each row can point to a parent unit; the parent and unit-type
''' values together describe nesting such as plot, building, floor and tenement.
''' </summary>
Public Class B_SancUnitStruct
    Private miID As Integer
    Private miParentUnitID As Integer
    Private miProjectID As Integer
    Private msUnitCode As String = String.Empty
    Private msUnitName As String = String.Empty
    ''' <summary>
    ''' Persisted as its integer value, so the enum numbers below must stay in step with existing
    ''' table data.
    ''' </summary>
    Private menUnitType As enUnitType
    Private miSRCClass As Integer
    Private miSRCType As Integer
    Private miSRCSubType As Integer
    Private msCode As String
    Private miStatus As Integer

    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal Value As Integer)
            miID = Value
        End Set
    End Property

    Public Property ParentUnitID() As Integer
        Get
            Return miParentUnitID
        End Get
        Set(ByVal Value As Integer)
            miParentUnitID = Value
        End Set
    End Property

    Public Property ProjectID() As Integer
        Get
            Return miProjectID
        End Get
        Set(ByVal Value As Integer)
            miProjectID = Value
        End Set
    End Property

    Public Property UnitCode() As String
        Get
            Return msUnitCode
        End Get
        Set(ByVal Value As String)
            msUnitCode = Value
        End Set
    End Property

    Public Property UnitName() As String
        Get
            Return msUnitName
        End Get
        Set(ByVal Value As String)
            msUnitName = Value
        End Set
    End Property

    Public Property UnitType() As enUnitType
        Get
            Return menUnitType
        End Get
        Set(ByVal Value As enUnitType)
            menUnitType = Value
        End Set
    End Property

    Public Property SRCClass() As Integer
        Get
            Return miSRCClass
        End Get
        Set(ByVal Value As Integer)
            miSRCClass = Value
        End Set
    End Property

    Public Property SRCType() As Integer
        Get
            Return miSRCType
        End Get
        Set(ByVal Value As Integer)
            miSRCType = Value
        End Set
    End Property

    Public Property SRCSubType() As Integer
        Get
            Return miSRCSubType
        End Get
        Set(ByVal Value As Integer)
            miSRCSubType = Value
        End Set
    End Property

    Public Property Code() As String
        Get
            Return msCode
        End Get
        Set(ByVal Value As String)
            msCode = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Return miStatus
        End Get
        Set(ByVal Value As Integer)
            miStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts a new row from the current property values and stores the generated key in ID. Call
    ''' it only for new records; Update is the path for rows that already exist.
    ''' </summary>
    Public Function Save() As Boolean
        Dim lsSQL As New StringBuilder

        Try
            lsSQL.Append("INSERT INTO [B_SancUnitStruct]([ParentUnitID],[ProjectID],[UnitCode],[UnitName],[UnitType],[SRCClass],[SRCType],[SRCSubType],[Code],[Status])")
            ' String columns go through GetQuote before being joined into the VALUES list, while
            ' numbers are joined as they are. The enum is written as its GetHashCode, which for an
            ' integer enum is its numeric value, so Floor is stored as 3.
            lsSQL.Append("    VALUES(" & ParentUnitID & "," & ProjectID & "," & GetQuote(UnitCode) & "," & GetQuote(UnitName) & "," & UnitType.GetHashCode & "," & SRCClass & "," & SRCType & "," & SRCSubType & "," & GetQuote(msCode) & "," & miStatus & ")")
            ' AddData receives the table name along with the statement and returns the new row's
            ' key, which becomes this object's ID.
            ID = clsDataAccessFunctions.AddData(lsSQL.ToString, "B_SancUnitStruct")

            ' A key of zero or less is treated as a failed insert, so the caller gets False
            ' without an exception.
            Return ID > 0

        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overwrites every column of the row whose ID matches this object, so the object should first
    ''' be filled by GetMyDetail or Save. Otherwise columns not yet set are written as zero or
    ''' empty.
    ''' </summary>
    Public Function Update() As Boolean
        Dim lsSQL As New StringBuilder

        Try
            lsSQL.Append("UPDATE [B_SancUnitStruct]")
            lsSQL.Append("    SET")
            lsSQL.Append("    ParentUnitID=" & ParentUnitID)
            lsSQL.Append("    ,ProjectID=" & ProjectID)
            lsSQL.Append("    ,UnitCode=" & GetQuote(UnitCode))
            lsSQL.Append("    ,UnitName=" & GetQuote(UnitName))
            lsSQL.Append("    ,UnitType=" & UnitType.GetHashCode)
            lsSQL.Append("    ,SRCClass=" & SRCClass)
            lsSQL.Append("    ,SRCType=" & SRCType)
            lsSQL.Append("    ,SRCSubType=" & SRCSubType)
            lsSQL.Append("    ,Code=" & GetQuote(Code))
            lsSQL.Append("    ,Status=" & Status)
            ' With ID still zero, the WHERE clause matches no row unless the table holds an ID of
            ' 0.
            lsSQL.Append("    WHERE ID=" & ID)

            ' Returns whatever UpdateData reports; this method adds no check of its own.
            Return UpdateData(lsSQL.ToString)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads one row by key into this object through Init. When no row matches, the properties keep
    ''' their previous values, so callers cannot tell a miss from the result alone.
    ''' </summary>
    Public Sub GetMyDetail(ByVal piID As Integer)
        Dim lsSQL As New StringBuilder
        Dim lDataSet As DataSet = Nothing

        Try
            lsSQL.Append("SELECT * FROM B_SancUnitStruct WHERE ID=" & piID)
            lDataSet = GetData(lsSQL.ToString)

            If lDataSet.Tables(0).Rows.Count <> 0 Then Init(lDataSet.Tables(0).Rows(0))
        Finally
            If Not lDataSet Is Nothing Then lDataSet.Dispose()
            lsSQL = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns every unit of a project, optionally narrowed to the children of one parent.
    ''' </summary>
    Public Function GetList(ByVal piProjectID As Integer, Optional ByVal piParentUnitID As Integer = -1) As DataTable
        Dim lsSQL As New StringBuilder
        Dim lDataSet As DataSet = Nothing

        Try
            lsSQL.Append("SELECT * FROM B_SancUnitStruct WHERE ProjectID=" & piProjectID)
            ' Only a positive parent ID filters. The default of -1 and an argument of 0 both
            ' return the whole project, e.g. GetList(5) and GetList(5, 0) give the same rows.
            If piParentUnitID > 0 Then lsSQL.Append("  AND ParentUnitID=" & piParentUnitID)

            lDataSet = GetData(lsSQL.ToString)
            Return lDataSet.Tables(0)
        Finally
            If Not lDataSet Is Nothing Then lDataSet.Dispose()
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies a row into the properties through implicit conversion. A DBNull in any of these
    ''' columns cannot convert to Integer, String or the enum and raises an exception.
    ''' </summary>
    Friend Sub Init(ByVal pyDataRow As DataRow)
        ID = pyDataRow("ID")
        ParentUnitID = pyDataRow("ParentUnitID")
        ProjectID = pyDataRow("ProjectID")
        UnitCode = pyDataRow("UnitCode")
        UnitName = pyDataRow("UnitName")
        ' The stored integer converts back to the enum, so a value of 2 reads as Building.
        UnitType = pyDataRow("UnitType")
        SRCClass = pyDataRow("SRCClass")
        SRCType = pyDataRow("SRCType")
        SRCSubType = pyDataRow("SRCSubType")
        Code = pyDataRow("Code")
        Status = pyDataRow("Status")
    End Sub
#Region " Enumeration "

    ''' <summary>
    ''' The numeric values are what Save and Update write to the UnitType column.
    ''' </summary>
    Public Enum enUnitType
        Plot = 1
        Building = 2
        Floor = 3
        Tenement = 4
    End Enum
#End Region

End Class

''' <summary>
''' A tracking record tied to a unit by UnitID, holding class, type, subtype, a reference ID and a
''' status, all stored as integers.
''' </summary>
Public Class B_SancUnitSerTrack
    Private miID As Integer
    Private miUnitID As Integer
    Private miSERClass As Integer
    Private miSRCType As Integer
    Private miSRCSubType As Integer
    Private miSerRefID As Integer
    Private miSerStatus As Integer

    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal Value As Integer)
            miID = Value
        End Set
    End Property

    Public Property UnitID() As Integer
        Get
            Return miUnitID
        End Get
        Set(ByVal Value As Integer)
            miUnitID = Value
        End Set
    End Property

    Public Property SERClass() As Integer
        Get
            Return miSERClass
        End Get
        Set(ByVal Value As Integer)
            miSERClass = Value
        End Set
    End Property

    Public Property SRCType() As Integer
        Get
            Return miSRCType
        End Get
        Set(ByVal Value As Integer)
            miSRCType = Value
        End Set
    End Property

    Public Property SRCSubType() As Integer
        Get
            Return miSRCSubType
        End Get
        Set(ByVal Value As Integer)
            miSRCSubType = Value
        End Set
    End Property

    Public Property SerRefID() As Integer
        Get
            Return miSerRefID
        End Get
        Set(ByVal Value As Integer)
            miSerRefID = Value
        End Set
    End Property

    Public Property SerStatus() As Integer
        Get
            Return miSerStatus
        End Get
        Set(ByVal Value As Integer)
            miSerStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Every value is numeric, so nothing passes through GetQuote. The generated key from AddData
    ''' becomes ID, and the method returns True only when that key is positive.
    ''' </summary>
    Public Function Save() As Boolean
        Dim lsSQL As New StringBuilder

        Try
            lsSQL.Append("INSERT INTO [B_SancUnitSerTrack]([UnitID],[SERClass],[SRCType],[SRCSubType],[SerRefID],[SerStatus])")
            lsSQL.Append("    VALUES(" & UnitID & "," & SERClass & "," & SRCType & "," & SRCSubType & "," & SerRefID & "," & SerStatus & ")")
            ID = clsDataAccessFunctions.AddData(lsSQL.ToString, "B_SancUnitSerTrack")

            Return ID > 0

        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rewrites all six data columns of the row keyed by ID. The object must already hold that
    ''' row's full state, or its other columns are reset.
    ''' </summary>
    Public Function Update() As Boolean
        Dim lsSQL As New StringBuilder

        Try
            lsSQL.Append("UPDATE [B_SancUnitSerTrack]")
            lsSQL.Append("    SET")
            lsSQL.Append("    UnitID=" & UnitID)
            lsSQL.Append("    ,SERClass=" & SERClass)
            lsSQL.Append("    ,SRCType=" & SRCType)
            lsSQL.Append("    ,SRCSubType=" & SRCSubType)
            lsSQL.Append("    ,SerRefID=" & SerRefID)
            lsSQL.Append("    ,SerStatus=" & SerStatus)
            lsSQL.Append("    WHERE ID=" & ID)

            Return UpdateData(lsSQL.ToString)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills the object from the row with the given key. When no row matches, the properties are
    ''' left untouched.
    ''' </summary>
    Public Sub GetMyDetail(ByVal piID As Integer)
        Dim lsSQL As New StringBuilder
        Dim lDataSet As DataSet = Nothing

        Try
            lsSQL.Append("SELECT * FROM B_SancUnitSerTrack WHERE ID=" & piID)
            lDataSet = GetData(lsSQL.ToString)

            If lDataSet.Tables(0).Rows.Count <> 0 Then Init(lDataSet.Tables(0).Rows(0))
        Finally
            If Not lDataSet Is Nothing Then lDataSet.Dispose()
            lsSQL = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Lists the tracking rows for one unit. Unlike B_SancUnitStruct.GetList, it applies no
    ''' optional filter.
    ''' </summary>
    Public Function GetList(ByVal piUnitID As Integer) As DataTable
        Dim lsSQL As New StringBuilder
        Dim lDataSet As DataSet = Nothing

        Try
            lsSQL.Append("SELECT * FROM B_SancUnitSerTrack WHERE UnitID=" & piUnitID)

            lDataSet = GetData(lsSQL.ToString)
            Return lDataSet.Tables(0)
        Finally
            If Not lDataSet Is Nothing Then lDataSet.Dispose()
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Any DBNull among these columns fails the implicit Integer conversion.
    ''' </summary>
    Friend Sub Init(ByVal pyDataRow As DataRow)
        ID = pyDataRow("ID")
        UnitID = pyDataRow("UnitID")
        SERClass = pyDataRow("SERClass")
        SRCType = pyDataRow("SRCType")
        SRCSubType = pyDataRow("SRCSubType")
        SerRefID = pyDataRow("SerRefID")
        SerStatus = pyDataRow("SerStatus")
    End Sub
End Class

#End Region

#Region "Certificate Units"
''' <summary>
''' Units recorded against a sanction certificate and a floor. Its data calls all go to the
''' TCDataSource connection, and its failures are written to ErrorLog instead of reaching the
''' caller, except in UpdateUnits.
''' </summary>
Public Class B_SanctionUnits

#Region "Class Member Declarations"
    Dim mlUnitId As Long = 0
    Dim mlFloorId As Long = 0
    Dim msUnitNo, msName As String
    Dim mdCarpet_Area As Double = 0
    Dim menType As clsEnums.FlatTypeEnum
    ''' <summary>
    ''' IsUnitExists is exposed as Integer but stored in a Short. Assigning a value outside the
    ''' Short range, e.g. 40000, overflows at the setter.
    ''' </summary>
    Dim miDeleteStatus, miIsUnitExists As Short
    Dim miCertificateId As Integer
    Dim msUnitDetails As String
    Dim menEntityType As clsEnums.enEntityType

    Dim mdUnitBUA As Double
    Dim menUnitType As clsEnums.enUnitTypes
#End Region
#Region "Class Property Declarations"
    Public Property UnitId() As Long
        Get
            UnitId = mlUnitId
        End Get
        Set(ByVal Value As Long)
            mlUnitId = Value
        End Set
    End Property
    Public Property FloorId() As Long
        Get
            FloorId = mlFloorId
        End Get
        Set(ByVal Value As Long)
            mlFloorId = Value
        End Set
    End Property
    Public Property UnitNo() As String
        Get
            UnitNo = msUnitNo
        End Get
        Set(ByVal Value As String)
            msUnitNo = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Name = msName
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property
    Public Property Carpet_Area() As Double
        Get
            Carpet_Area = mdCarpet_Area
        End Get
        Set(ByVal Value As Double)
            mdCarpet_Area = Value
        End Set
    End Property
    Public Property Type() As clsEnums.FlatTypeEnum
        Get
            Type = menType
        End Get
        Set(ByVal Value As clsEnums.FlatTypeEnum)
            menType = Value
        End Set
    End Property
    Public Property DeleteStatus() As Short
        Get
            DeleteStatus = miDeleteStatus
        End Get
        Set(ByVal Value As Short)
            miDeleteStatus = Value
        End Set
    End Property
    Public Property CertificateId() As Integer
        Get
            CertificateId = miCertificateId
        End Get
        Set(ByVal Value As Integer)
            miCertificateId = Value
        End Set
    End Property
    Public Property UnitDetails() As String
        Get
            UnitDetails = msUnitDetails
        End Get
        Set(ByVal Value As String)
            msUnitDetails = Value
        End Set
    End Property
    Public Property IsUnitExists() As Integer
        Get
            IsUnitExists = miIsUnitExists
        End Get
        Set(ByVal Value As Integer)
            miIsUnitExists = Value
        End Set
    End Property
    Public Property EntityType() As clsEnums.enEntityType
        Get
            EntityType = menEntityType
        End Get
        Set(ByVal Value As clsEnums.enEntityType)
            menEntityType = Value
        End Set
    End Property
    Public Property UnitBUA() As Double
        Get
            UnitBUA = mdUnitBUA
        End Get
        Set(ByVal Value As Double)
            mdUnitBUA = Value
        End Set
    End Property
    Public Property UnitType() As clsEnums.enUnitTypes
        Get
            UnitType = menUnitType
        End Get
        Set(ByVal Value As clsEnums.enUnitTypes)
            menUnitType = Value
        End Set
    End Property

#End Region

#Region " Public Functions & Methods"
    ''' <summary>
    ''' Declared without a return type, so it returns Object: either the new UnitId or 0.
    ''' </summary>
    Public Function SaveSanctionUnits()

        Dim lbTransStarted As Boolean
        Dim lsSQL As String
        Dim leException As Exception

        Try
            ' The insert runs between BeginTrans and CommitTrans; the error path rolls back. Both
            ' pass the flag BeginTrans returned, so a caller's open transaction is left to the caller.
            lbTransStarted = BeginTrans("TCDataSource")
            lsSQL = "INSERT INTO B_SanctionUnits(FloorId, UnitNo, Name, Type, Carpet_Area, DeleteStatus, CertificateId, UnitDetails,IsUnitExists, EntityType, UnitBUA, UnitType "
            lsSQL = lsSQL & ")" & vbCrLf & "VALUES (" & mlFloorId & "," & GetQuote(msUnitNo) & "," & GetQuote(msName) & ","
            ' Type is passed through GetQuote like the string fields. The two enum-typed columns,
            ' EntityType and UnitType, are written as their numeric GetHashCode values.
            lsSQL = lsSQL & GetQuote(menType) & "," & mdCarpet_Area & "," & miDeleteStatus & "," & miCertificateId & "," & GetQuote(msUnitDetails) & "," & miIsUnitExists & "," & menEntityType.GetHashCode & "," & UnitBUA & "," & UnitType.GetHashCode & ")"
            ' The key AddData returns is stored in mlUnitId, so the UnitId property reflects the
            ' new row after a successful save.
            mlUnitId = AddData(lsSQL, "B_SanctionUnits", "TCDataSource")
            CommitTrans(lbTransStarted, "TCDataSource")
            Return mlUnitId

        Catch leException
            RollBackTrans(lbTransStarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionUnits", "SaveSanctionUnits", leException.Message)
            ' Any failure, whether in building the SQL, inserting or committing, ends here after
            ' logging. A caller sees only the 0 result and must test for it.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Loads one unit into this object's fields. Nothing is returned; callers read the properties
    ''' afterwards.
    ''' </summary>
    Public Function GetUnits(ByVal piUnitID As Integer)
        Dim lsSQL As String
        Dim lDataSet As DataSet
        Dim lleException As Exception

        Try
            lsSQL = "Select UnitId, FloorId, UnitNo, Name, Type, Carpet_Area, DeleteStatus,CertificateId, UnitDetails,IsUnitExists, EntityType, UnitBUA, UnitType  "
            lsSQL = lsSQL & " From B_SanctionUnits where UnitID = " & piUnitID

            lDataSet = GetData(lsSQL, , , "TCDataSource")
            If lDataSet.Tables(0).Rows.Count > 0 Then
                Ini_FlatDetails(lDataSet.Tables(0).Rows(0))
            Else
                ' Only the key is cleared on a miss, so the other fields keep values from any
                ' earlier load. Testing UnitId for 0 is the way to detect a missing unit.
                mlUnitId = 0
            End If
        Catch lleException
            ' Exceptions, including a DBNull in a column, are logged and swallowed, so a failed
            ' load leaves the object partly filled.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionUnits", "GetUnits", lleException.Message)
        End Try
    End Function

    ''' <summary>
    ''' The UnitID column is read although the SELECT names it UnitId; DataRow falls back to a
    ''' case-insensitive match when there is no exact one. DBNull in any column stops the copy with
    ''' an exception.
    ''' </summary>
    Friend Sub Ini_FlatDetails(ByVal pyDataRow As DataRow)
        mlUnitId = pyDataRow("UnitID")
        mlFloorId = pyDataRow("FloorId")
        msUnitNo = pyDataRow("UnitNo")
        msName = pyDataRow("Name")
        menType = pyDataRow("Type")
        mdCarpet_Area = pyDataRow("Carpet_Area")
        miDeleteStatus = pyDataRow("DeleteStatus")
        miCertificateId = pyDataRow("CertificateId")
        msUnitDetails = pyDataRow("UnitDetails")
        miIsUnitExists = pyDataRow("IsUnitExists")
        menEntityType = pyDataRow("EntityType")
        mdUnitBUA = pyDataRow("UnitBUA")
        menUnitType = pyDataRow("UnitType")
    End Sub

    ''' <summary>
    ''' Returns the raw DataSet of units for a floor instead of filling this object.
    ''' </summary>
    Public Function GetUnitsOnFloor(ByVal piFloorID As Integer) As DataSet
        Dim lsSQL As String
        Dim lleException As Exception

        Try
            lsSQL = "Select UnitId, FloorId, UnitNo, Name, Type, Carpet_Area, DeleteStatus, CertificateId, UnitDetails,IsUnitExists, EntityType, UnitBUA, UnitType  "
            lsSQL = lsSQL & " from B_SanctionUnits where FloorId = " & piFloorID
            ' If GetData throws, the error is logged and the function ends without a Return, so
            ' the caller receives Nothing and must check for it.
            Return GetData(lsSQL, , , "TCDataSource")

        Catch lleException
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionUnits", "GetUnitsOnFloor", lleException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same contract as GetUnitsOnFloor, filtered by certificate: a DataSet on success and Nothing
    ''' after a logged error.
    ''' </summary>
    Public Function GetUnitsByCertificateId(ByVal piCertificateId As Integer) As DataSet
        Dim lsSQL As String
        Dim lleException As Exception

        Try
            lsSQL = "Select UnitId, FloorId, UnitNo, Name, Type, Carpet_Area, DeleteStatus, CertificateId, UnitDetails,IsUnitExists, EntityType, UnitBUA, UnitType  "
            lsSQL = lsSQL & " From B_SanctionUnits where CertificateId = " & piCertificateId
            Return GetData(lsSQL, , , "TCDataSource")

        Catch lleException
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionUnits", "GetUnitsByCertificateId", lleException.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resolves a floor's key from its plot, building name and floor name by joining floors to
    ''' their buildings.
    ''' </summary>
    Public Function GetFloorId(ByVal piPlotID As Integer, ByVal psBuildingNams As String, ByVal psFloorName As String) As Integer
        Dim lsSQL As New System.Text.StringBuilder
        Dim liFloorId As Integer

        Try
            lsSQL.Append(" Select FloorId From B_SanctionFloors PF Inner Join B_SanctionBuildings PB on PF.BuildingId= PB.BuildingId ")
            lsSQL.Append(" WHERE  PB.PlotID = ").Append(piPlotID)
            lsSQL.Append(" AND PB.Name = ").Append(GetQuote(psBuildingNams))
            lsSQL.Append(" AND PF.FloorName = ").Append(GetQuote(psFloorName))
            ' GetValue supplies a single value from the query, which is converted to Integer when
            ' assigned.
            liFloorId = GetValue(lsSQL.ToString, "TCDataSource")
            Return liFloorId
        Catch lleException As Exception
            ' After a logged failure the function falls through and returns the Integer default,
            ' 0.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionUnits", "GetFloorId", lleException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes every column except FloorId and UnitId, so a unit cannot be moved to another floor
    ''' through this method.
    ''' </summary>
    Public Function UpdateUnits()
        Dim lsSQL As New System.Text.StringBuilder

        Try
            lsSQL.Append(" UPDate B_SanctionUnits set  ").Append(" UnitNo = ").Append(GetQuote(msUnitNo)).Append(",") _
                .Append(" Name = ").Append(GetQuote(msName)).Append(",") _
                .Append(" Type = ").Append(menType).Append(",") _
                .Append(" Carpet_Area = ").Append(mdCarpet_Area).Append(",") _
                .Append(" CertificateId = ").Append(miCertificateId).Append(",") _
                .Append(" UnitDetails = ").Append(GetQuote(msUnitDetails)).Append(",") _
                .Append(" IsUnitExists = ").Append(miIsUnitExists).Append(",") _
                .Append(" EntityType = ").Append(menEntityType.GetHashCode).Append(",") _
                .Append(" UnitBUA = ").Append(UnitBUA).Append(",") _
                .Append(" UnitType = ").Append(UnitType.GetHashCode).Append(",") _
                .Append(" DeleteStatus = ").Append(GetQuote(miDeleteStatus))
            ' Targets the row whose key is in UnitId, so the object must carry a loaded or saved
            ' key.
            lsSQL.Append(" where UnitId = ").Append(UnitId)

            ' The result of UpdateData is discarded, and the function returns Nothing either way.
            UpdateData(lsSQL.ToString, "TCDataSource")


        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionUnits", "UpdateUnits", ex.Message)
            ' Unlike the other methods of this class, the error is logged and then passed back up
            ' to the caller.
            Throw ex
        Finally
            lsSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deletes a unit by key, optionally only if it also sits on the given floor.
    ''' </summary>
    Public Function DeleteUnits(ByVal plUnitID As Int64, Optional ByVal plFloorId As Int64 = 0)
        Dim lbTransStarted As Boolean
        Dim lsSQL As String
        Dim leException As Exception
        Try
            ' BeginTrans, CommitTrans and RollBackTrans name TCDataSource, the same connection
            ' DeleteData uses.
            lbTransStarted = BeginTrans("TCDataSource")
            lsSQL = "Delete From B_SanctionUnits where UnitId = " & plUnitID
            ' Only a positive floor ID adds the extra condition. With the default of 0 the unit is
            ' deleted whatever floor it is on, e.g. DeleteUnits(12) versus DeleteUnits(12, 4).
            If plFloorId > 0 Then
                lsSQL &= " And FloorId=" & plFloorId
            End If
            ' When a floor ID is given and does not match the unit's floor, no row is deleted and
            ' no error is raised.
            DeleteData(lsSQL.ToString, "TCDataSource")
            ' Both the commit and the rollback on the error path pass the flag that BeginTrans returned.
            CommitTrans(lbTransStarted, "TCDataSource")
        Catch leException
            ' The error is logged before the rollback and is not rethrown, so callers get no
            ' signal that the delete failed.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionUnits", "DeleteUnits", leException.Message)
            RollBackTrans(lbTransStarted, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try

    End Function

#End Region


End Class
#End Region
