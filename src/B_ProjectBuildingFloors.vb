Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
''' <summary>
''' Holds one floor row of B_ProjectBuildingFloors and runs its insert, load, update and delete
''' against the "TCDataSource" connection, plus proposal-wide slab-area totals; the instance methods
''' read and write the private fields below, so load or set them before calling Save or Update.
''' </summary>
Public Class B_ProjectBuildingFloors

#Region "Properties"
    ''' <summary>
    ''' Key of the row; Save fills it from the value AddData returns, GetDetailByFloorId sets it to
    ''' 0 when nothing is found, and Update and the delete use it in their Where clause.
    ''' </summary>
    Private miFloorId As Integer
    Private miBuildingId As Integer
    Private msFloorName As String
    ''' <summary>
    ''' Written to SQL as its numeric value through CStr, so the column holds the enum's number
    ''' rather than its name.
    ''' </summary>
    Private menFloorUse As clsEnums.enBuildingUse

    ''' <summary>
    ''' Numeric floor measures; each is written as text through CStr with no quoting, while
    ''' TotalSlabArea is the only column the area totals further down add up.
    ''' </summary>
    Private mlFloorSubUse As Long
    Private mdFloorHeight As Double
    Private mdResidential_Area As Double
    Private mdCommercial_Area As Double
    Private mdIndustrial_Area As Double
    Private mdSpecial_Area As Double
    Private mdTotalSlabArea As Double
    Private mdParkingArea As Double
    Private mdServiceArea As Double

    ''' <summary>
    ''' Text columns that Save and Update pass through GetQuote, and that
    ''' Ini_B_ProjectBuildingFloors loads straight from the row.
    ''' </summary>
    Private msResiGrdNo As String
    Private msCommGrdNo As String
    Private msOthGrdNo As String
    Private msResiUppNo As String
    Private msCommUppNo As String
    Private msOthUppdNo As String
    Private msResiParkNo As String
    Private msCommParkNo As String
    Private msOthParkNo As String

    ''' <summary>
    ''' Area values that pair by name with the Upp and Park text columns above; they are written
    ''' unquoted like the other doubles.
    ''' </summary>
    Private mdResiUppArea As Double
    Private mdCommUppArea As Double
    Private mdOthUppdArea As Double
    Private mdResiParkArea As Double
    Private mdCommParkArea As Double
    Private mdOthParkArea As Double
#End Region

#Region " Property Procedures "
    ''' <summary>
    ''' Used as the key by Update, so it must hold the stored row's id before Update is called.
    ''' </summary>
    Public Property FloorId() As Integer
        Get
            Return miFloorId
        End Get
        Set(ByVal Value As Integer)
            miFloorId = Value
        End Set
    End Property

    ''' <summary>
    ''' Save inserts this value, but Update never writes it, so changing it after a row exists has
    ''' no effect on the database.
    ''' </summary>
    Public Property BuildingId() As Integer
        Get
            Return miBuildingId
        End Get
        Set(ByVal Value As Integer)
            miBuildingId = Value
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

    Public Property FloorUse() As clsEnums.enBuildingUse
        Get
            Return menFloorUse
        End Get
        Set(ByVal Value As clsEnums.enBuildingUse)
            menFloorUse = Value
        End Set
    End Property

    Public Property FloorSubUse() As Long
        Get
            Return mlFloorSubUse
        End Get
        Set(ByVal Value As Long)
            mlFloorSubUse = Value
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

    Public Property Residential_Area() As Double
        Get
            Return mdResidential_Area
        End Get
        Set(ByVal Value As Double)
            mdResidential_Area = Value
        End Set
    End Property

    Public Property Commercial_Area() As Double
        Get
            Return mdCommercial_Area
        End Get
        Set(ByVal Value As Double)
            mdCommercial_Area = Value
        End Set
    End Property

    Public Property Industrial_Area() As Double
        Get
            Return mdIndustrial_Area
        End Get
        Set(ByVal Value As Double)
            mdIndustrial_Area = Value
        End Set
    End Property

    Public Property Special_Area() As Double
        Get
            Return mdSpecial_Area
        End Get
        Set(ByVal Value As Double)
            mdSpecial_Area = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the only value GetTotalFloorArea and GetTotalFloorAreaByProposlaId sum, across the
    ''' floors of a proposal.
    ''' </summary>
    Public Property TotalSlabArea() As Double
        Get
            Return mdTotalSlabArea
        End Get
        Set(ByVal Value As Double)
            mdTotalSlabArea = Value
        End Set
    End Property

    Public Property ParkingArea() As Double
        Get
            Return mdParkingArea
        End Get
        Set(ByVal Value As Double)
            mdParkingArea = Value
        End Set
    End Property

    Public Property ServiceArea() As Double
        Get
            Return mdServiceArea
        End Get
        Set(ByVal Value As Double)
            mdServiceArea = Value
        End Set
    End Property

    Public Property ResiGrdNo() As String
        Get
            Return msResiGrdNo
        End Get
        Set(ByVal Value As String)
            msResiGrdNo = Value
        End Set
    End Property

    Public Property CommGrdNo() As String
        Get
            Return msCommGrdNo
        End Get
        Set(ByVal Value As String)
            msCommGrdNo = Value
        End Set
    End Property

    Public Property OthGrdNo() As String
        Get
            Return msOthGrdNo
        End Get
        Set(ByVal Value As String)
            msOthGrdNo = Value
        End Set
    End Property

    Public Property ResiUppNo() As String
        Get
            Return msResiUppNo
        End Get
        Set(ByVal Value As String)
            msResiUppNo = Value
        End Set
    End Property

    Public Property CommUppNo() As String
        Get
            Return msCommUppNo
        End Get
        Set(ByVal Value As String)
            msCommUppNo = Value
        End Set
    End Property

    Public Property OthUppdNo() As String
        Get
            Return msOthUppdNo
        End Get
        Set(ByVal Value As String)
            msOthUppdNo = Value
        End Set
    End Property

    Public Property ResiParkNo() As String
        Get
            Return msResiParkNo
        End Get
        Set(ByVal Value As String)
            msResiParkNo = Value
        End Set
    End Property

    Public Property CommParkNo() As String
        Get
            Return msCommParkNo
        End Get
        Set(ByVal Value As String)
            msCommParkNo = Value
        End Set
    End Property

    Public Property OthParkNo() As String
        Get
            Return msOthParkNo
        End Get
        Set(ByVal Value As String)
            msOthParkNo = Value
        End Set
    End Property

    Public Property ResiUppArea() As Double
        Get
            Return mdResiUppArea
        End Get
        Set(ByVal Value As Double)
            mdResiUppArea = Value
        End Set
    End Property

    Public Property CommUppArea() As Double
        Get
            Return mdCommUppArea
        End Get
        Set(ByVal Value As Double)
            mdCommUppArea = Value
        End Set
    End Property

    Public Property OthUppdArea() As Double
        Get
            Return mdOthUppdArea
        End Get
        Set(ByVal Value As Double)
            mdOthUppdArea = Value
        End Set
    End Property

    Public Property ResiParkArea() As Double
        Get
            Return mdResiParkArea
        End Get
        Set(ByVal Value As Double)
            mdResiParkArea = Value
        End Set
    End Property

    Public Property CommParkArea() As Double
        Get
            Return mdCommParkArea
        End Get
        Set(ByVal Value As Double)
            mdCommParkArea = Value
        End Set
    End Property

    Public Property OthParkArea() As Double
        Get
            Return mdOthParkArea
        End Get
        Set(ByVal Value As Double)
            mdOthParkArea = Value
        End Set
    End Property
#End Region

#Region "Save Method"


    ''' <summary>
    ''' Save the Informations in B_ProjectBuildingFloors Table
    ''' </summary>
    Public Function Save()
        ' Receives the result of BeginTrans and is handed back to CommitTrans or RollBackTrans,
        ' which tells them which transaction to close.
        Dim lbRetValue As Boolean
        Dim lsbSQL As New StringBuilder

        Try
            ' FloorId is left out of the column list, so its value comes from AddData after the
            ' insert; the values follow the column list in the same order, and the fields and
            ' properties mixed here hold identical values because the properties only wrap the
            ' fields.
            lsbSQL.Append("Insert Into B_ProjectBuildingFloors ").Append(" ( BuildingId, FloorName, FloorUse, FloorSubUse, FloorHeight, Residential_Area, Commercial_Area, Industrial_Area, ").Append(" Special_Area, TotalSlabArea, ParkingArea, ServiceArea, ").Append(" ResiGrdNo, CommGrdNo, OthGrdNo, ResiUppNo, ").Append(" CommUppNo, OthUppdNo, ResiParkNo, CommParkNo, ").Append(" OthParkNo, ResiUppArea, CommUppArea, OthUppdArea, ").Append(" ResiParkArea, CommParkArea, OthParkArea ) ").Append(" Values (").Append(miBuildingId).Append(",").Append(GetQuote(msFloorName, False)).Append(",").Append(CStr(menFloorUse)).Append(",").Append(mlFloorSubUse).Append(",").Append(CStr(mdFloorHeight)).Append(",").Append(CStr(mdResidential_Area)).Append(",").Append(CStr(mdCommercial_Area)).Append(",").Append(CStr(mdIndustrial_Area)).Append(",").Append(CStr(mdSpecial_Area)).Append(",").Append(CStr(mdTotalSlabArea)).Append(",").Append(CStr(mdParkingArea)).Append(",").Append(CStr(mdServiceArea)).Append(",").Append(GetQuote(ResiGrdNo, False)).Append(",").Append(GetQuote(CommGrdNo, False)).Append(",").Append(GetQuote(OthGrdNo, False)).Append(",").Append(GetQuote(ResiUppNo, False)).Append(",").Append(GetQuote(CommUppNo, False)).Append(",").Append(GetQuote(OthUppdNo, False)).Append(",").Append(GetQuote(ResiParkNo, False)).Append(",").Append(GetQuote(CommParkNo, False)).Append(",").Append(GetQuote(OthParkNo, False)).Append(",").Append(CStr(ResiUppArea)).Append(",").Append(CStr(CommUppArea)).Append(",").Append(CStr(OthUppdArea)).Append(",").Append(CStr(ResiParkArea)).Append(",").Append(CStr(CommParkArea)).Append(",").Append(CStr(OthParkArea)).Append(")")
            ' The transaction is opened only after the SQL text is built, so an error while
            ' building skips straight to the rollback with whatever lbRetValue holds at that
            ' point.
            lbRetValue = BeginTrans("TCDataSource")
            ' AddData's return value is stored as the new FloorId, so after a successful Save this
            ' object can go straight to Update or DeleteByFloorID.
            miFloorId = AddData(lsbSQL.ToString, "B_ProjectBuildingFloors", "TCDataSource", Nothing)
            CommitTrans(lbRetValue, "TCDataSource")
            Return miFloorId
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildingFloors", "Save", ex.Message)
            RollBackTrans(lbRetValue, "TCDataSource")
            Return -1
        Finally
            lsbSQL = Nothing
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Fills this object from the row whose FloorId matches and returns no value; callers learn
    ''' whether a row was found by checking FloorId afterwards, which is 0 when it was not.
    ''' </summary>
    Public Function GetDetailByFloorId(ByVal piFloorId As Integer)
        Dim lsbSql As New StringBuilder
        Dim lDataSet As DataSet
        Try
            ' The column list matches what Ini_B_ProjectBuildingFloors reads, so a column added to
            ' one needs adding to the other.
            lsbSql.Append("Select FloorId, BuildingId, FloorName, FloorUse, FloorSubUse, FloorHeight, Residential_Area, ").Append(" Commercial_Area, Industrial_Area, Special_Area, TotalSlabArea, ParkingArea, ServiceArea, ").Append(" ResiGrdNo, CommGrdNo, OthGrdNo, ResiUppNo, ").Append(" CommUppNo, OthUppdNo, ResiParkNo, CommParkNo, ").Append(" OthParkNo, ResiUppArea, CommUppArea, OthUppdArea, ").Append(" ResiParkArea, CommParkArea, OthParkArea ").Append(" From B_ProjectBuildingFloors ").Append(" Where FloorId = ").Append(piFloorId)
            lDataSet = GetData(lsbSql.ToString, "", Nothing, "TCDataSource", Nothing)
            ' Row count is an Integer tested as a Boolean: 0 is false and any count above 0 is
            ' true, and only the first row is loaded.
            If lDataSet.Tables(0).Rows.Count Then
                Ini_B_ProjectBuildingFloors(lDataSet.Tables(0).Rows(0))
            Else
                ' Only the id is reset when no row is found; the other fields keep any earlier
                ' values, so FloorId = 0 is the only sign of a miss.
                miFloorId = 0
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildingFloors", "GetDetailByFloorId", ex.Message)
            miFloorId = 0
        Finally
            ' The data has already been copied into the fields by this point, so releasing the
            ' DataSet here does not affect the loaded values.
            If lDataSet IsNot Nothing Then lDataSet.Dispose()
            lDataSet = Nothing
            lsbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every floor row for one building, with the same columns as GetDetailByFloorId; on an
    ''' exception it logs and returns Nothing.
    ''' </summary>
    Public Function GetBuildingFloorsByBuildingId(ByVal BuildingId As Integer) As DataSet
        Dim lsbSql As New StringBuilder
        Dim lDataSet As DataSet
        Try
            lsbSql.Append("Select FloorId, BuildingId, FloorName, FloorUse, FloorSubUse, FloorHeight, Residential_Area, ").Append(" Commercial_Area, Industrial_Area, Special_Area, TotalSlabArea, ParkingArea, ServiceArea, ").Append(" ResiGrdNo, CommGrdNo, OthGrdNo, ResiUppNo, ").Append(" CommUppNo, OthUppdNo, ResiParkNo, CommParkNo, ").Append(" OthParkNo, ResiUppArea, CommUppArea, OthUppdArea, ").Append(" ResiParkArea, CommParkArea, OthParkArea ").Append(" From B_ProjectBuildingFloors ").Append(" Where BuildingId = ").Append(BuildingId)
            lDataSet = GetData(lsbSql.ToString, "", Nothing, "TCDataSource", Nothing)
            Return lDataSet
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildingFloors", "GetBuildingFloorsByBuildingId", ex.Message)
        Finally
            If lDataSet IsNot Nothing Then lDataSet.Dispose()
            lDataSet = Nothing
            lsbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies each column into the matching property through implicit conversion, so every column
    ''' must hold a value of a type convertible to its property; Friend keeps it callable by other
    ''' classes in the same assembly that already hold a row with these column names.
    ''' </summary>
    Friend Sub Ini_B_ProjectBuildingFloors(ByVal pyDataRow As DataRow)
        FloorId = pyDataRow("FloorId")
        BuildingId = pyDataRow("BuildingId")
        FloorName = pyDataRow("FloorName")
        FloorUse = pyDataRow("FloorUse")
        FloorSubUse = pyDataRow("FloorSubUse")
        FloorHeight = pyDataRow("FloorHeight")
        Residential_Area = pyDataRow("Residential_Area")
        Commercial_Area = pyDataRow("Commercial_Area")
        Industrial_Area = pyDataRow("Industrial_Area")
        Special_Area = pyDataRow("Special_Area")
        TotalSlabArea = pyDataRow("TotalSlabArea")
        ParkingArea = pyDataRow("ParkingArea")
        ServiceArea = pyDataRow("ServiceArea")
        ResiGrdNo = pyDataRow("ResiGrdNo")
        CommGrdNo = pyDataRow("CommGrdNo")
        OthGrdNo = pyDataRow("OthGrdNo")
        ResiUppNo = pyDataRow("ResiUppNo")
        CommUppNo = pyDataRow("CommUppNo")
        OthUppdNo = pyDataRow("OthUppdNo")
        ' The area properties are assigned before the matching Park text columns, but the order
        ' has no effect because each property only stores into its own field.
        ResiUppArea = pyDataRow("ResiUppArea")
        CommUppArea = pyDataRow("CommUppArea")
        OthUppdArea = pyDataRow("OthUppdArea")
        ResiParkNo = pyDataRow("ResiParkNo")
        CommParkNo = pyDataRow("CommParkNo")
        OthParkNo = pyDataRow("OthParkNo")
        ResiParkArea = pyDataRow("ResiParkArea")
        CommParkArea = pyDataRow("CommParkArea")
        OthParkArea = pyDataRow("OthParkArea")
    End Sub

#Region "Update Method"
    ''' <summary>
    ''' Rewrites every column except FloorId and BuildingId for the row named by FloorId, runs
    ''' without an explicit transaction, and returns no value.
    ''' </summary>
    Public Function Update()
        Dim lsbSQL As New StringBuilder

        Try
            ' TotalSlabArea is placed last in the Set list so no comma precedes the Where clause
            ' appended next.
            lsbSQL.Append(" UPDate B_ProjectBuildingFloors set  ").Append(" FloorName  = ").Append(GetQuote(msFloorName, False)).Append(",").Append(" FloorUse   = ").Append(CStr(FloorUse)).Append(",").Append(" FloorSubUse   = ").Append(CStr(FloorSubUse)).Append(",").Append(" FloorHeight    = ").Append(CStr(FloorHeight)).Append(",").Append(" Residential_Area    = ").Append(CStr(Residential_Area)).Append(",").Append(" Commercial_Area    = ").Append(CStr(Commercial_Area)).Append(",").Append(" Industrial_Area    = ").Append(CStr(Industrial_Area)).Append(",").Append(" Special_Area    = ").Append(CStr(Special_Area)).Append(",").Append(" ParkingArea    = ").Append(CStr(mdParkingArea)).Append(",").Append(" ServiceArea    = ").Append(CStr(mdServiceArea)).Append(",").Append(" ResiGrdNo  = ").Append(GetQuote(ResiGrdNo, False)).Append(",").Append(" CommGrdNo  = ").Append(GetQuote(CommGrdNo, False)).Append(",").Append(" OthGrdNo  = ").Append(GetQuote(OthGrdNo, False)).Append(",").Append(" ResiUppNo  = ").Append(GetQuote(ResiUppNo, False)).Append(",").Append(" CommUppNo  = ").Append(GetQuote(CommUppNo, False)).Append(",").Append(" OthUppdNo  = ").Append(GetQuote(OthUppdNo, False)).Append(",").Append(" ResiParkNo  = ").Append(GetQuote(ResiParkNo, False)).Append(",").Append(" CommParkNo  = ").Append(GetQuote(CommParkNo, False)).Append(",").Append(" OthParkNo  = ").Append(GetQuote(OthParkNo, False)).Append(",").Append(" ResiUppArea    = ").Append(CStr(ResiUppArea)).Append(",").Append(" CommUppArea    = ").Append(CStr(CommUppArea)).Append(",").Append(" OthUppdArea    = ").Append(CStr(OthUppdArea)).Append(",").Append(" ResiParkArea    = ").Append(CStr(ResiParkArea)).Append(",").Append(" CommParkArea    = ").Append(CStr(CommParkArea)).Append(",").Append(" OthParkArea    = ").Append(CStr(OthParkArea)).Append(",").Append(" TotalSlabArea     = ").Append(CStr(TotalSlabArea))
            ' If FloorId is 0, for example after a failed load, the statement matches no row with
            ' id 0 and changes nothing.
            lsbSQL.Append(" Where FloorId   = ").Append(FloorId)
            UpdateData(lsbSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildingFloors", "Update", ex.Message)
            ' The exception is logged and then passed up, unlike Save, so callers of Update have
            ' to handle the error themselves.
            Throw ex
        Finally
            lsbSQL = Nothing
        End Try
    End Function

#End Region


#Region " Delete Method "
    ''' <summary>
    ''' Deletes the one row whose FloorId equals the argument inside a transaction; the argument is
    ''' used instead of this object's FloorId, so any id can be removed.
    ''' </summary>
    Public Function DeleteByFloorID(ByVal piFloorId As Integer)
        Dim lbRetValue As Boolean
        Dim lsSQL As String
        Try
            lbRetValue = BeginTrans("TCDataSource")
            lsSQL = " Delete From B_ProjectBuildingFloors Where FloorId  = " & piFloorId
            DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lbRetValue, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildingFloors", "DeleteByFloorID", ex.Message)
            ' The rollback runs before the rethrow, so the caller sees the original exception only
            ' after the transaction has been closed.
            RollBackTrans(lbRetValue, "TCDataSource")
            Throw
        Finally
            lsSQL = Nothing
        End Try
    End Function

#End Region


#Region " Enumerations "

    ''' <summary>
    ''' Chooses which floor names GetTotalFloorArea counts; the numeric values are not stored
    ''' anywhere in this class.
    ''' </summary>
    Public Enum FloorTypes
        GroundFloor = 1
        UpperFloor = 2
    End Enum
#End Region

    ''' <summary>
    ''' Sums TotalSlabArea over all floors of all buildings joined to the given proposal, keeping
    ''' either the listed ground-level names or every other name.
    ''' </summary>
    Public Function GetTotalFloorArea(ByVal iProposlaId As Integer, ByVal penFloorType As FloorTypes) As Double
        Dim lsSQL As String
        Dim lDataSet As DataSet
        Dim ldblTotalArea As Double
        Try

            ' The ground set is matched by exact FloorName text: ground, parking, cellar and the
            ' basement names in the list; a name spelt any other way counts as an upper floor.
            If penFloorType = FloorTypes.GroundFloor Then
                ' Isnull turns the NULL that SUM gives over zero matching rows into 0, so a
                ' proposal with no ground floors returns 0 instead of failing the conversion
                ' below.
                lsSQL = "Select Isnull(SUM(TotalSlabArea),0) As TotalArea " & _
                         " From B_ProjectBuildingFloors BF " & _
                         " Inner Join B_ProjectBuildings B On BF.BuildingId=B.BuildingId" & _
                        " Where BF.FloorName IN ('GROUND FLOOR', 'GROUND AND PARKING FLOOR', 'PARKING FLOOR', 'CELLAR FLOOR', 'BASEMENT FLOOR', 'BASEMENT FIFTH FLOOR', 'BASEMENT FOURTH FLOOR', 'BASEMENT THIRD FLOOR', 'BASEMENT SECOND FLOOR' , 'BASEMENT FIRST FLOOR' )  And B.ProposalId=" & iProposlaId
            ElseIf penFloorType = FloorTypes.UpperFloor Then
                ' Example with floors GROUND FLOOR 120, FIRST FLOOR 100 and SECOND FLOOR 100: the
                ' ground call returns 120 and this branch returns 200; a row whose FloorName is
                ' NULL is left out by both branches, because NOT IN against NULL is not true in
                ' SQL.
                lsSQL = "Select Isnull(SUM(TotalSlabArea),0) As TotalArea " & _
                         " From B_ProjectBuildingFloors BF " & _
                         " Inner Join B_ProjectBuildings B On BF.BuildingId=B.BuildingId" & _
                       " Where BF.FloorName Not In ('GROUND FLOOR', 'GROUND AND PARKING FLOOR', 'PARKING FLOOR', 'CELLAR FLOOR', 'BASEMENT FLOOR', 'BASEMENT FIFTH FLOOR', 'BASEMENT FOURTH FLOOR', 'BASEMENT THIRD FLOOR', 'BASEMENT SECOND FLOOR' , 'BASEMENT FIRST FLOOR' ) And B.ProposalId=" & iProposlaId
            End If
            ' Any FloorTypes value other than the two handled leaves lsSQL unset before this call.
            lDataSet = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            ' The aggregate query always yields exactly one row, so reading row 0 is valid even
            ' when no floors match.
            ldblTotalArea = lDataSet.Tables(0).Rows(0)("TotalArea")
            Return ldblTotalArea

        Catch ex As Exception
            ' The log entry names B_ProjectBuildings as its class, so search for that name when
            ' tracing these errors.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildings", "GetTotalFloorArea", ex.Message)
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Totals TotalSlabArea over every floor of the proposal regardless of name; for the example
    ''' above it returns 320, the ground and upper results added together, plus any floors with a
    ''' NULL name.
    ''' </summary>
    Public Function GetTotalFloorAreaByProposlaId(ByVal iProposlaId As Integer) As Double
        Dim lsSQL As String
        Dim lDataSet As DataSet
        Dim ldblTotalArea As Double
        Try

            ' The condition 1=1 is always true, so only the ProposalId test filters rows, and
            ' Isnull again turns an empty proposal into 0.
            lsSQL = "Select Isnull(SUM(TotalSlabArea),0) As TotalArea " & _
                     " From B_ProjectBuildingFloors BF " & _
                     " Inner Join B_ProjectBuildings B On BF.BuildingId=B.BuildingId" & _
                   " Where 1=1 And B.ProposalId=" & iProposlaId
            lDataSet = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            ' One aggregate row always comes back, and its value is converted to Double before
            ' being returned.
            ldblTotalArea = lDataSet.Tables(0).Rows(0)("TotalArea")
            Return ldblTotalArea

        Catch ex As Exception
            ' This method logs under the same method name as GetTotalFloorArea, so a log entry
            ' alone does not tell the two apart.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildings", "GetTotalFloorArea", ex.Message)
            Throw

        End Try

    End Function
End Class
