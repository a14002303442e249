Imports RALNETEC.DataAccess

''' <summary>
''' Holds one row of B_SanctionBuildings and the queries built around it. All database work goes
''' through clsDataAccessFunctions. The save, load and update methods name "TCDataSource", while the
''' aggregate queries call GetData without a connection name.
''' </summary>
Public Class B_SanctionBuildings

    ''' <summary>
    ''' Written to the PlotId column by both the insert and the full update, and set again from the
    ''' row by Ini_BuildingDetails. GetSantionBuildings and GetBuildingID take the plot as an
    ''' argument instead of reading this field, so filling it has no effect on those lookups.
    ''' </summary>
    Private mlPlotId As Long
    ''' <summary>
    ''' Key of the row this object stands for. SaveSanctionBuildings sets it from the AddData
    ''' result, Ini_BuildingDetails sets it from the loaded row, and GetBuildingById sets it to 0
    ''' when nothing matches. UpdateBuildingDetails puts it into its WHERE clause, so an update
    ''' after a failed lookup targets BuildingId = 0.
    ''' </summary>
    Private mlBuildingId As Long
    ''' <summary>
    ''' Held as text, unlike the numeric ids. Both writers pass it through GetQuote, and the loader
    ''' reads it back with CStr, so a NULL in this column stops a load.
    ''' </summary>
    Private msBuildingDetail_Id As String
    ''' <summary>
    ''' GetBuildingID finds a building of a plot by an exact match on this column.
    ''' GetPivotBuildingDetails copies it into the Name column of tmpBuildingDetails with its
    ''' apostrophes doubled.
    ''' </summary>
    Private msName As String
    ''' <summary>
    ''' Written as a bare number by the insert and the update, and read back with CInt.
    ''' </summary>
    Private miNo_Of_Pworks As Integer
    ''' <summary>
    ''' Stored in the table as the enum's number. The insert, the update and the loader each convert
    ''' it in their own way, so a change to the column type has to be checked in all three places.
    ''' </summary>
    Private menBuildingType As clsEnums.enBuildingType
    ''' <summary>
    ''' Besides being saved, this value feeds the height filter of GetSantionBuildings, the
    ''' BuildingHeight branches of the aggregate functions, and the MAX read in GetMaxBuildHeight.
    ''' </summary>
    Private mdBuildingHeight As Double
    ''' <summary>
    ''' Compared with enBuildStatus in the loaders: 0 for Used, 1 for Delete.
    ''' </summary>
    Private miDeleteStatus As Short
    ''' <summary>
    ''' Declared Long, like the PWorkId property. The insert writes it through CStr, and the update
    ''' appends it as a number.
    ''' </summary>
    Private miPWorkId As Long
    ''' <summary>
    ''' A text column, quoted through GetQuote on both the insert and the full update.
    ''' </summary>
    Private msPWorkName As String
    ''' <summary>
    ''' GetPivotBuildingDetails reports these plain margins as the Proposed values.
    ''' </summary>
    Private mdFrontMargin As Double
    ''' <summary>
    ''' The rear and the two side margins follow the same pattern as the front: each side has a
    ''' plain, a Req and an App value. The insert and the full update write all three for every
    ''' side.
    ''' </summary>
    Private mdRearMargin As Double
    Private mdSide1Margin As Double
    Private mdSide2Margin As Double

    ''' <summary>
    ''' A Double, read with CDbl by the loader, so a fractional value in the column survives a load
    ''' followed by a save.
    ''' </summary>
    Private mdNO_Of_Columns As Double
    ''' <summary>
    ''' UpdateBasement also writes this column, directly in the table. This field then keeps the
    ''' value it had when the object was filled.
    ''' </summary>
    Private miNoOfBasement As Integer
    ''' <summary>
    ''' GetSantionBuildings treats -1 as "no filter", so a stored -1 cannot be selected through that
    ''' parameter.
    ''' </summary>
    Private miIsChecked As Short
    ''' <summary>
    ''' Saved and loaded with the other building values. The aggregate functions read this column as
    ''' BD.PremiumTerraceArea from B_SanctionBuildings.
    ''' </summary>
    Private mdPremiumTerraceArea As Double

    'Change for Third Stage
    Private mdReqFrontMargin As Double
    ''' <summary>
    ''' Like ReqFrontMargin, these are read back with CDbl. A NULL in any Req column therefore stops
    ''' both Ini_BuildingDetails and the DB2 loop of GetPivotBuildingDetails with an exception.
    ''' </summary>
    Private mdReqRearMargin As Double
    Private mdReqSide1Margin As Double
    Private mdReqSide2Margin As Double

    ''' <summary>
    ''' UpdateSetBack also writes these App margins and the remarks below, one side at a time.
    ''' </summary>
    Private mdAppFrontMargin As Double
    Private mdAppRearMargin As Double
    Private mdAppSide1Margin As Double
    Private mdAppSide2Margin As Double
    ''' <summary>
    ''' The insert and the full update pass the four remarks strings through GetQuote. UpdateSetBack
    ''' builds its own quoted literal by doubling apostrophes. Both paths write the same columns.
    ''' </summary>
    Private msFrontMarginRemarks As String
    Private msRearMarginRemarks As String
    Private msSide1MarginRemarks As String
    Private msSide2MarginRemarks As String

    ''' <summary>
    ''' The toilet, door and window counts below are plain integers. They are written without quotes
    ''' and read back with CInt, and no query in this class filters or aggregates them.
    ''' </summary>
    Private miNO_OF_ResiToilet As Integer
    Private miNO_OF_NonResiToilet As Integer
    Private miNO_OF_DOORS As Integer
    Private miNO_OF_RSDOORS As Integer
    Private miNO_OF_WINDOWS As Integer
    ''' <summary>
    ''' Text rather than a number, so it is quoted on both writes and can hold whatever floor label
    ''' the caller supplies.
    ''' </summary>
    Private msFLOOR_NO As String
    ''' <summary>
    ''' Written and read like the other Double columns. The rule on decimal separators applies to it
    ''' in both the insert and the update.
    ''' </summary>
    Private mdTotal_Slab_Area As Double
    'Third Stage
    Private miNO_OF_Staircases As Integer
    ''' <summary>
    ''' Only saved and loaded. The Lift member of enBuldingValue aggregates BU.Total_LiftArea from
    ''' the use table, not this count.
    ''' </summary>
    Private miLiftNos As Integer
    ''' <summary>
    ''' A Double that is only saved and loaded. No query in this class filters on it.
    ''' </summary>
    Private mdRefugeArea As Double
    ''' <summary>
    ''' An Integer code, saved as a bare number and read with CInt. This class defines no values for
    ''' it.
    ''' </summary>
    Private miTypeOfRoof As Integer
    ''' <summary>
    ''' Handled the same way as miTypeOfRoof: a bare Integer on write and CInt on load.
    ''' </summary>
    Private miBldgStruct As Integer

    ''' <summary>
    ''' The properties below only read and write their fields. Ini_BuildingDetails fills the object
    ''' through these setters, so any logic added to a setter also runs on every load.
    ''' </summary>
    Public Property PlotId() As Long
        Get
            PlotId = mlPlotId
        End Get
        Set(ByVal Value As Long)
            mlPlotId = Value
        End Set
    End Property
    Public Property BuildingId() As Long
        Get
            BuildingId = mlBuildingId
        End Get
        Set(ByVal Value As Long)
            mlBuildingId = Value
        End Set
    End Property
    Public Property BuildingDetail_Id() As String
        Get
            BuildingDetail_Id = msBuildingDetail_Id
        End Get
        Set(ByVal Value As String)
            msBuildingDetail_Id = Value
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
    Public Property No_Of_Pworks() As Integer
        Get
            No_Of_Pworks = miNo_Of_Pworks
        End Get
        Set(ByVal Value As Integer)
            miNo_Of_Pworks = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter does no range check. Any value of the enum type is kept and later written by the
    ''' insert or update.
    ''' </summary>
    Public Property BuildingType() As clsEnums.enBuildingType
        Get
            BuildingType = menBuildingType
        End Get
        Set(ByVal Value As clsEnums.enBuildingType)
            menBuildingType = Value
        End Set
    End Property
    Public Property BuildingHeight() As Double
        Get
            BuildingHeight = mdBuildingHeight
        End Get
        Set(ByVal Value As Double)
            mdBuildingHeight = Value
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
    ''' <summary>
    ''' Long on both the property and the field. The loader fills it with CLng, so ids above the
    ''' Integer range load without loss.
    ''' </summary>
    Public Property PWorkId() As Long
        Get
            PWorkId = miPWorkId
        End Get
        Set(ByVal Value As Long)
            miPWorkId = Value
        End Set
    End Property

    Public Property PWorkName() As String
        Get
            PWorkName = msPWorkName
        End Get
        Set(ByVal Value As String)
            msPWorkName = Value
        End Set
    End Property
    Public Property FrontMargin() As Double
        Get
            FrontMargin = mdFrontMargin
        End Get
        Set(ByVal Value As Double)
            mdFrontMargin = Value
        End Set
    End Property
    Public Property RearMargin() As Double
        Get
            RearMargin = mdRearMargin
        End Get
        Set(ByVal Value As Double)
            mdRearMargin = Value
        End Set
    End Property
    Public Property Side1Margin() As Double
        Get
            Side1Margin = mdSide1Margin
        End Get
        Set(ByVal Value As Double)
            mdSide1Margin = Value
        End Set
    End Property
    Public Property Side2Margin() As Double
        Get
            Side2Margin = mdSide2Margin
        End Get
        Set(ByVal Value As Double)
            mdSide2Margin = Value
        End Set
    End Property
    Public Property NO_Of_Columns() As Double
        Get
            NO_Of_Columns = mdNO_Of_Columns
        End Get
        Set(ByVal Value As Double)
            mdNO_Of_Columns = Value
        End Set
    End Property
    Public Property NoOfBasement() As Integer
        Get
            NoOfBasement = miNoOfBasement
        End Get
        Set(ByVal Value As Integer)
            miNoOfBasement = Value
        End Set
    End Property
    Public Property IsChecked() As Short
        Get
            IsChecked = miIsChecked
        End Get
        Set(ByVal Value As Short)
            miIsChecked = Value
        End Set
    End Property
    Public Property PremiumTerraceArea() As Double
        Get
            PremiumTerraceArea = mdPremiumTerraceArea
        End Get
        Set(ByVal Value As Double)
            mdPremiumTerraceArea = Value
        End Set
    End Property

    'Change for Third Stage
    Public Property ReqFrontMargin() As Double
        Get
            ReqFrontMargin = mdReqFrontMargin
        End Get
        Set(ByVal Value As Double)
            mdReqFrontMargin = Value
        End Set
    End Property
    Public Property ReqRearMargin() As Double
        Get
            ReqRearMargin = mdReqRearMargin
        End Get
        Set(ByVal Value As Double)
            mdReqRearMargin = Value
        End Set
    End Property
    Public Property ReqSide1Margin() As Double
        Get
            ReqSide1Margin = mdReqSide1Margin
        End Get
        Set(ByVal Value As Double)
            mdReqSide1Margin = Value
        End Set
    End Property
    Public Property ReqSide2Margin() As Double
        Get
            ReqSide2Margin = mdReqSide2Margin
        End Get
        Set(ByVal Value As Double)
            mdReqSide2Margin = Value
        End Set
    End Property

    Public Property AppFrontMargin() As Double
        Get
            AppFrontMargin = mdAppFrontMargin
        End Get
        Set(ByVal Value As Double)
            mdAppFrontMargin = Value
        End Set
    End Property
    Public Property AppRearMargin() As Double
        Get
            AppRearMargin = mdAppRearMargin
        End Get
        Set(ByVal Value As Double)
            mdAppRearMargin = Value
        End Set
    End Property
    Public Property AppSide1Margin() As Double
        Get
            AppSide1Margin = mdAppSide1Margin
        End Get
        Set(ByVal Value As Double)
            mdAppSide1Margin = Value
        End Set
    End Property
    Public Property AppSide2Margin() As Double
        Get
            AppSide2Margin = mdAppSide2Margin
        End Get
        Set(ByVal Value As Double)
            mdAppSide2Margin = Value
        End Set
    End Property

    Public Property FrontMarginRemarks() As String
        Get
            FrontMarginRemarks = msFrontMarginRemarks
        End Get
        Set(ByVal Value As String)
            msFrontMarginRemarks = Value
        End Set
    End Property
    Public Property RearMarginRemarks() As String
        Get
            RearMarginRemarks = msRearMarginRemarks
        End Get
        Set(ByVal Value As String)
            msRearMarginRemarks = Value
        End Set
    End Property
    Public Property Side1MarginRemarks() As String
        Get
            Side1MarginRemarks = msSide1MarginRemarks
        End Get
        Set(ByVal Value As String)
            msSide1MarginRemarks = Value
        End Set
    End Property
    Public Property Side2MarginRemarks() As String
        Get
            Side2MarginRemarks = msSide2MarginRemarks
        End Get
        Set(ByVal Value As String)
            msSide2MarginRemarks = Value
        End Set
    End Property

    Public Property NO_OF_ResiToilet() As Integer
        Get
            NO_OF_ResiToilet = miNO_OF_ResiToilet
        End Get
        Set(ByVal Value As Integer)
            miNO_OF_ResiToilet = Value
        End Set
    End Property
    Public Property NO_OF_NonResiToilet() As Integer
        Get
            NO_OF_NonResiToilet = miNO_OF_NonResiToilet
        End Get
        Set(ByVal Value As Integer)
            miNO_OF_NonResiToilet = Value
        End Set
    End Property
    Public Property NO_OF_DOORS() As Integer
        Get
            NO_OF_DOORS = miNO_OF_DOORS
        End Get
        Set(ByVal Value As Integer)
            miNO_OF_DOORS = Value
        End Set
    End Property
    Public Property NO_OF_RSDOORS() As Integer
        Get
            NO_OF_RSDOORS = miNO_OF_RSDOORS
        End Get
        Set(ByVal Value As Integer)
            miNO_OF_RSDOORS = Value
        End Set
    End Property

    Public Property NO_OF_WINDOWS() As Integer
        Get
            NO_OF_WINDOWS = miNO_OF_WINDOWS
        End Get
        Set(ByVal Value As Integer)
            miNO_OF_WINDOWS = Value
        End Set
    End Property
    Public Property FLOOR_NO() As String
        Get
            FLOOR_NO = msFLOOR_NO
        End Get
        Set(ByVal Value As String)
            msFLOOR_NO = Value
        End Set
    End Property

    Public Property Total_Slab_Area() As Double
        Get
            Total_Slab_Area = mdTotal_Slab_Area
        End Get
        Set(ByVal Value As Double)
            mdTotal_Slab_Area = Value
        End Set
    End Property
    Public Property NO_OF_Staircases() As Integer
        Get
            NO_OF_Staircases = miNO_OF_Staircases
        End Get
        Set(ByVal value As Integer)
            miNO_OF_Staircases = value
        End Set
    End Property
    Public Property LiftNos() As Integer
        Get
            LiftNos = miLiftNos
        End Get
        Set(ByVal value As Integer)
            miLiftNos = value
        End Set
    End Property

    Public Property RefugeArea() As Double
        Get
            RefugeArea = mdRefugeArea
        End Get
        Set(ByVal value As Double)
            mdRefugeArea = value
        End Set
    End Property
    ''' <summary>
    ''' UpdateBuildingDetails reads TypeOfRoof and BldgStruct through these properties, not through
    ''' the fields. A getter that changed the value would therefore change what is stored.
    ''' </summary>
    Public Property TypeOfRoof() As Integer
        Get
            TypeOfRoof = miTypeOfRoof
        End Get
        Set(ByVal value As Integer)
            miTypeOfRoof = value
        End Set
    End Property
    Public Property BldgStruct() As Integer
        Get
            BldgStruct = miBldgStruct
        End Get
        Set(ByVal value As Integer)
            miBldgStruct = value
        End Set
    End Property

    ''' <summary>
    ''' Inserts the object as a new row and returns the new BuildingId, or -1 if anything fails.
    ''' BuildingId is not in the column list. The value AddData returns is also kept in
    ''' mlBuildingId, so a later UpdateBuildingDetails on the same object targets the new row.
    ''' </summary>
    Public Function SaveSanctionBuildings() As Object
        ' The builder starts with room for 200 characters and grows as the long insert is
        ' appended. Append returns the same builder, so assigning its result back to lsSql keeps
        ' the one instance.
        Dim lsSql As New System.Text.StringBuilder(200)
        ' Stays False until BeginTrans returns. Its value goes unchanged to CommitTrans or
        ' RollBackTrans, so they act only on a transaction this call started.
        Dim lbStartTrans As Boolean
        Dim lsValues As New System.Text.StringBuilder(200)
        Try
            ' Every fragment carries its own leading or trailing spaces, so the pieces do not run
            ' together when joined.
            lsSql = lsSql.Append("Insert Into B_SanctionBuildings ")
            ' The column list and the values appended from the Values line on must stay in the
            ' same order and count. A field added to one list but not the other shifts every later
            ' value into the wrong column.
            lsSql = lsSql.Append(" (PlotId, BuildingDetail_Id, Name, No_Of_Pworks, ")
            lsSql = lsSql.Append(" BuildingType, BuildingHeight, ")
            ' A new object that never had DeleteStatus set inserts 0. GetSantionBuildings matches
            ' 0 with enBuildStatus.Used.
            lsSql = lsSql.Append(" DeleteStatus,PWorkId,PWorkName, FrontMargin, RearMargin, Side1Margin, Side2Margin,")
            ' IsChecked and NoOfBasement are inserted as 0 unless the caller sets them. A stored
            ' IsChecked of 0 is selected by passing 0 as the IsChecked filter.
            lsSql = lsSql.Append(" NO_Of_Columns,NoOfBasement, IsChecked, PremiumTerraceArea, ")
            lsSql = lsSql.Append(" ReqFrontMargin , ReqRearMargin , ReqSide1Margin , ReqSide2Margin,  ")
            lsSql = lsSql.Append(" AppFrontMargin  , AppRearMargin , AppSide1Margin , AppSide2Margin ,")
            lsSql = lsSql.Append(" FrontMarginRemarks , RearMarginRemarks , Side1MarginRemarks , Side2MarginRemarks , ")
            'Change for Second stage
            lsSql = lsSql.Append(" NO_OF_ResiToilet, NO_OF_NonResiToilet, NO_OF_DOORS, NO_OF_RSDOORS, NO_OF_WINDOWS, FLOOR_NO, Total_Slab_Area, NO_OF_Staircases,  LiftNos , RefugeArea, TypeOfRoof, BldgStruct ) ")
            ' The column list names 41 columns, and the values below supply 41 in the same order.
            ' PlotId and BuildingDetail_Id come first, and TypeOfRoof and BldgStruct come last.
            lsSql = lsSql.Append(" Values (")

            ' Text fields pass through clsFunctions.GetQuote; numbers are written bare. Doubles
            ' are turned into text with the thread's culture. The statement is therefore valid SQL
            ' only under a culture that writes 2.5 with a dot, not 2,5.
            lsSql = lsSql.Append(CStr(mlPlotId) & "," & clsFunctions.GetQuote(msBuildingDetail_Id) & ",")
            ' BuildingType is written as the enum's number, without quotes.
            lsSql = lsSql.Append(clsFunctions.GetQuote(msName) & "," & miNo_Of_Pworks & "," & menBuildingType & ",")
            ' Each value appended below carries its trailing comma. If one comma is dropped, two
            ' neighbouring values become a single token and the count no longer matches the column
            ' list.
            lsSql = lsSql.Append(mdBuildingHeight & ",")
            ' DeleteStatus is the seventh value in both lists, right after BuildingHeight.
            lsSql = lsSql.Append(miDeleteStatus & ",")

            ' PWorkId is converted with CStr while most other numbers rely on the & operator. For
            ' a Long, both give the same plain digits.
            lsSql = lsSql.Append(CStr(miPWorkId) & "," & clsFunctions.GetQuote(msPWorkName) & ",")

            lsSql = lsSql.Append(mdFrontMargin & "," & mdRearMargin & ",")
            lsSql = lsSql.Append(mdSide1Margin & "," & mdSide2Margin & ",")
            ' NO_Of_Columns is a Double, so 12 prints as 12 and 12.5 as 12.5 under a culture that
            ' uses a dot.
            lsSql = lsSql.Append(mdNO_Of_Columns & "," & miNoOfBasement & ",")
            lsSql = lsSql.Append(miIsChecked & ",")
            lsSql = lsSql.Append(mdPremiumTerraceArea & ",")
            ' The Req and App margins use CStr explicitly. For a Double this gives the same text
            ' as the & operator used on the lines above.
            lsSql = lsSql.Append(CStr(mdReqFrontMargin) & "," & CStr(mdReqRearMargin) & ",")
            lsSql = lsSql.Append(CStr(mdReqSide1Margin) & "," & CStr(mdReqSide2Margin) & ",")
            lsSql = lsSql.Append(CStr(mdAppFrontMargin) & "," & CStr(mdAppRearMargin) & ",")
            lsSql = lsSql.Append(CStr(mdAppSide1Margin) & "," & CStr(mdAppSide2Margin) & ",")
            ' After PWorkName, only the four remarks and FLOOR_NO are wrapped by GetQuote. Every
            ' other value is a bare number.
            lsSql = lsSql.Append(clsFunctions.GetQuote(msFrontMarginRemarks) & "," & clsFunctions.GetQuote(msRearMarginRemarks) & ",")
            lsSql = lsSql.Append(clsFunctions.GetQuote(msSide1MarginRemarks) & "," & clsFunctions.GetQuote(msSide2MarginRemarks) & ",")
            lsSql = lsSql.Append(miNO_OF_ResiToilet & "," & miNO_OF_NonResiToilet & ",")
            lsSql = lsSql.Append(miNO_OF_DOORS & "," & miNO_OF_RSDOORS & ",")
            lsSql = lsSql.Append(miNO_OF_WINDOWS & "," & clsFunctions.GetQuote(msFLOOR_NO) & ",")
            lsSql = lsSql.Append(mdTotal_Slab_Area & "," & miNO_OF_Staircases & ",")
            ' TypeOfRoof and BldgStruct are read through their properties, which return the same
            ' fields. The final ")" closes the Values list.
            lsSql = lsSql.Append(miLiftNos & "," & mdRefugeArea & "," & TypeOfRoof & "," & BldgStruct & ")")

            ' The same flag is passed to CommitTrans and RollBackTrans. If BeginTrans itself
            ' throws, the flag stays False for the rollback in the catch.
            lbStartTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")

            ' AddData runs the insert inside the transaction just opened, and its result is stored
            ' before the commit. If AddData throws, mlBuildingId keeps its previous value and the
            ' catch returns -1.
            mlBuildingId = clsDataAccessFunctions.AddData(lsSql.ToString, "B_SanctionBuildings", "TCDataSource")
            ' The commit follows only a successful insert. If the commit itself throws, the catch
            ' still rolls back and returns -1, although mlBuildingId already holds the value
            ' AddData returned.
            clsDataAccessFunctions.CommitTrans(lbStartTrans, "TCDataSource")
            ' The return value is the same number as mlBuildingId, boxed as Object because the
            ' function is declared that way.
            SaveSanctionBuildings = mlBuildingId
        Catch ex As Exception
            ' The error is logged and not rethrown; -1 is the only sign of failure.
            SaveSanctionBuildings = -1
            ' Today passes only the date, without the time of day, to the error log.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildings", "SaveSanctionBuildings", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lbStartTrans, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Overwrites every stored column of the row whose BuildingId equals mlBuildingId, so the
    ''' object must have been saved or loaded first. Fields never set are written as their default
    ''' values. Unlike the insert, this runs without a transaction and rethrows after logging. No
    ''' value is returned.
    ''' </summary>
    Public Function UpdateBuildingDetails()
        ' This builder is used through chained Append calls without reassignment. Each Append
        ' returns the same builder, so the whole statement collects in one instance.
        Dim lsSql As New System.Text.StringBuilder(200)

        Try
            ' The SET list assigns the same 41 columns the insert writes, but in its own order.
            ' Only the commas between assignments and the final WHERE matter for the statement to
            ' be valid.
            lsSql.Append(" UPDate B_SanctionBuildings set  ")
            ' StringBuilder.Append(Long) writes the plot id as plain digits.
            lsSql.Append(" PlotId = ").Append(mlPlotId).Append(",")
            lsSql.Append(" BuildingDetail_Id = ").Append(clsFunctions.GetQuote(msBuildingDetail_Id)).Append(",")
            lsSql.Append(" Name = ").Append(clsFunctions.GetQuote(msName)).Append(",")
            lsSql.Append(" No_Of_Pworks = ").Append(miNo_Of_Pworks).Append(",")
            ' Here BuildingType is sent through GetQuote as the text of its number, while the
            ' insert writes the number bare.
            lsSql.Append(" BuildingType = ").Append(clsFunctions.GetQuote(CStr(menBuildingType))).Append(",")
            ' Append(Double) formats with the current culture. The same rule on decimal separators
            ' as in the insert therefore holds for every Double in this statement.
            lsSql.Append(" BuildingHeight = ").Append(mdBuildingHeight).Append(",")
            ' PWorkId comes right after BuildingHeight here, while the insert places DeleteStatus
            ' in that position. Order inside a SET list does not change the result.
            lsSql.Append(" PWorkId = ").Append(miPWorkId).Append(",")
            lsSql.Append(" PWorkName = ").Append(clsFunctions.GetQuote(msPWorkName)).Append(",")
            lsSql.Append(" FrontMargin = ").Append(mdFrontMargin).Append(",")
            lsSql.Append(" RearMargin = ").Append(mdRearMargin).Append(",")
            lsSql.Append(" Side1Margin = ").Append(mdSide1Margin).Append(",")
            lsSql.Append(" Side2Margin = ").Append(mdSide2Margin).Append(",")
            ' DeleteStatus is written from the field. An object that was loaded and then updated
            ' keeps the stored status unless the caller changed the property.
            lsSql.Append(" DeleteStatus = ").Append(miDeleteStatus).Append(",")
            lsSql.Append(" NoOfBasement = ").Append(miNoOfBasement).Append(",")
            ' IsChecked is overwritten with the field's value. An object created with New and
            ' never loaded writes 0.
            lsSql.Append(" IsChecked = ").Append(miIsChecked).Append(",")
            lsSql.Append(" PremiumTerraceArea = ").Append(mdPremiumTerraceArea).Append(",")
            'Change for third stage
            lsSql.Append(" ReqFrontMargin = ").Append(mdReqFrontMargin).Append(",")
            lsSql.Append(" ReqRearMargin = ").Append(mdReqRearMargin).Append(",")
            lsSql.Append(" ReqSide1Margin = ").Append(mdReqSide1Margin).Append(",")
            lsSql.Append(" ReqSide2Margin = ").Append(mdReqSide2Margin).Append(",")
            ' The App margins are overwritten as well. Values that UpdateSetBack wrote after this
            ' object was loaded are replaced by the object's older values, unless the object is
            ' reloaded first.
            lsSql.Append(" AppFrontMargin = ").Append(mdAppFrontMargin).Append(",")
            lsSql.Append(" AppRearMargin = ").Append(mdAppRearMargin).Append(",")
            lsSql.Append(" AppSide1Margin = ").Append(mdAppSide1Margin).Append(",")
            lsSql.Append(" AppSide2Margin = ").Append(mdAppSide2Margin).Append(",")
            ' The four remarks go through GetQuote like the other text columns. A NULL remarks
            ' column that was loaded would already have stopped the load, so these fields always
            ' hold text read from the row or set by the caller.
            lsSql.Append(" FrontMarginRemarks  = ").Append(clsFunctions.GetQuote(msFrontMarginRemarks)).Append(",")
            lsSql.Append(" RearMarginRemarks  = ").Append(clsFunctions.GetQuote(msRearMarginRemarks)).Append(",")
            lsSql.Append(" Side1MarginRemarks  = ").Append(clsFunctions.GetQuote(msSide1MarginRemarks)).Append(",")
            lsSql.Append(" Side2MarginRemarks = ").Append(clsFunctions.GetQuote(msSide2MarginRemarks)).Append(",")
            'Change for Second stage
            lsSql.Append(" NO_OF_ResiToilet = ").Append(miNO_OF_ResiToilet).Append(",")
            lsSql.Append(" NO_OF_NonResiToilet = ").Append(miNO_OF_NonResiToilet).Append(",")
            lsSql.Append(" NO_OF_DOORS = ").Append(miNO_OF_DOORS).Append(",")
            lsSql.Append(" NO_OF_RSDOORS = ").Append(miNO_OF_RSDOORS).Append(",")
            lsSql.Append(" NO_OF_WINDOWS = ").Append(miNO_OF_WINDOWS).Append(",")
            ' FLOOR_NO is the only text column in this block, so it alone passes through GetQuote.
            lsSql.Append(" FLOOR_NO = ").Append(clsFunctions.GetQuote(msFLOOR_NO)).Append(",")
            lsSql.Append(" Total_Slab_Area = ").Append(mdTotal_Slab_Area).Append(",")
            lsSql.Append(" NO_OF_Staircases = ").Append(miNO_OF_Staircases).Append(",")
            lsSql.Append(" LiftNos  = ").Append(miLiftNos).Append(",")
            lsSql.Append(" RefugeArea = ").Append(mdRefugeArea).Append(",")
            lsSql.Append(" TypeOfRoof = ").Append(TypeOfRoof).Append(",")
            lsSql.Append(" BldgStruct = ").Append(BldgStruct).Append(",")
            ' NO_Of_Columns is last and has no trailing comma. A column appended after it needs a
            ' comma added here.
            lsSql.Append(" NO_Of_Columns = ").Append(mdNO_Of_Columns)
            ' The leading space keeps "where" from running into the previous value.
            lsSql.Append(" where BuildingId = ").Append(mlBuildingId)

            ' The statement runs on TCDataSource without a transaction. A BuildingId that matches
            ' no row updates nothing, and this method does not check how many rows changed.
            clsDataAccessFunctions.UpdateData(lsSql.ToString(), "TCDataSource")
        Catch ex As Exception
            ' Logging happens before the rethrow, so the log holds the entry even when the caller
            ' handles the exception.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildings", "UpdateBuildingDetails", ex.Message)
            ' Throw ex passes the same exception object up to the caller after logging.
            Throw ex
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Matched against the DeleteStatus column: Used is 0 and Delete is 1. All is -1 and only means
    ''' that no DeleteStatus filter is added.
    ''' </summary>
    Public Enum enBuildStatus
        All = -1
        Used
        Delete
    End Enum

    ''' <summary>
    ''' Loads the buildings of one plot as a DataSet, with optional filters. The defaults add no
    ''' filter: status All, IsChecked -1 and height 0. On error the failure is logged and Nothing is
    ''' returned.
    ''' </summary>
    Public Function GetSantionBuildings(ByVal plPlotId As Long, Optional ByVal miStatus As enBuildStatus = enBuildStatus.All, Optional ByVal miIschecked As Short = -1, Optional ByVal msSortBy As String = "Desc", Optional ByVal pdBuldHeight As Double = 0) As System.Data.DataSet
        ' The query is built in pieces. Each filter below is appended only when its argument
        ' differs from its 'no filter' default.
        Dim lsSql As New System.Text.StringBuilder(200)
        Try
            ' ParentReferenceID is selected along with the columns the object holds.
            ' Ini_BuildingDetails does not read it.
            lsSql.Append(" Select ")
            lsSql.Append(" PlotId, BuildingId, BuildingDetail_Id, Name, No_Of_Pworks,  ")
            lsSql.Append(" BuildingType, BuildingHeight, ")
            lsSql.Append(" DeleteStatus, PWorkId,PWorkName, FrontMargin, RearMargin, Side1Margin, Side2Margin, ")
            lsSql.Append(" NO_Of_Columns,NoOfBasement,IsChecked, PremiumTerraceArea, ")
            lsSql.Append(" ReqFrontMargin , ReqRearMargin , ReqSide1Margin , ReqSide2Margin, ")
            lsSql.Append(" AppFrontMargin , AppRearMargin , AppSide1Margin , AppSide2Margin,  ")
            lsSql.Append(" FrontMarginRemarks , RearMarginRemarks , Side1MarginRemarks , Side2MarginRemarks, ")
            'Change for Second stage
            lsSql.Append(" NO_OF_ResiToilet, NO_OF_NonResiToilet, NO_OF_DOORS, NO_OF_RSDOORS, NO_OF_WINDOWS,")
            'Change for Third stage

            lsSql.Append("  FLOOR_NO, Total_Slab_Area, NO_OF_Staircases, LiftNos , RefugeArea,ParentReferenceID, TypeOfRoof, BldgStruct ")

            lsSql.Append(" From B_SanctionBuildings  ")
            ' The plot id is appended as a number, so the result is always limited to one plot.
            ' Every later condition starts with And.
            lsSql.Append(" WHERE  PlotId = ").Append(plPlotId)
            ' CInt gives 0 for Used and 1 for Delete.
            If miStatus <> enBuildStatus.All Then
                lsSql.Append(" And DeleteStatus=").Append(CInt(miStatus))
            End If
            If miIschecked <> -1 Then
                ' Any value other than -1 is used as a filter, including 0 and 1, and is appended
                ' as a number.
                lsSql.Append(" And IsChecked=").Append(miIschecked)
            End If
            ' The height filter is inclusive and is used only for a value above 0. For example, 15
            ' keeps buildings with BuildingHeight of 15 and more.
            If pdBuldHeight > 0 Then
                lsSql.Append(" And BuildingHeight>=").Append(pdBuldHeight)
            End If
            ' Only ASC or DESC is appended, in any letter case and with surrounding spaces
            ' allowed. Anything else falls back to the SQL default, ascending by BuildingId.
            If UCase(Trim(msSortBy)) = "ASC" OrElse UCase(Trim(msSortBy)) = "DESC" Then
                ' The caller's original text is appended, not the trimmed, upper-cased copy used
                ' for the check. " desc " therefore passes the test and is appended with its
                ' spaces, which SQL ignores. The default, Desc, lists the highest BuildingId
                ' first.
                lsSql.Append(" Order By BuildingId ").Append(msSortBy)
            Else
                lsSql.Append(" Order By BuildingId ")
            End If

            ' The two skipped optional arguments of GetData keep their defaults, and the last one
            ' names the connection. GetBuildingById reads Tables(0) of the same kind of result.
            GetSantionBuildings = clsDataAccessFunctions.GetData(lsSql.ToString, , , "TCDataSource")
        Catch ex As Exception
            ' The function result is never assigned on this path. A caller that reads Tables
            ' without first testing for Nothing fails on its own line, not here.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildings", "GetSantionBuildings", ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills this object from one building row. If no row matches, only BuildingId is reset to 0
    ''' and every other field keeps its earlier value. BuildingId = 0 after the call is the only
    ''' sign that nothing was found. Errors are logged, not rethrown.
    ''' </summary>
    Public Function GetBuildingById(ByVal plBuildingId As Long, Optional ByVal miStatus As enBuildStatus = enBuildStatus.All)
        Dim lsSql As New System.Text.StringBuilder(200)
        ' Holds the query result only long enough to copy its first row into this object.
        Dim lyDataSet As System.Data.DataSet
        Try
            ' The column list matches GetSantionBuildings, so both queries give
            ' Ini_BuildingDetails the same columns.
            lsSql.Append(" Select ")
            lsSql.Append(" PlotId, BuildingId, BuildingDetail_Id, Name, No_Of_Pworks,")
            lsSql.Append(" BuildingType, BuildingHeight, ")
            lsSql.Append(" DeleteStatus, PWorkId,PWorkName, FrontMargin, RearMargin, Side1Margin, ")
            lsSql.Append(" Side2Margin, NO_Of_Columns,NoOfBasement,IsChecked, PremiumTerraceArea, ")
            lsSql.Append(" ReqFrontMargin , ReqRearMargin , ReqSide1Margin , ReqSide2Margin, ")
            lsSql.Append(" AppFrontMargin , AppRearMargin , AppSide1Margin , AppSide2Margin,  ")
            lsSql.Append(" FrontMarginRemarks , RearMarginRemarks , Side1MarginRemarks , Side2MarginRemarks, ")
            'Change for Second stage
            lsSql.Append(" NO_OF_ResiToilet, NO_OF_NonResiToilet, NO_OF_DOORS, NO_OF_RSDOORS, NO_OF_WINDOWS, FLOOR_NO, Total_Slab_Area, NO_OF_Staircases, LiftNos , RefugeArea,ParentReferenceID, TypeOfRoof, BldgStruct ")
            lsSql.Append(" From B_SanctionBuildings  ")
            ' With a status filter, a building whose DeleteStatus differs is treated exactly like
            ' a missing one. For example, loading a building stored with DeleteStatus 1 while
            ' passing enBuildStatus.Used sets BuildingId to 0.
            lsSql.Append(" WHERE  BuildingId = ").Append(plBuildingId)
            If miStatus <> enBuildStatus.All Then
                lsSql.Append(" And DeleteStatus=").Append(CInt(miStatus))
            End If

            ' GetData is given the TCDataSource connection, the same one the insert and the update
            ' use.
            lyDataSet = clsDataAccessFunctions.GetData(lsSql.ToString, , , "TCDataSource")
            ' If GetData returned Nothing, this line would throw. The catch then logs the error
            ' and leaves the object unchanged, without resetting BuildingId.
            If lyDataSet.Tables(0).Rows.Count <> 0 Then
                ' Only the first returned row is copied.
                Call Ini_BuildingDetails(lyDataSet.Tables(0).Rows(0))
            Else
                mlBuildingId = 0
            End If
        Catch ex As Exception
            ' The log entry is filed under the method name GetSantionBuildings. Failures from this
            ' method appear in the log under that name.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildings", "GetSantionBuildings", ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies one row of B_SanctionBuildings into the object through the property setters. Every
    ''' column read here must be present and non-null, because CStr, CLng, CInt and CDbl throw on
    ''' DBNull. When called from GetBuildingById, such an exception is logged there, and the fields
    ''' set before the failing column keep their new values. ParentReferenceID is selected by the
    ''' loaders but not read here.
    ''' </summary>
    Friend Sub Ini_BuildingDetails(ByVal pyDataRow As System.Data.DataRow)
        ' Rows from GetSantionBuildings carry every column read below. Such rows can be passed
        ' here as well as the single row that GetBuildingById fetches.
        PlotId = CLng(pyDataRow("PlotId"))
        ' BuildingId is taken from the row too, so after this call UpdateBuildingDetails targets
        ' the loaded building.
        BuildingId = CLng(pyDataRow("BuildingId"))
        BuildingDetail_Id = CStr(pyDataRow("BuildingDetail_Id"))
        Name = CStr(pyDataRow("Name"))
        No_Of_Pworks = CInt(pyDataRow("No_Of_Pworks"))
        ' The column holds the enum's number, so it is read as Integer first and then cast. CType
        ' accepts a number that has no enum member.
        BuildingType = CType(CInt(pyDataRow("BuildingType")), clsEnums.enBuildingType)
        BuildingHeight = CDbl(pyDataRow("BuildingHeight"))
        ' CShort throws an OverflowException for a stored value outside -32768 to 32767. Stored
        ' values of 0 and 1 convert directly.
        DeleteStatus = CShort(pyDataRow("DeleteStatus"))
        ' PWorkId is read with CLng into the Long property.
        PWorkId = CLng(pyDataRow("PWorkId"))
        PWorkName = CStr(pyDataRow("PWorkName"))
        FrontMargin = CDbl(pyDataRow("FrontMargin"))
        RearMargin = CDbl(pyDataRow("RearMargin"))
        Side1Margin = CDbl(pyDataRow("Side1Margin"))
        Side2Margin = CDbl(pyDataRow("Side2Margin"))
        ' CDbl of a whole-number column gives the same value as a Double, for example 12 becomes
        ' 12.0.
        NO_Of_Columns = CDbl(pyDataRow("NO_Of_Columns"))
        NoOfBasement = CInt(pyDataRow("NoOfBasement"))
        ' IsChecked is read with CShort, so it has the same Short range as DeleteStatus.
        IsChecked = CShort(pyDataRow("IsChecked"))
        PremiumTerraceArea = CDbl(pyDataRow("PremiumTerraceArea"))

        ReqFrontMargin = CDbl(pyDataRow("ReqFrontMargin"))
        ReqRearMargin = CDbl(pyDataRow("ReqRearMargin"))
        ReqSide1Margin = CDbl(pyDataRow("ReqSide1Margin"))
        ReqSide2Margin = CDbl(pyDataRow("ReqSide2Margin"))

        AppFrontMargin = CDbl(pyDataRow("AppFrontMargin"))
        AppRearMargin = CDbl(pyDataRow("AppRearMargin"))
        AppSide1Margin = CDbl(pyDataRow("AppSide1Margin"))
        AppSide2Margin = CDbl(pyDataRow("AppSide2Margin"))
        ' The remarks are read with CStr as the database holds them. Text written by UpdateSetBack
        ' with doubled apostrophes comes back with single ones, because the doubling only escapes
        ' the SQL literal.
        FrontMarginRemarks = CStr(pyDataRow("FrontMarginRemarks"))
        RearMarginRemarks = CStr(pyDataRow("RearMarginRemarks"))
        Side1MarginRemarks = CStr(pyDataRow("Side1MarginRemarks"))
        Side2MarginRemarks = CStr(pyDataRow("Side2MarginRemarks"))

        NO_OF_ResiToilet = CInt(pyDataRow("NO_OF_ResiToilet"))
        NO_OF_NonResiToilet = CInt(pyDataRow("NO_OF_NonResiToilet"))

        NO_OF_DOORS = CInt(pyDataRow("NO_OF_DOORS"))
        NO_OF_RSDOORS = CInt(pyDataRow("NO_OF_RSDOORS"))

        NO_OF_WINDOWS = CInt(pyDataRow("NO_OF_WINDOWS"))

        FLOOR_NO = CStr(pyDataRow("FLOOR_NO"))
        Total_Slab_Area = CDbl(pyDataRow("Total_Slab_Area"))
        'Third Stage
        NO_OF_Staircases = CInt(pyDataRow("NO_OF_Staircases"))
        LiftNos = CInt(pyDataRow("LiftNos"))
        RefugeArea = CDbl(pyDataRow("RefugeArea"))
        ' TypeOfRoof and BldgStruct are the last columns read. If an earlier column fails, these
        ' two keep their old values.
        TypeOfRoof = CInt(pyDataRow("TypeOfRoof"))
        BldgStruct = CInt(pyDataRow("BldgStruct"))

    End Sub
    ''' <summary>
    ''' Removes the row physically; DeleteStatus plays no part here. With plPlotId above 0, the row
    ''' is removed only if it also belongs to that plot, so a mismatched pair deletes nothing. Rows
    ''' in B_SanctionFloors, B_SanctionUnits and B_SanctionBuildingUse that refer to the building
    ''' are not touched by this statement. Errors are logged and rolled back, and nothing is
    ''' returned in either case.
    ''' </summary>
    Public Function DeleteBuilding(ByVal plBuldingID As Long, Optional ByVal plPlotId As Long = 0) As Object
        ' Set only if BeginTrans returns. It is then passed on so that the commit or the rollback
        ' touches only a transaction started here.
        Dim lbStartTrans As Boolean
        Dim lsSql As String
        Try
            ' The transaction covers one statement. The commit or rollback below decides whether
            ' that delete stays.
            lbStartTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' CStr turns the id into digits. For building 7 the statement is Delete From
            ' B_SanctionBuildings where BuildingId = 7.
            lsSql = "Delete From B_SanctionBuildings where BuildingId = " & CStr(plBuldingID)
            If plPlotId > 0 Then
                ' For building 7 on plot 3 the condition becomes BuildingId = 7 And PlotId=3. A
                ' plPlotId of 0 or below adds nothing.
                lsSql = lsSql & " And PlotId=" & plPlotId
            End If

            ' DeleteData runs on TCDataSource, the same connection the transaction was opened on.
            clsDataAccessFunctions.DeleteData(lsSql.ToString(), "TCDataSource")

            ' The method does not check how many rows were removed. A pair that matches nothing is
            ' still committed unless DeleteData throws.
            clsDataAccessFunctions.CommitTrans(lbStartTrans, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildings", "DeleteBuilding", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lbStartTrans, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns one aggregate, Max or Sum, of the chosen value over all buildings of a proposal. It
    ''' can be narrowed by plot IsCheckBy and to one building. The raw cell is returned, so callers
    ''' receive DBNull.Value when nothing matches: an aggregate over no rows still yields one row,
    ''' holding NULL. A value with no branch below returns Nothing. There is no Try here, so a query
    ''' error reaches the caller.
    ''' </summary>
    Public Function GetTotalBuildingvalue(ByVal plProposalID As Long, ByVal menBuldingValue As enBuldingValue, ByVal menCalcType As enCalcType, Optional ByVal psIscheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None, Optional ByVal piBuildingId As Integer = 0) As Object
        ' Built with plain string concatenation. lsSql.ToString at each GetData call returns the
        ' same string.
        Dim lsSql As String
        ' Every branch appends to this prefix the aggregate name taken from menCalcType, one
        ' column and an alias that matches the column read back.
        lsSql = "Select "

        ' The branches compare the enum value one at a time and at most one runs. No branch runs
        ' for a number outside enBuldingValue.
        If menBuldingValue = enBuldingValue.Paid_Passage Then
            ' ToString supplies the function name. For example, Sum with Paid_Passage gives
            ' "Select Sum(BU.Paid_Passage) as Paid_Passage ...". The alias must match the column
            ' name read back from Rows(0).
            lsSql = lsSql & menCalcType.ToString & "(BU.Paid_Passage) as Paid_Passage From B_SanctionBuildings BD "
            ' The plot rows are joined so that the ProposalID and IsCheckBy conditions, which live
            ' on the plot, can limit the buildings.
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            ' Joining the use rows gives one row per use of each building, so Sum adds the value
            ' of every use row. A building without any use row drops out of the result.
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            ' ProposalID is appended as a number. Every later filter begins with And.
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            ' The enum is concatenated as its number, not its name. None adds no IsCheckBy filter.
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            ' An id of 0 or below leaves this filter out, so the aggregate covers the whole
            ' proposal.
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            ' The value is read by the alias given in the Select. For two use rows with
            ' Paid_Passage 4 and 6, Sum gives 10 and Max gives 6.
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Paid_Passage")
        ElseIf menBuldingValue = enBuldingValue.BuildingHeight Then
            ' BuildingHeight, PremiumTerraceArea and NO_OF_Staircases live on the building row.
            ' Their branches leave out the B_SanctionBuildingUse join so each building counts
            ' once, not once per use row.
            lsSql = lsSql & menCalcType.ToString & "(BD.BuildingHeight) as BuildingHeight From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            ' For two buildings of height 12 and 18, Max returns 18 and Sum returns 30.
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("BuildingHeight")
        ElseIf menBuldingValue = enBuldingValue.Individual_TerraceArea Then
            ' Terrace area comes from the use rows. With Sum, a building with two use rows of 20
            ' and 15 contributes 35.
            lsSql = lsSql & menCalcType.ToString & "(BU.Individual_TerraceArea) as Individual_TerraceArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Individual_TerraceArea")
        ElseIf menBuldingValue = enBuldingValue.Paid_StaircaseArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Paid_StaircaseArea) as Paid_StaircaseArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Paid_StaircaseArea")
        ElseIf menBuldingValue = enBuldingValue.Lift Then
            ' The Lift member reads BU.Total_LiftArea and returns it under the alias
            ' Total_LiftArea, so the enum name and the column name differ here.
            lsSql = lsSql & menCalcType.ToString & "(BU.Total_LiftArea) as Total_LiftArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Total_LiftArea")
        ElseIf menBuldingValue = enBuldingValue.Passage Then
            ' Passage maps to BU.Total_Passage, not to a column named Passage. Paid_Passage has
            ' its own branch above.
            lsSql = lsSql & menCalcType.ToString & "(BU.Total_Passage) as Total_Passage From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Total_Passage")
        ElseIf menBuldingValue = enBuldingValue.FSI Then
            ' The alias is Resi_FSI, not FSI, and the read at the end of this branch uses that
            ' name. Both must change together.
            lsSql = lsSql & menCalcType.ToString & "(BU.FSI) as Resi_FSI From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Resi_FSI")
        ElseIf menBuldingValue = enBuldingValue.No_OF_Tenements Then
            ' No_Of_Tenements is aggregated like the areas. Sum gives the total over every
            ' matching use row, and Max gives the largest single entry.
            lsSql = lsSql & menCalcType.ToString & "(BU.No_Of_Tenements) as No_Of_Tenements From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("No_Of_Tenements")
        ElseIf menBuldingValue = enBuldingValue.Balcony_Area Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Balcony_Area) as Balcony_Area From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Balcony_Area")
        ElseIf menBuldingValue = enBuldingValue.LiftMachineRoomArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.LiftMachineRoomArea) as LiftMachineRoomArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("LiftMachineRoomArea")
        ElseIf menBuldingValue = enBuldingValue.Enclosed_Balcony_Area Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Enclosed_Balcony_Area) as Enclosed_Balcony_Area From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Enclosed_Balcony_Area")
        ElseIf menBuldingValue = enBuldingValue.Paid_LiftArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Paid_LiftArea) as Paid_LiftArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Paid_LiftArea")
        ElseIf menBuldingValue = enBuldingValue.PremiumTerraceArea Then
            lsSql = lsSql & menCalcType.ToString & "(BD.PremiumTerraceArea) as PremiumTerraceArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "

            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("PremiumTerraceArea")
        ElseIf menBuldingValue = enBuldingValue.AHU_Area Then
            lsSql = lsSql & menCalcType.ToString & "(BU.AHU_Area) as AHU_Area From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("AHU_Area")
        ElseIf menBuldingValue = enBuldingValue.NO_OF_Staircases Then
            ' The count stored on each building row is aggregated. Sum over three buildings with
            ' 2, 1 and 2 staircases returns 5, and Max returns 2.
            lsSql = lsSql & menCalcType.ToString & "(BD.NO_OF_Staircases) as NO_OF_Staircases From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            If piBuildingId > 0 Then
                lsSql = lsSql & " And BD.BuildingId =" & piBuildingId
            End If
            GetTotalBuildingvalue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("NO_OF_Staircases")
        End If
    End Function
    ''' <summary>
    ''' Same aggregates as GetTotalBuildingvalue, narrowed to one building use instead of one
    ''' building. The use filter exists only in branches that join B_SanctionBuildingUse.
    ''' BuildingHeight, PremiumTerraceArea and NO_OF_Staircases ignore penBuildingUse and aggregate
    ''' over every building of the proposal. There is no Try, so errors reach the caller.
    ''' </summary>
    Public Function GetBuildingvalueByUse(ByVal plProposalID As Long, ByVal menBuldingValue As enBuldingValue, ByVal menCalcType As enCalcType, ByVal penBuildingUse As clsEnums.enBuildingUse, Optional ByVal psIscheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As Object
        ' Each branch repeats the matching query of GetTotalBuildingvalue, with the building
        ' filter replaced by a use filter. When a column is added, both functions need the same
        ' new branch.
        Dim lsSql As String
        lsSql = "Select "

        If menBuldingValue = enBuldingValue.Paid_Passage Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Paid_Passage) as Paid_Passage From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If penBuildingUse <> clsEnums.enBuildingUse.All Then
                ' GetHashCode of an Integer-based enum equals its numeric value, so this writes
                ' the use code as a number. enBuildingUse.All skips the filter.
                lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            End If
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Paid_Passage")
        ElseIf menBuldingValue = enBuldingValue.BuildingHeight Then
            lsSql = lsSql & menCalcType.ToString & "(BD.BuildingHeight) as BuildingHeight From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            ' No use filter is applied in this branch, so two calls that differ only in
            ' penBuildingUse return the same height.
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("BuildingHeight")
        ElseIf menBuldingValue = enBuldingValue.Individual_TerraceArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Individual_TerraceArea) as Individual_TerraceArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If penBuildingUse <> clsEnums.enBuildingUse.All Then
                lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            End If
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Individual_TerraceArea")
        ElseIf menBuldingValue = enBuldingValue.Paid_StaircaseArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Paid_StaircaseArea) as Paid_StaircaseArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If penBuildingUse <> clsEnums.enBuildingUse.All Then
                lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            End If
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Paid_StaircaseArea")
        ElseIf menBuldingValue = enBuldingValue.Lift Then
            ' As in GetTotalBuildingvalue, Lift reads BU.Total_LiftArea under that alias.
            lsSql = lsSql & menCalcType.ToString & "(BU.Total_LiftArea) as Total_LiftArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If penBuildingUse <> clsEnums.enBuildingUse.All Then
                lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            End If
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Total_LiftArea")
        ElseIf menBuldingValue = enBuldingValue.Passage Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Total_Passage) as Total_Passage From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If penBuildingUse <> clsEnums.enBuildingUse.All Then
                lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            End If
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Total_Passage")
        ElseIf menBuldingValue = enBuldingValue.FSI Then
            ' The same Resi_FSI alias is written here and read back at the end of this branch, as
            ' in GetTotalBuildingvalue.
            lsSql = lsSql & menCalcType.ToString & "(BU.FSI) as Resi_FSI From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If penBuildingUse <> clsEnums.enBuildingUse.All Then
                lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            End If
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Resi_FSI")
        ElseIf menBuldingValue = enBuldingValue.No_OF_Tenements Then
            lsSql = lsSql & menCalcType.ToString & "(BU.No_Of_Tenements) as No_Of_Tenements From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If penBuildingUse <> clsEnums.enBuildingUse.All Then
                lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            End If
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("No_Of_Tenements")
        ElseIf menBuldingValue = enBuldingValue.Balcony_Area Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Balcony_Area) as Balcony_Area From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If penBuildingUse <> clsEnums.enBuildingUse.All Then
                lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            End If
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Balcony_Area")
        ElseIf menBuldingValue = enBuldingValue.LiftMachineRoomArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.LiftMachineRoomArea) as LiftMachineRoomArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If penBuildingUse <> clsEnums.enBuildingUse.All Then
                lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            End If
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("LiftMachineRoomArea")
        ElseIf menBuldingValue = enBuldingValue.Enclosed_Balcony_Area Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Enclosed_Balcony_Area) as Enclosed_Balcony_Area From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If penBuildingUse <> clsEnums.enBuildingUse.All Then
                lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            End If
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Enclosed_Balcony_Area")
        ElseIf menBuldingValue = enBuldingValue.Paid_LiftArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Paid_LiftArea) as Paid_LiftArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If penBuildingUse <> clsEnums.enBuildingUse.All Then
                lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            End If
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Paid_LiftArea")

        ElseIf menBuldingValue = enBuldingValue.PremiumTerraceArea Then
            lsSql = lsSql & menCalcType.ToString & "(BD.PremiumTerraceArea) as PremiumTerraceArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("PremiumTerraceArea")
        ElseIf menBuldingValue = enBuldingValue.AHU_Area Then
            lsSql = lsSql & menCalcType.ToString & "(BU.AHU_Area) as AHU_Area From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If penBuildingUse <> clsEnums.enBuildingUse.All Then
                lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            End If
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("AHU_Area")
        ElseIf menBuldingValue = enBuldingValue.NO_OF_Staircases Then
            lsSql = lsSql & menCalcType.ToString & "(BD.NO_OF_Staircases) as NO_OF_Staircases From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUse = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("NO_OF_Staircases")

        End If
    End Function

    ''' <summary>
    ''' The BuildingUse filter is always added here, with no All value that skips it. Only values
    ''' with a branch below are handled; PremiumTerraceArea and NO_OF_Staircases fall through and
    ''' return Nothing.
    ''' </summary>
    Public Function GetBuildingvalueByUseLORRETOR(ByVal plProposalID As Long, ByVal menBuldingValue As enBuldingValue, ByVal menCalcType As enCalcType, ByVal penBuildingUse As clsEnums.enBuildingUseLORRETOR, Optional ByVal psIscheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As Object
        ' Uses the same column-by-column branches as GetBuildingvalueByUse. The use code comes
        ' from clsEnums.enBuildingUseLORRETOR instead and is applied on every call.
        Dim lsSql As String
        lsSql = "Select "

        If menBuldingValue = enBuldingValue.Paid_Passage Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Paid_Passage) as Paid_Passage From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            ' GetHashCode gives the enum's number, so each call adds BU.BuildingUse equal to that
            ' number.
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Paid_Passage")
        ElseIf menBuldingValue = enBuldingValue.BuildingHeight Then
            ' Unlike the other height queries, this one joins the use rows so that the use filter
            ' can apply. A building of height 30 with two matching use rows then appears twice:
            ' Max still gives 30, but Sum gives 60.
            lsSql = lsSql & menCalcType.ToString & "(BD.BuildingHeight) as BuildingHeight From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("BuildingHeight")
        ElseIf menBuldingValue = enBuldingValue.Individual_TerraceArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Individual_TerraceArea) as Individual_TerraceArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Individual_TerraceArea")
        ElseIf menBuldingValue = enBuldingValue.Paid_StaircaseArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Paid_StaircaseArea) as Paid_StaircaseArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Paid_StaircaseArea")
        ElseIf menBuldingValue = enBuldingValue.Lift Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Total_LiftArea) as Total_LiftArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Total_LiftArea")
        ElseIf menBuldingValue = enBuldingValue.Passage Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Total_Passage) as Total_Passage From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Total_Passage")
        ElseIf menBuldingValue = enBuldingValue.FSI Then
            lsSql = lsSql & menCalcType.ToString & "(BU.FSI) as Resi_FSI From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Resi_FSI")
        ElseIf menBuldingValue = enBuldingValue.No_OF_Tenements Then
            lsSql = lsSql & menCalcType.ToString & "(BU.No_Of_Tenements) as No_Of_Tenements From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("No_Of_Tenements")
        ElseIf menBuldingValue = enBuldingValue.Balcony_Area Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Balcony_Area) as Balcony_Area From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Balcony_Area")
        ElseIf menBuldingValue = enBuldingValue.LiftMachineRoomArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.LiftMachineRoomArea) as LiftMachineRoomArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("LiftMachineRoomArea")
        ElseIf menBuldingValue = enBuldingValue.Enclosed_Balcony_Area Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Enclosed_Balcony_Area) as Enclosed_Balcony_Area From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Enclosed_Balcony_Area")
        ElseIf menBuldingValue = enBuldingValue.Paid_LiftArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Paid_LiftArea) as Paid_LiftArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Paid_LiftArea")
        ElseIf menBuldingValue = enBuldingValue.AHU_Area Then
            lsSql = lsSql & menCalcType.ToString & "(BU.AHU_Area) as AHU_Area From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueByUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("AHU_Area")
        End If
    End Function

    ''' <summary>
    ''' Turns a comma-separated list into the body of an SQL IN ( ) clause. Items that parse as
    ''' whole numbers are written back in plain form. Every other item becomes a quoted literal with
    ''' each apostrophe doubled. Example: "5, 07, 'A''B', Hall" gives 5,7,'A''B','Hall'.
    ''' </summary>
    Private Function GetSubUseList(ByVal psList As String) As String
        ' Collects each normalised item so the list can be joined with commas at the end.
        Dim lsItems As New System.Collections.Generic.List(Of String)
        ' Receives the parsed number. Its value is used only when TryParse succeeds.
        Dim llValue As Long
        ' Nothing is treated as an empty string. Split then yields one empty item, which becomes
        ' '' so the IN list is never empty. An empty slot, as in "1,,2", likewise becomes 1,'',2.
        For Each lsItem As String In Split(If(psList, ""), ",")
            ' Trimming comes first, so " 5 " is read as the number 5 and " 'A' " is recognised as
            ' an item that is already quoted.
            lsItem = Trim(lsItem)
            ' Long.TryParse accepts a leading sign, so "-3" stays numeric. A value too large for
            ' Long fails to parse and is quoted as text instead.
            If Long.TryParse(lsItem, llValue) Then
                ' The parsed value is written back, not the original text, which drops leading
                ' zeros and a plus sign. For example, "+007" becomes 7.
                lsItems.Add(CStr(llValue))
            Else
                ' An item already wrapped in apostrophes is unwrapped and its doubled apostrophes
                ' are collapsed, so the next step does not quote it twice. A lone apostrophe has
                ' length 1 and is not unwrapped; it is doubled on the next step and ends up as
                ' ''''.
                If lsItem.Length >= 2 AndAlso lsItem.StartsWith("'") AndAlso lsItem.EndsWith("'") Then
                    ' Substring drops the first and last characters, and Replace then turns each
                    ' doubled apostrophe back into one. 'X''Y' becomes X'Y before it is quoted
                    ' again on the next step.
                    lsItem = Replace(lsItem.Substring(1, lsItem.Length - 2), "''", "'")
                End If
                ' An unquoted item with an apostrophe inside, such as X'Y, becomes 'X''Y'.
                lsItems.Add("'" & Replace(lsItem, "'", "''") & "'")
            End If
        Next
        ' Items keep their input order and duplicates stay in the list. An IN test treats a
        ' repeated value the same as a single one.
        Return String.Join(",", lsItems)
    End Function

    ''' <summary>
    ''' Filters on BuildingSubUse with IN against a list passed as text, which may mix numbers and
    ''' names (see GetSubUseList). PremiumTerraceArea, AHU_Area and NO_OF_Staircases have no branch
    ''' and return Nothing.
    ''' </summary>
    Public Function GetBuildingvalueBySubUseLORRETOR(ByVal plProposalID As Long, ByVal menBuldingValue As enBuldingValue, ByVal menCalcType As enCalcType, ByVal penBuildingSubUse As String, Optional ByVal psIscheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As Object
        Dim lsSql As String
        ' The caller's list is replaced by its normalised form before any branch runs, so every IN
        ' clause below gets the same text.
        penBuildingSubUse = GetSubUseList(penBuildingSubUse)
        ' Built fresh on each call, and only the chosen branch appends to it.
        lsSql = "Select "

        If menBuldingValue = enBuldingValue.Paid_Passage Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Paid_Passage) as Paid_Passage From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            ' The normalised list goes between the brackets. "3,5" gives In (3,5), and an empty
            ' argument gives In ('').
            lsSql = lsSql & " And BU.BuildingSubUse In (" & penBuildingSubUse & ")"
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueBySubUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Paid_Passage")
        ElseIf menBuldingValue = enBuldingValue.BuildingHeight Then
            ' This height branch joins the use rows for the sub-use filter, so Sum counts a
            ' building once for each matching use row. Max is not affected.
            lsSql = lsSql & menCalcType.ToString & "(BD.BuildingHeight) as BuildingHeight From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingSubUse In (" & penBuildingSubUse & ")"
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueBySubUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("BuildingHeight")
        ElseIf menBuldingValue = enBuldingValue.Individual_TerraceArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Individual_TerraceArea) as Individual_TerraceArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingSubUse In (" & penBuildingSubUse & ")"
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueBySubUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Individual_TerraceArea")
        ElseIf menBuldingValue = enBuldingValue.Paid_StaircaseArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Paid_StaircaseArea) as Paid_StaircaseArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingSubUse In (" & penBuildingSubUse & ")"
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueBySubUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Paid_StaircaseArea")
        ElseIf menBuldingValue = enBuldingValue.Lift Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Total_LiftArea) as Total_LiftArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingSubUse In (" & penBuildingSubUse & ")"
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueBySubUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Total_LiftArea")
        ElseIf menBuldingValue = enBuldingValue.Passage Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Total_Passage) as Total_Passage From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingSubUse In (" & penBuildingSubUse & ")"
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueBySubUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Total_Passage")
        ElseIf menBuldingValue = enBuldingValue.FSI Then
            lsSql = lsSql & menCalcType.ToString & "(BU.FSI) as Resi_FSI From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingSubUse In (" & penBuildingSubUse & ")"
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueBySubUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Resi_FSI")
        ElseIf menBuldingValue = enBuldingValue.No_OF_Tenements Then
            lsSql = lsSql & menCalcType.ToString & "(BU.No_Of_Tenements) as No_Of_Tenements From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingSubUse In (" & penBuildingSubUse & ")"
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueBySubUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("No_Of_Tenements")
        ElseIf menBuldingValue = enBuldingValue.Balcony_Area Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Balcony_Area) as Balcony_Area From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingSubUse In (" & penBuildingSubUse & ")"
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueBySubUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Balcony_Area")
        ElseIf menBuldingValue = enBuldingValue.LiftMachineRoomArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.LiftMachineRoomArea) as LiftMachineRoomArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingSubUse In (" & penBuildingSubUse & ")"
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueBySubUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("LiftMachineRoomArea")
        ElseIf menBuldingValue = enBuldingValue.Enclosed_Balcony_Area Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Enclosed_Balcony_Area) as Enclosed_Balcony_Area From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingSubUse In (" & penBuildingSubUse & ")"
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueBySubUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Enclosed_Balcony_Area")
        ElseIf menBuldingValue = enBuldingValue.Paid_LiftArea Then
            lsSql = lsSql & menCalcType.ToString & "(BU.Paid_LiftArea) as Paid_LiftArea From B_SanctionBuildings BD "
            lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
            lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
            lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
            lsSql = lsSql & " And BU.BuildingSubUse In (" & penBuildingSubUse & ")"
            If psIscheckBy <> clsEnums.enPlotDetails.None Then
                lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
            End If
            GetBuildingvalueBySubUseLORRETOR = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0).Rows(0)("Paid_LiftArea")
        End If
    End Function

    ''' <summary>
    ''' Finds a building of a plot by its Name. The id is narrowed with CInt, so an id above
    ''' 2,147,483,647 overflows. That error, like any other, is logged and the function returns 0.
    ''' </summary>
    Public Function GetBuildingID(ByVal plPlotId As Long, ByVal psBuildingNo As String) As Integer
        Dim lsSql As New System.Text.StringBuilder(200)
        Try
            ' Only BuildingId is selected, so the query yields a single column for GetValue to
            ' read.
            lsSql.Append(" Select BuildingId From B_SanctionBuildings  ")
            lsSql.Append(" WHERE  PlotId = ").Append(plPlotId)
            ' The Name condition is an equality test on the whole stored text, quoted through
            ' GetQuote.
            lsSql.Append(" AND Name = ").Append(clsFunctions.GetQuote(psBuildingNo))
            ' CInt turns the returned value into the Integer result. For a stored id of 12, the
            ' function returns 12.
            GetBuildingID = CInt(clsDataAccessFunctions.GetValue(lsSql.ToString, "TCDataSource"))
        Catch ex As Exception
            ' This log entry names the class as BP_ProposalBuilding, so failures from this method
            ' are filed under that name.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_ProposalBuilding", "GetBuildingID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the floor rows of one building. The inner join counts only floors whose building row
    ''' still exists. Returns 0 on failure.
    ''' </summary>
    Public Function GetBuildingFloors(ByVal plBuildingId As Long) As Integer
        Dim lsSql As New System.Text.StringBuilder(200)
        Try
            ' Count of SF.FloorId skips floor rows whose FloorId is NULL. Without GROUP BY, Count
            ' always yields one row, which holds 0 when nothing matches.
            lsSql.Append(" Select Count(SF.FloorId) as Total From B_SanctionFloors SF Inner Join B_SanctionBuildings SB On SF.BuildingId=SB.BuildingId  ")
            ' The filter is on SF.BuildingId, the same value the join compares with SB.BuildingId.
            lsSql.Append(" WHERE  SF.BuildingId = ").Append(plBuildingId)
            ' For a building with five floor rows, the result is 5.
            GetBuildingFloors = CInt(clsDataAccessFunctions.GetValue(lsSql.ToString, "TCDataSource"))
        Catch ex As Exception
            ' As in GetBuildingID, the log entry uses the class name BP_ProposalBuilding.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_ProposalBuilding", "GetBuildingFloors", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the units of Type 1 on every floor of one building by joining units to floors and
    ''' floors to the building. On failure it returns 0, because the function result is then never
    ''' assigned.
    ''' </summary>
    Public Function GetBuildingFloorFlat(ByVal plBuildingId As Long) As Integer
        Dim lsSql As New System.Text.StringBuilder(200)
        Try
            ' Units reach the building only through their floor, so a unit whose FloorId matches
            ' no floor row is not counted.
            lsSql.Append(" Select Count(SU.UnitId) as Total From B_SanctionUnits SU Inner Join B_SanctionFloors SF On SU.FloorId=SF.FloorId ")
            lsSql.Append(" Inner Join B_SanctionBuildings SB On SF.BuildingId=SB.BuildingId  ")
            ' Units with Type 1 are counted here and Type above 1 by GetBuildingFloorShop. A Type
            ' of 0 or below falls in neither count.
            lsSql.Append(" WHERE  SU.Type=1 And SB.BuildingId = ").Append(plBuildingId)
            ' For example, two floors with 4 and 3 units of Type 1 give 7.
            GetBuildingFloorFlat = CInt(clsDataAccessFunctions.GetValue(lsSql.ToString, "TCDataSource"))
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_ProposalBuilding", "GetBuildingFloorFlat", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the units of one building whose Type is above 1, through the same joins as
    ''' GetBuildingFloorFlat. On failure it returns 0.
    ''' </summary>
    Public Function GetBuildingFloorShop(ByVal plBuildingId As Long) As Integer
        Dim lsSql As New System.Text.StringBuilder(200)
        Try
            lsSql.Append(" Select Count(SU.UnitId) as Total From B_SanctionUnits SU Inner Join B_SanctionFloors SF On SU.FloorId=SF.FloorId ")
            lsSql.Append(" Inner Join B_SanctionBuildings SB On SF.BuildingId=SB.BuildingId  ")
            ' Units of Type 2 and of Type 3 are both counted here. Two of each give 4.
            lsSql.Append(" WHERE  SU.Type>1 And SB.BuildingId = ").Append(plBuildingId)
            GetBuildingFloorShop = CInt(clsDataAccessFunctions.GetValue(lsSql.ToString, "TCDataSource"))
        Catch ex As Exception
            ' The log entry names GetBuildingFloorFlat as the method, so failures here appear
            ' under that name.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_ProposalBuilding", "GetBuildingFloorFlat", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes NoOfBasement straight to the table and leaves this object's NoOfBasement unchanged. A
    ''' later UpdateBuildingDetails from an object holding the earlier value writes that value back.
    ''' Failures are logged only.
    ''' </summary>
    Public Function UpdateBasement(ByVal piBuildingId As Integer, ByVal piNoOfBasement As Integer)
        Dim lsSql As String
        Try
            ' Both values are Integers turned into digits with CStr. For building 7 with 2
            ' basements, the statement sets NoOfBasement=2 Where BuildingId=7. Because
            ' piBuildingId is Integer, an id above the Integer range cannot be passed here.
            lsSql = " Update B_SanctionBuildings Set NoOfBasement=" & CStr(piNoOfBasement) & " Where BuildingId=" & CStr(piBuildingId)
            ' No transaction is opened. A BuildingId that matches no row changes nothing.
            clsDataAccessFunctions.UpdateData(lsSql.ToString(), "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildings", "UpdateBasement", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' All is 1 and Building_UseWise is 2. Only Building_UseWise applies the building-use filter in
    ''' GetTotalBuildingAllvalue.
    ''' </summary>
    Public Enum enBuildTyp
        All = 1
        Building_UseWise
    End Enum

    ''' <summary>
    ''' Numbered from 1: BuildingHeight is 1 and NO_OF_Staircases is 15. Each member needs its own
    ''' branch in the aggregate functions, or those functions return Nothing for it.
    ''' </summary>
    Public Enum enBuldingValue
        BuildingHeight = 1
        Individual_TerraceArea
        Paid_StaircaseArea
        ''' <summary>
        ''' Lift selects BU.Total_LiftArea, not the LiftNos count on the building row.
        ''' </summary>
        Lift
        ''' <summary>
        ''' Passage selects BU.Total_Passage.
        ''' </summary>
        Passage
        FSI
        No_OF_Tenements
        Paid_Passage
        Balcony_Area
        LiftMachineRoomArea
        Enclosed_Balcony_Area
        Paid_LiftArea
        PremiumTerraceArea
        AHU_Area
        NO_OF_Staircases
    End Enum
    ''' <summary>
    ''' The member names are put into the SQL through ToString, so Max becomes MAX( ) and Sum
    ''' becomes SUM( ). Renaming a member, or adding one that is not an SQL aggregate function,
    ''' breaks every query built from it. As numbers, Max is 0 and Sum is 1.
    ''' </summary>
    Public Enum enCalcType
        Max
        Sum
    End Enum

    ''' <summary>
    ''' Returns a one-row DataSet with every building value aggregated at once for a proposal.
    ''' Isnull turns empty aggregates into 0, unlike the single-value functions, which hand back
    ''' NULL. In both Max branches, RRRate, Excess_Balacony, PremiumTerraceArea and GrossPlotArea
    ''' remain Sum; only the other columns take the maximum. An unknown BuildType or calc type
    ''' returns Nothing.
    ''' </summary>
    Public Function GetTotalBuildingAllvalue(ByVal plProposalID As Long, ByVal menCalcType As enCalcType, ByVal BuildType As enBuildTyp, Optional ByVal psIscheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None, Optional ByVal penBuildingUse As clsEnums.enBuildingUse = clsEnums.enBuildingUse.All) As System.Data.DataSet
        ' Holds one of four Select statements, chosen by BuildType and menCalcType. All four share
        ' the same columns, aliases and joins.
        Dim lsSql As String
        ' penBuildingUse is read only in the Building_UseWise branch; with enBuildTyp.All it has
        ' no effect.
        If BuildType = enBuildTyp.All Then
            ' Only Sum and Max have a statement within each BuildType. The two differ only in the
            ' aggregate applied to the first thirteen columns, up to ReadyRecknorRate.
            If menCalcType = enCalcType.Sum Then
                ' Seventeen columns come back, each wrapped in Isnull. All of them are summed over
                ' the joined rows, so a value held on the plot or building row is added once per
                ' use row. A plot with GrossPlotArea 1000 and one building with three use rows
                ' gives 3000.
                lsSql = "Select Isnull(Sum(BU.Paid_Passage),0) as Paid_Passage, Isnull(Sum(BD.BuildingHeight),0) as BuildingHeight, Isnull(Sum(BU.Individual_TerraceArea),0) as Individual_TerraceArea, Isnull(Sum(BU.Paid_StaircaseArea),0) as Paid_StaircaseArea, Isnull(Sum(BU.Total_LiftArea),0) as Total_LiftArea, Isnull(Sum(BU.Total_Passage),0) as Total_Passage,Isnull(Sum(BU.FSI),0) as Resi_FSI, Isnull(Sum(BU.No_Of_Tenements),0) as No_Of_Tenements, Isnull(Sum(BU.Balcony_Area),0) as Balcony_Area, Isnull(Sum(BU.LiftMachineRoomArea),0) as LiftMachineRoomArea, Isnull(Sum(BU.Enclosed_Balcony_Area),0) as Enclosed_Balcony_Area, Isnull(Sum(BU.Paid_LiftArea),0) as Paid_LiftArea, Isnull(Sum(PD.ReadyRecknorRate),0) as ReadyRecknorRate, Isnull(Sum(BPT.ReadyRecknorRate),0) as RRRate, "
                lsSql = lsSql & " Isnull(Sum(PD.Excess_Balacony),0) as Excess_Balacony, Isnull(Sum(BD.PremiumTerraceArea),0) as PremiumTerraceArea, "
                lsSql = lsSql & " Isnull(Sum(PD.GrossPlotArea),0) as GrossPlotArea From B_SanctionBuildings BD "
                lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
                ' Because of the inner join on use rows, a building with no use row adds nothing
                ' to any column, including its height and its premium terrace area.
                lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
                ' The left outer join keeps the building rows when BPTMC_PlotDetails has no row
                ' for the proposal. RRRate then comes out as 0 through Isnull.
                lsSql = lsSql & " Left Outer Join BPTMC_PlotDetails BPT On BPT.ProposalId=PD.ProposalId "
                lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
                If psIscheckBy <> clsEnums.enPlotDetails.None Then
                    lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
                End If
                ' The DataSet from GetData is returned without any check. An aggregate without
                ' GROUP BY still yields one row, so a proposal with no matching buildings gives
                ' one row of zeros through Isnull.
                GetTotalBuildingAllvalue = clsDataAccessFunctions.GetData(lsSql.ToString)
            ElseIf menCalcType = enCalcType.Max Then
                ' Here the first thirteen columns use Max. For two use rows with FSI 1.5 and 2,
                ' Resi_FSI is 2.
                lsSql = "Select Isnull(Max(BU.Paid_Passage),0) as Paid_Passage, Isnull(Max(BD.BuildingHeight),0) as BuildingHeight, Isnull(Max(BU.Individual_TerraceArea),0) as Individual_TerraceArea, Isnull(Max(BU.Paid_StaircaseArea),0) as Paid_StaircaseArea, Isnull(Max(BU.Total_LiftArea),0) as Total_LiftArea, Isnull(Max(BU.Total_Passage),0) as Total_Passage,Isnull(Max(BU.FSI),0) as Resi_FSI, Isnull(Max(BU.No_Of_Tenements),0) as No_Of_Tenements, Isnull(Max(BU.Balcony_Area),0) as Balcony_Area, Isnull(Max(BU.LiftMachineRoomArea),0) as LiftMachineRoomArea, Isnull(Max(BU.Enclosed_Balcony_Area),0) as Enclosed_Balcony_Area, Isnull(Max(BU.Paid_LiftArea),0) as Paid_LiftArea, Isnull(Max(PD.ReadyRecknorRate),0) as ReadyRecknorRate, Isnull(Sum(BPT.ReadyRecknorRate),0) as RRRate, "
                lsSql = lsSql & " Isnull(Sum(PD.Excess_Balacony),0) as Excess_Balacony, Isnull(Sum(BD.PremiumTerraceArea),0) as PremiumTerraceArea, "
                lsSql = lsSql & " Isnull(Sum(PD.GrossPlotArea),0) as GrossPlotArea From B_SanctionBuildings BD "
                lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
                lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
                lsSql = lsSql & " Left Outer Join BPTMC_PlotDetails BPT On BPT.ProposalId=PD.ProposalId "
                lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
                If psIscheckBy <> clsEnums.enPlotDetails.None Then
                    lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
                End If
                GetTotalBuildingAllvalue = clsDataAccessFunctions.GetData(lsSql.ToString)
            End If

        ElseIf BuildType = enBuildTyp.Building_UseWise Then
            If menCalcType = enCalcType.Sum Then
                ' Has the same seventeen columns as the Sum statement for BuildType All. Only the
                ' optional BuildingUse filter below differs.
                lsSql = "Select Isnull(Sum(BU.Paid_Passage),0) as Paid_Passage, Isnull(Sum(BD.BuildingHeight),0) as BuildingHeight, Isnull(Sum(BU.Individual_TerraceArea),0) as Individual_TerraceArea, Isnull(Sum(BU.Paid_StaircaseArea),0) as Paid_StaircaseArea, Isnull(Sum(BU.Total_LiftArea),0) as Total_LiftArea, Isnull(Sum(BU.Total_Passage),0) as Total_Passage,Isnull(Sum(BU.FSI),0) as Resi_FSI, Isnull(Sum(BU.No_Of_Tenements),0) as No_Of_Tenements, Isnull(Sum(BU.Balcony_Area),0) as Balcony_Area, Isnull(Sum(BU.LiftMachineRoomArea),0) as LiftMachineRoomArea, Isnull(Sum(BU.Enclosed_Balcony_Area),0) as Enclosed_Balcony_Area, Isnull(Sum(BU.Paid_LiftArea),0) as Paid_LiftArea, Isnull(Sum(PD.ReadyRecknorRate),0) as ReadyRecknorRate, Isnull(Sum(BPT.ReadyRecknorRate),0) as RRRate, "
                lsSql = lsSql & " Isnull(Sum(PD.Excess_Balacony),0) as Excess_Balacony, Isnull(Sum(BD.PremiumTerraceArea),0) as PremiumTerraceArea, "
                lsSql = lsSql & " Isnull(Sum(PD.GrossPlotArea),0) as GrossPlotArea From B_SanctionBuildings BD "
                lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
                lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
                lsSql = lsSql & " Left Outer Join BPTMC_PlotDetails BPT On BPT.ProposalId=PD.ProposalId "
                lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
                ' enBuildingUse.All leaves the use filter out, so this branch then gives the same
                ' result as BuildType All.
                If penBuildingUse <> clsEnums.enBuildingUse.All Then
                    lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
                End If
                If psIscheckBy <> clsEnums.enPlotDetails.None Then
                    lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
                End If
                GetTotalBuildingAllvalue = clsDataAccessFunctions.GetData(lsSql.ToString)
            ElseIf menCalcType = enCalcType.Max Then
                lsSql = "Select Isnull(Max(BU.Paid_Passage),0) as Paid_Passage, Isnull(Max(BD.BuildingHeight),0) as BuildingHeight, Isnull(Max(BU.Individual_TerraceArea),0) as Individual_TerraceArea, Isnull(Max(BU.Paid_StaircaseArea),0) as Paid_StaircaseArea, Isnull(Max(BU.Total_LiftArea),0) as Total_LiftArea, Isnull(Max(BU.Total_Passage),0) as Total_Passage,Isnull(Max(BU.FSI),0) as Resi_FSI, Isnull(Max(BU.No_Of_Tenements),0) as No_Of_Tenements, Isnull(Max(BU.Balcony_Area),0) as Balcony_Area, Isnull(Max(BU.LiftMachineRoomArea),0) as LiftMachineRoomArea, Isnull(Max(BU.Enclosed_Balcony_Area),0) as Enclosed_Balcony_Area, Isnull(Max(BU.Paid_LiftArea),0) as Paid_LiftArea, Isnull(Max(PD.ReadyRecknorRate),0) as ReadyRecknorRate, Isnull(Sum(BPT.ReadyRecknorRate),0) as RRRate, "
                lsSql = lsSql & " Isnull(Sum(PD.Excess_Balacony),0) as Excess_Balacony, Isnull(Sum(BD.PremiumTerraceArea),0) as PremiumTerraceArea, "
                lsSql = lsSql & " Isnull(Sum(PD.GrossPlotArea),0) as GrossPlotArea From B_SanctionBuildings BD "
                lsSql = lsSql & " Inner Join B_SanctionPlots PD On PD.PlotID=BD.PlotID "
                lsSql = lsSql & " Inner Join B_SanctionBuildingUse BU On BU.BuildingId=BD.BuildingId "
                lsSql = lsSql & " Left Outer Join BPTMC_PlotDetails BPT On BPT.ProposalId=PD.ProposalId "
                lsSql = lsSql & " Where PD.ProposalID=" & plProposalID
                If penBuildingUse <> clsEnums.enBuildingUse.All Then
                    lsSql = lsSql & " And BU.BuildingUse=" & penBuildingUse.GetHashCode
                End If
                If psIscheckBy <> clsEnums.enPlotDetails.None Then
                    lsSql = lsSql & " And PD.IsCheckBy =" & psIscheckBy
                End If
                GetTotalBuildingAllvalue = clsDataAccessFunctions.GetData(lsSql.ToString)
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a setback table for report screens, four rows per building: front, rear, side 1 and
    ''' side 2. On DB2 the rows are written to tmpBuildingDetails and read back. On any other source
    ''' the stored procedure GetBuildingtails produces the result. Errors are logged and the
    ''' function then returns Nothing.
    ''' </summary>
    Public Function GetPivotBuildingDetails(ByVal iProposalId As Integer) As System.Data.DataSet
        ' Used first for the select of building margins and then for the read of
        ' tmpBuildingDetails.
        Dim lsSql As String
        ' Holds the building margins of the proposal that drive the inserts.
        Dim ldsData As System.Data.DataSet
        ' Index of the current row of ldsData within the loop.
        Dim iCntr As Integer
        ' Both are Strings. lyBuildName holds the building id as text, and lyBuildPName holds the
        ' building name.
        Dim lyBuildName, lyBuildPName As String

        ' The P, A and B groups below each hold one building's four margins. P takes the Req
        ' values, A the App values and B the plain ones.
        Dim ldbFrontMarginPVal As Double
        Dim ldbRearMarginPVal As Double
        Dim ldbSide1MarginPVal As Double
        Dim ldbSide2MarginPVal As Double

        Dim ldbFrontMarginAVal As Double
        Dim ldbRearMarginAVal As Double
        Dim ldbSide1MarginAVal As Double
        Dim ldbSide2MarginAVal As Double

        Dim ldbFrontMarginBVal As Double
        Dim ldbRearMarginBVal As Double
        Dim ldbSide1MarginBVal As Double
        Dim ldbSide2MarginBVal As Double

        ' Hold the four remarks of the current building.
        Dim lsFrontMarginR As String
        Dim lsRearMarginR As String
        Dim lsSide1MarginR As String
        Dim lsSide2MarginR As String

        ' lsLoadedValue holds the fixed start of each statement, and lsLoadedValue1 holds the
        ' complete insert built from it.
        Dim lsLoadedValue As String
        Dim lsLoadedValue1 As String
        ' Receives the value AddData returns for each insert. Each call overwrites the previous
        ' value.
        Dim liCountValue As Integer = 0

        ' These labels go to the PName column and tell the four rows of one building apart.
        Dim lsFrontMarginP As String
        Dim lsRearMarginP As String
        Dim lsSide1MarginP As String
        Dim lsSide2MarginP As String

        ' The source type is upper-cased before the comparison, so db2 and DB2 both take the first
        ' branch.
        Select Case UCase(clsDataAccessFunctions.GetDataSourceType)
            Case "DB2"
                Try
                    ' Earlier rows of this proposal are cleared first, so calling again does not
                    ' double them. The delete and the inserts run without a transaction, so a
                    ' failure part-way leaves a partial set that the next call clears.
                    lsLoadedValue = "Delete From  tmpBuildingDetails where ProposalId = " & iProposalId
                    ' Runs on TCDataSource, while the read at the end uses the connection named
                    ' DataSource. Both must reach the same tmpBuildingDetails table for the new
                    ' rows to come back.
                    clsDataAccessFunctions.DeleteData(lsLoadedValue, "TCDataSource")

                    ' Every Values list below follows this column order: building id, building
                    ' name, side label, then the Req, plain and App margins, the remarks, and the
                    ' proposal id.
                    lsLoadedValue = "INSERT INTO tmpBuildingDetails (BuldingId, Name, PName, Permisible, Proposed, Approved, Remarks, ProposalId) "
                    ' Only plots with IsCheckBy=2 are read. Three buildings give twelve rows in
                    ' tmpBuildingDetails.
                    lsSql = "Select B.FrontMargin, B.RearMargin, B.Side1Margin, B.Side2Margin, B.ReqFrontMargin, B.ReqRearMargin, B.ReqSide1Margin, B.ReqSide2Margin, B.AppFrontMargin, B.AppRearMargin, B.AppSide1Margin, B.AppSide2Margin, B.FrontMarginRemarks, B.RearMarginRemarks, B.Side1MarginRemarks, B.Side2MarginRemarks , B.Name, B.BuildingId From B_SanctionBuildings B Inner Join B_SanctionPlots P On B.PlotId=P.PlotId Where P.IsCheckBy=2 and p.proposalid=" & iProposalId & " Order by B.BuildingId "
                    ldsData = clsDataAccessFunctions.GetData(lsSql.ToString)

                    ' With no matching building the loop is skipped. The final read then finds
                    ' none of this proposal's rows in tmpBuildingDetails, because the delete has
                    ' just cleared them.
                    If ldsData.Tables(0).Rows.Count > 0 Then
                        ' Rows are visited in BuildingId order, as the select sorts them.
                        For iCntr = 0 To ldsData.Tables(0).Rows.Count - 1
                            ' The id goes into the insert unquoted, so it must stay numeric text.
                            ' The name is quoted by doubling apostrophes.
                            lyBuildName = CStr(ldsData.Tables(0).Rows(iCntr).Item("BuildingId"))
                            ' Name is read with CStr, so a NULL name throws and the catch ends the
                            ' whole call.
                            lyBuildPName = CStr(ldsData.Tables(0).Rows(iCntr).Item("Name"))

                            lsFrontMarginP = "Front Set Back"
                            lsRearMarginP = "Rear Set Back"
                            lsSide1MarginP = "Side1 Set Back"
                            lsSide2MarginP = "Side2 Set Back"

                            ' The plain margins are read with CDbl. A NULL in any margin column
                            ' stops the loop with an exception.
                            ldbFrontMarginBVal = CDbl(ldsData.Tables(0).Rows(iCntr).Item("FrontMargin"))
                            ldbRearMarginBVal = CDbl(ldsData.Tables(0).Rows(iCntr).Item("RearMargin"))
                            ldbSide1MarginBVal = CDbl(ldsData.Tables(0).Rows(iCntr).Item("Side1Margin"))
                            ldbSide2MarginBVal = CDbl(ldsData.Tables(0).Rows(iCntr).Item("Side2Margin"))


                            ' Req margins go to Permisible, plain margins to Proposed and App
                            ' margins to Approved. All four inserts keep that column order.
                            ldbFrontMarginPVal = CDbl(ldsData.Tables(0).Rows(iCntr).Item("ReqFrontMargin"))
                            ldbRearMarginPVal = CDbl(ldsData.Tables(0).Rows(iCntr).Item("ReqRearMargin"))
                            ldbSide1MarginPVal = CDbl(ldsData.Tables(0).Rows(iCntr).Item("ReqSide1Margin"))
                            ldbSide2MarginPVal = CDbl(ldsData.Tables(0).Rows(iCntr).Item("ReqSide2Margin"))

                            ldbFrontMarginAVal = CDbl(ldsData.Tables(0).Rows(iCntr).Item("AppFrontMargin"))
                            ldbRearMarginAVal = CDbl(ldsData.Tables(0).Rows(iCntr).Item("AppRearMargin"))
                            ldbSide1MarginAVal = CDbl(ldsData.Tables(0).Rows(iCntr).Item("AppSide1Margin"))
                            ldbSide2MarginAVal = CDbl(ldsData.Tables(0).Rows(iCntr).Item("AppSide2Margin"))

                            ' CStr throws on a NULL remarks column. The catch then logs it and no
                            ' table is returned.
                            lsFrontMarginR = CStr(ldsData.Tables(0).Rows(iCntr).Item("FrontMarginRemarks"))
                            lsRearMarginR = CStr(ldsData.Tables(0).Rows(iCntr).Item("RearMarginRemarks"))
                            lsSide1MarginR = CStr(ldsData.Tables(0).Rows(iCntr).Item("Side1MarginRemarks"))
                            lsSide2MarginR = CStr(ldsData.Tables(0).Rows(iCntr).Item("Side2MarginRemarks"))

                            ' Example: building 7 named B1 with ReqFrontMargin 3, FrontMargin 3.5
                            ' and AppFrontMargin 3 gives Values(7,'B1','Front Set
                            ' Back',3,3.5,3,<remarks>,<proposal>).
                            lsLoadedValue1 = lsLoadedValue & "Values(" & lyBuildName & ",'" & Replace(lyBuildPName, "'", "''") & "','" & lsFrontMarginP & "'," _
                                                & ldbFrontMarginPVal & "," _
                                                & ldbFrontMarginBVal & "," & _
                                                ldbFrontMarginAVal & ",'" & Replace(lsFrontMarginR, "'", "''") & "'," & iProposalId & ")"

                            ' AddData is called here without a connection name, and each insert
                            ' runs on its own without a transaction.
                            liCountValue = CInt(clsDataAccessFunctions.AddData(lsLoadedValue1, "tmpBuildingDetails"))

                            ' Each of the four statements rebuilds lsLoadedValue1 from the shared
                            ' start. A failed insert therefore leaves the earlier rows of that
                            ' building in the table.
                            lsLoadedValue1 = lsLoadedValue & "Values(" & lyBuildName & ",'" & Replace(lyBuildPName, "'", "''") & "','" & lsRearMarginP & "'," _
                                   & ldbRearMarginPVal & "," & ldbRearMarginBVal & _
                                   "," & ldbRearMarginAVal & ",'" & Replace(lsRearMarginR, "'", "''") & "'," & iProposalId & ")"

                            liCountValue = CInt(clsDataAccessFunctions.AddData(lsLoadedValue1, "tmpBuildingDetails"))

                            lsLoadedValue1 = lsLoadedValue & "Values(" & lyBuildName & ",'" & Replace(lyBuildPName, "'", "''") & "','" & lsSide1MarginP & "'," _
                                   & ldbSide1MarginPVal & "," & ldbSide1MarginBVal & _
                                   "," & ldbSide1MarginAVal & ",'" & Replace(lsSide1MarginR, "'", "''") & "'," & iProposalId & ")"

                            liCountValue = CInt(clsDataAccessFunctions.AddData(lsLoadedValue1, "tmpBuildingDetails"))

                            lsLoadedValue1 = lsLoadedValue & "Values(" & lyBuildName & ",'" & Replace(lyBuildPName, "'", "''") & "','" & lsSide2MarginP & "'," _
                                   & ldbSide2MarginPVal & "," & ldbSide2MarginBVal & _
                                   "," & ldbSide2MarginAVal & ",'" & Replace(lsSide2MarginR, "'", "''") & "'," & iProposalId & ")"

                            ' After this fourth insert the building has its full set of rows, and
                            ' the next pass starts on the following building.
                            liCountValue = CInt(clsDataAccessFunctions.AddData(lsLoadedValue1, "tmpBuildingDetails"))

                        Next
                    End If
                    ' BuldingId is spelled as the column is named in tmpBuildingDetails. Changing
                    ' the spelling here alone breaks the query.
                    lsSql = "Select BuldingId, Name, PName, Permisible, Proposed, Approved, Remarks from tmpBuildingDetails Where ProposalId=" & iProposalId & " Order By BuldingId "
                    ' Rows come back ordered by BuldingId only. Within one building, the order of
                    ' the four sides is left to the database.
                    GetPivotBuildingDetails = clsDataAccessFunctions.GetData(lsSql, , , "DataSource")

                Catch ex As Exception
                    ' The log entry uses Reports as the class name, not B_SanctionBuildings.
                    clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetPivotBuildingDetails", ex.Message)
                End Try
            ' Every source type other than DB2 takes this branch and uses the stored procedure.
            Case Else
                ' An instance is created here because GetProcedureResult is called on an object,
                ' whereas the other data calls in this class go through the type name.
                Dim lyDA As New clsDataAccessFunctions
                ' The array bound of 0 gives one slot, enough for the single proposal parameter.
                Dim lyParameters(0) As System.Data.SqlClient.SqlParameter
                ' The proposal id is passed as a typed parameter named @ProposalID. SqlParameter
                ' infers an Int type from the Integer value.
                lyParameters(0) = New System.Data.SqlClient.SqlParameter("@ProposalID", iProposalId)
                Try
                    GetPivotBuildingDetails = lyDA.GetProcedureResult("GetBuildingtails", lyParameters, "TCDataSource")
                Catch ex As Exception
                    clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetPivotBuildingDetails", ex.Message)
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Selects which approved margin and remarks pair UpdateSetBack writes.
    ''' </summary>
    Public Enum SetBackType
        FrontSetBack = 1
        RearSetBack = 2
        Side1Setback = 3
        Side2Setback = 4
    End Enum
    ''' <summary>
    ''' Writes only the approved margin and its remarks for one side; the required and plain margins
    ''' stay as they are. A SetBackType outside 1 to 4 writes nothing. Remarks are quoted here by
    ''' doubling apostrophes. The value goes in through CStr with the same culture rule as the
    ''' insert. Failures are logged, not rethrown.
    ''' </summary>
    Public Function UpdateSetBack(ByVal piBuildingId As Integer, ByVal mdSetBackValue As Double, ByVal msRemarks As String, ByVal enSetBackType As SetBackType)
        Dim lsSql As String
        Try
            ' The type is compared with the qualified enum name. Each branch names one App column
            ' and its remarks column.
            If enSetBackType = B_SanctionBuildings.SetBackType.FrontSetBack Then
                ' For building 7, value 3.5 and remarks ok, the statement is Update
                ' B_SanctionBuildings Set AppFrontMargin=3.5, FrontMarginRemarks='ok' Where
                ' BuildingId=7.
                lsSql = " Update B_SanctionBuildings Set AppFrontMargin=" & CStr(mdSetBackValue) & ", FrontMarginRemarks='" & Replace(msRemarks, "'", "''") & "' Where BuildingId=" & CStr(piBuildingId)
                ' Each branch runs its own UpdateData call, so only the chosen side's two columns
                ' change.
                clsDataAccessFunctions.UpdateData(lsSql.ToString(), "TCDataSource")
            ElseIf enSetBackType = B_SanctionBuildings.SetBackType.RearSetBack Then
                lsSql = " Update B_SanctionBuildings Set AppRearMargin=" & CStr(mdSetBackValue) & ", RearMarginRemarks='" & Replace(msRemarks, "'", "''") & "' Where BuildingId=" & CStr(piBuildingId)
                clsDataAccessFunctions.UpdateData(lsSql.ToString(), "TCDataSource")
            ElseIf enSetBackType = B_SanctionBuildings.SetBackType.Side1Setback Then
                lsSql = " Update B_SanctionBuildings Set AppSide1Margin=" & CStr(mdSetBackValue) & ", Side1MarginRemarks='" & Replace(msRemarks, "'", "''") & "' Where BuildingId=" & CStr(piBuildingId)
                clsDataAccessFunctions.UpdateData(lsSql.ToString(), "TCDataSource")
            ElseIf enSetBackType = B_SanctionBuildings.SetBackType.Side2Setback Then
                lsSql = " Update B_SanctionBuildings Set AppSide2Margin=" & CStr(mdSetBackValue) & ", Side2MarginRemarks='" & Replace(msRemarks, "'", "''") & "' Where BuildingId=" & CStr(piBuildingId)
                clsDataAccessFunctions.UpdateData(lsSql.ToString(), "TCDataSource")
            End If

        Catch ex As Exception
            ' The log entry names UpdateBasement as the method, so failures from this method are
            ' filed under that name.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildings", "UpdateBasement", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest BuildingHeight among buildings of a proposal whose plot has the given
    ''' IsCheckBy. With no matching building, MAX still returns one row holding NULL. CDbl then
    ''' throws, and after logging the function returns 0. The Else branch is reached only if GetData
    ''' returns no rows at all.
    ''' </summary>
    Public Function GetMaxBuildHeight(ByVal iProposlaId As Integer, ByVal piIscheckBy As Short) As Double
        Dim lysql As String
        Dim lyDs As System.Data.DataSet
        Try
            ' piIscheckBy is appended as a Short and the proposal id as an Integer. The alias
            ' BuildHeight is the name read back below.
            lysql = "Select MAX(B.BuildingHeight) as BuildHeight from B_SanctionBuildings B " & _
                    " Inner Join B_SanctionPlots P On P.PlotId=B.PlotId Where P.IsCheckBy=" & piIscheckBy & _
                    " And P.ProposalId=" & iProposlaId
            lyDs = clsDataAccessFunctions.GetData(lysql, , , "TCDataSource")
            ' An aggregate without GROUP BY returns one row, so this test is true whenever the
            ' query succeeds.
            If lyDs.Tables(0).Rows.Count > 0 Then
                ' For buildings with heights 12, 18 and 15, the result is 18.
                GetMaxBuildHeight = CDbl(lyDs.Tables(0).Rows(0).Item("BuildHeight"))
            Else
                GetMaxBuildHeight = 0
            End If
        Catch ex As Exception
            ' Entries are filed under B_SanctionBuilding as the class name.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuilding", "GetMaxBuildHeight", ex.Message)
        End Try
    End Function

End Class
