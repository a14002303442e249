#Region "Imports"
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
#End Region
#Region "B_SanctionUnitRooms"

''' <summary>
''' Holds one row of the B_SanctionUnitRooms table, with one property per column. Save inserts the
''' row and keeps the new key, GetUnitRoomById fills the instance through Ini_FlatDetails, and
''' Update writes every column back to the row with the same RmID.
''' </summary>
Public Class B_SanctionUnitRooms

#Region "Properties"
    ''' <summary>
    ''' Row key. Save fills it from the value AddData returns, and Ini_FlatDetails fills it from a
    ''' loaded row. Update uses it as its only filter, so it must be set before Update is called.
    ''' </summary>
    Private miRmID As Integer
    Private miUnitID As Integer
    ''' <summary>
    ''' Written to the RmGroup column. Ini_FlatDetails reads it back by assigning the stored column
    ''' value straight to the enum.
    ''' </summary>
    Private menRmGroup As clsEnums.enRoomGroupType
    Private msRmName As String
    Private mdRmArea As Double
    Private mdRmWidth As Double
    Private mdRmDepth As Double
    Private mdRmVentilationArea As Double


    Public Property RmID() As Integer
        Get
            Return miRmID
        End Get
        Set(ByVal Value As Integer)
            miRmID = Value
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
    Public Property RmGroup() As clsEnums.enRoomGroupType
        Get
            Return menRmGroup
        End Get
        Set(ByVal Value As clsEnums.enRoomGroupType)
            menRmGroup = Value
        End Set
    End Property
    Public Property RmName() As String
        Get
            Return msRmName
        End Get
        Set(ByVal Value As String)
            msRmName = Value
        End Set
    End Property
    Public Property RmArea() As Double
        Get
            Return mdRmArea
        End Get
        Set(ByVal Value As Double)
            mdRmArea = Value
        End Set
    End Property
    Public Property RmWidth() As Double
        Get
            Return mdRmWidth
        End Get
        Set(ByVal Value As Double)
            mdRmWidth = Value
        End Set
    End Property
    Public Property RmDepth() As Double
        Get
            Return mdRmDepth
        End Get
        Set(ByVal Value As Double)
            mdRmDepth = Value
        End Set
    End Property
    Public Property RmVentilationArea() As Double
        Get
            Return mdRmVentilationArea
        End Get
        Set(ByVal Value As Double)
            mdRmVentilationArea = Value
        End Set
    End Property


#End Region
#Region "Methods"
    ''' <summary>
    ''' Inserts every column except RmID inside a transaction named "DataSource", then commits. The
    ''' new key is both stored in miRmID and returned. On any exception the transaction is rolled
    ''' back, the message is logged and 0 is returned, so callers tell success from failure by
    ''' checking for a non-zero result. There is no declared return type, so the result is an
    ''' Object.
    ''' </summary>
    Public Function Save()
        Try
            Dim fbTrans As Boolean
            Dim lsSQL As String
            fbTrans = BeginTrans("DataSource")

            ' RmID is left out of the column list because its value comes back from AddData. The
            ' column order here must match the value order built on the next three lines.
            lsSQL = "INSERT INTO B_SanctionUnitRooms(UnitID, RmGroup, RmName, RmArea, RmWidth, RmDepth, RmVentilationArea "
            lsSQL += ")" & vbCrLf & "VALUES ("
            ' Numbers are joined into the text by VB's string conversion, while RmName goes
            ' through GetQuote. Keeping that split matters when a column is moved between the two
            ' groups.
            lsSQL += UnitID & "," & RmGroup & "," & GetQuote(RmName, False) & ","
            lsSQL += RmArea & "," & RmWidth & "," & RmDepth & "," & RmVentilationArea & ")"
            ' After this assignment the instance points at the inserted row, so a later Update on
            ' the same object changes that row.
            miRmID = AddData(lsSQL, "B_SanctionUnitRooms", "TCDataSource", Nothing)
            ' The commit is reached only if building the statement and AddData both finished
            ' without throwing. Otherwise control jumps to the rollback.
            CommitTrans(True, "DataSource")
            Return miRmID
        Catch vException As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionUnitRooms", "Save", vException.Message)
            ' If AddData threw, miRmID still holds whatever value it had before the call.
            Return 0
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Selects the room whose RmID matches and copies the first returned row into this instance.
    ''' When nothing matches, only UnitID is set to 0 and every other field keeps its earlier value,
    ''' so callers should test UnitID = 0 to spot a missing room. Errors are logged and then
    ''' rethrown.
    ''' </summary>
    Public Function GetUnitRoomById(ByVal piRmID As Integer)
        Try
            Dim lsSql As String
            Dim dsData As DataSet
            lsSql = "Select RmID, UnitID, RmGroup, RmName, RmArea, RmWidth, RmDepth, RmVentilationArea   "
            lsSql += " From B_SanctionUnitRooms where RmID = " & piRmID
            dsData = GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            If dsData.Tables(0).Rows.Count > 0 Then
                Ini_FlatDetails(dsData.Tables(0).Rows(0))
            Else
                UnitID = 0
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionUnitRooms", "GetUnitRoomById", ex.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies each column by name, converting from the row's Object values through implicit
    ''' conversion. A DBNull in a numeric or string column makes that assignment throw, and in
    ''' GetUnitRoomById that exception is logged and rethrown. The member is Friend, so other
    ''' classes in the same assembly can fill an instance from a row they already hold.
    ''' </summary>
    Friend Sub Ini_FlatDetails(ByVal pyDataRow As DataRow)
        RmID = pyDataRow.Item("RmID")
        UnitID = pyDataRow.Item("UnitID")
        RmGroup = pyDataRow.Item("RmGroup")
        RmName = pyDataRow.Item("RmName")
        RmArea = pyDataRow.Item("RmArea")
        RmWidth = pyDataRow.Item("RmWidth")
        RmDepth = pyDataRow.Item("RmDepth")
        RmVentilationArea = pyDataRow.Item("RmVentilationArea")
    End Sub
    ''' <summary>
    ''' Returns the whole DataSet of rooms for one unit and leaves this instance's fields untouched.
    ''' If the query throws, the error is logged and the function falls through to its end, so the
    ''' caller gets Nothing.
    ''' </summary>
    Public Function GetUnitRoomByUnitId(ByVal piUnitID As Integer) As DataSet
        Try
            Dim lsSql As String
            Dim dsData As DataSet
            lsSql = "Select RmID, UnitID, RmGroup, RmName, RmArea, RmWidth, RmDepth, RmVentilationArea   "
            lsSql += " From B_SanctionUnitRooms where UnitID = " & piUnitID
            dsData = GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            Return dsData
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionUnitRooms", "GetUnitRoomByUnitId", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds an UPDATE that sets every column except RmID, filtered by the current RmID. The row
    ''' must therefore have been loaded or saved first. No transaction is opened here, and any error
    ''' is logged and then thrown again to the caller.
    ''' </summary>
    Public Function Update()
        Dim lsSql As New StringBuilder
        Try

            lsSql.Append(" UPDate B_SanctionUnitRooms set  ").
                Append(" UnitID = ").Append(UnitID).Append(",").
                Append(" RmGroup = ").Append(RmGroup.GetHashCode()).Append(",").
                Append(" RmName = ").Append(GetQuote(RmName, False)).Append(",").
                Append(" RmArea = ").Append(RmArea).Append(",").
                Append(" RmWidth = ").Append(RmWidth).Append(",").
                Append(" RmDepth = ").Append(GetQuote(RmDepth, False)).Append(",").
                Append(" RmVentilationArea = ").Append(RmVentilationArea)

            ' The filter is the only thing limiting the change. With RmID 12, only the row whose
            ' RmID is 12 is updated.
            lsSql.Append(" where RmID = ").Append(RmID)

            UpdateData(lsSql.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionUnitRooms", "Update", ex.Message)
            Throw ex
        Finally
            lsSql = Nothing
        End Try
    End Function
#End Region


End Class
#End Region

#Region "ClsB_SanctionPlottedArea"
''' <summary>
''' Holds one row of B_SanctionPlottedArea. INDPlotID is the key of the single row. SancPlotID
''' groups rows: GetSanctionPlottedArea lists every row in a group and Delete removes every row in a
''' group.
''' </summary>
Public Class B_SanctionPlottedArea

#Region "Declaration"
    ''' <summary>
    ''' Row key. Save fills it from AddData and Ini_Process fills it from a loaded row. Update
    ''' filters on it.
    ''' </summary>
    Private miINDPlotID As Integer
    ''' <summary>
    ''' Group key. Update rewrites it, GetSanctionPlottedArea filters on the value it is given, and
    ''' Delete filters on this field.
    ''' </summary>
    Private miSancPlotID As Integer
    Private mdArea As Double
    Private mdWidth As Double
    Private mdDepth As Double
    ''' <summary>
    ''' Held as text and always passed through GetQuote, in both Save and Update.
    ''' </summary>
    Private mdAbutRoad As String
    Private miLanduse As Integer
    Private msPworkName As String
    Private msBldgName As String
    Private miINDPlotNo As Integer
    Private msPlotCode As String
    Private mdGrossPlotArea As Double
    Private mdNetPlotArea As Double
#End Region
#Region "Properties"
    Public Property INDPlotID() As Integer
        Get
            Return miINDPlotID
        End Get
        Set(ByVal Value As Integer)
            miINDPlotID = Value
        End Set
    End Property
    Public Property INDPlotNo() As Integer
        Get
            Return miINDPlotNo
        End Get
        Set(ByVal Value As Integer)
            miINDPlotNo = Value
        End Set
    End Property
    Public Property SancPlotID() As Integer
        Get
            Return miSancPlotID
        End Get
        Set(ByVal Value As Integer)
            miSancPlotID = Value
        End Set
    End Property
    Public Property Area() As Double
        Get
            Return mdArea
        End Get
        Set(ByVal Value As Double)
            mdArea = Value
        End Set
    End Property
    Public Property Width() As Double
        Get
            Return mdWidth
        End Get
        Set(ByVal Value As Double)
            mdWidth = Value
        End Set
    End Property
    Public Property Depth() As Double
        Get
            Return mdDepth
        End Get
        Set(ByVal Value As Double)
            mdDepth = Value
        End Set
    End Property
    Public Property AbutRoad() As String
        Get
            Return mdAbutRoad
        End Get
        Set(ByVal Value As String)
            mdAbutRoad = Value
        End Set
    End Property
    Public Property Landuse() As Integer
        Get
            Return miLanduse
        End Get
        Set(ByVal Value As Integer)
            miLanduse = Value
        End Set
    End Property
    Public Property PworkName() As String
        Get
            Return msPworkName
        End Get
        Set(ByVal Value As String)
            msPworkName = Value
        End Set
    End Property
    Public Property BldgName() As String
        Get
            Return msBldgName
        End Get
        Set(ByVal Value As String)
            msBldgName = Value
        End Set
    End Property
    Public Property PlotCode() As String
        Get
            Return msPlotCode
        End Get
        Set(ByVal Value As String)
            msPlotCode = Value
        End Set
    End Property
    Public Property GrossPlotArea() As Double
        Get
            Return mdGrossPlotArea
        End Get
        Set(ByVal Value As Double)
            mdGrossPlotArea = Value
        End Set
    End Property
    Public Property NetPlotArea() As Double
        Get
            Return mdNetPlotArea
        End Get
        Set(ByVal Value As Double)
            mdNetPlotArea = Value
        End Set
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' Inserts every column except INDPlotID and stores the returned key in INDPlotID. Unlike the
    ''' room Save, it opens no transaction. On failure it logs the error and returns 0.
    ''' </summary>
    Public Function Save()
        Try
            Dim lsSQL As String
            ' The column order must match the value order assembled on the lines that follow. Text
            ' columns are wrapped by GetQuote and numbers are concatenated directly.
            lsSQL = "INSERT INTO B_SanctionPlottedArea(SancPlotID, Area, Width, Depth, AbutRoad, Landuse, PworkName, BldgName, INDPlotNo,  "
            lsSQL += "PlotCode, GrossPlotArea, NetPlotArea)" & vbCrLf & "VALUES ("
            lsSQL += SancPlotID & "," & Area & "," & Width & "," & Depth & "," & GetQuote(AbutRoad, False) & "," & Landuse & ","
            lsSQL += GetQuote(PworkName, False) & "," & GetQuote(BldgName, False) & "," & INDPlotNo & ","
            lsSQL += GetQuote(PlotCode, False) & "," & GrossPlotArea & "," & NetPlotArea & ")"
            INDPlotID = AddData(lsSQL, "B_SanctionPlottedArea", "TCDataSource", Nothing)
            Return INDPlotID
        Catch vException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionPlottedArea", "Save", vException.Message)
            Return 0
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Inside a "DataSource" transaction, rewrites every column, including SancPlotID and BldgName,
    ''' for the row that matches INDPlotID. It returns True after the commit. On error it rolls
    ''' back, logs and returns False without rethrowing, so callers must check the Boolean.
    ''' </summary>
    Public Function Update()
        Dim vStrsql As String
        Try
            Dim fbTrans As Boolean
            fbTrans = BeginTrans("DataSource")
            vStrsql = "UPDATE B_SanctionPlottedArea SET "
            vStrsql += " SancPlotID =" & SancPlotID &
                        "," & vbCrLf & " Area = " & Area &
                        "," & vbCrLf & " Width = " & Width &
                        "," & vbCrLf & " Depth = " & Depth &
                        "," & vbCrLf & " AbutRoad = " & GetQuote(AbutRoad, False) &
                        "," & vbCrLf & " Landuse = " & Landuse &
                        "," & vbCrLf & " PworkName = " & GetQuote(PworkName, False) &
                        "," & vbCrLf & " INDPlotNo = " & INDPlotNo &
                        "," & vbCrLf & " PlotCode = " & GetQuote(PlotCode, False) &
                        "," & vbCrLf & " GrossPlotArea = " & GrossPlotArea &
                        "," & vbCrLf & " NetPlotArea = " & NetPlotArea &
                        "," & vbCrLf & " BldgName = " & GetQuote(BldgName, False)

            ' With INDPlotID 7, the statement ends in "WHERE INDPlotID = 7", so only that row
            ' changes.
            vStrsql += " WHERE INDPlotID = " & INDPlotID

            UpdateData(vStrsql, "TCDataSource", Nothing)
            CommitTrans(True, "DataSource")
            Return True
        Catch vException As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "B_SanctionPlottedArea", "Update", vException.Message)
            Return False
        Finally
            vStrsql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the row whose INDPlotID matches into this instance through Ini_Process. When no row
    ''' matches, nothing is reset and all fields keep their earlier values. Errors are logged and
    ''' rethrown.
    ''' </summary>
    Public Function GetMyDetail(ByVal piINDPlotID As Integer)

        Dim strSql As String
        Dim dtb As DataTable
        Try
            strSql = "Select INDPlotID, SancPlotID, Area, Width, Depth, AbutRoad, Landuse, PworkName, BldgName, INDPlotNo, PlotCode, GrossPlotArea, NetPlotArea From B_SanctionPlottedArea  "
            strSql += " Where INDPlotID = " & piINDPlotID
            dtb = GetData(strSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If dtb.Rows.Count > 0 Then
                Ini_Process(dtb.Rows(0))
            End If
        Catch vException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_SanctionPlottedArea", "GetMyDetail", vException.Message)
            Throw
        Finally
            strSql = Nothing
            dtb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies each column by name with implicit conversion. A DBNull in any column makes the
    ''' assignment throw. Used by GetMyDetail and open to other classes in the assembly.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        INDPlotID = pyDataRow.Item("INDPlotID")
        SancPlotID = pyDataRow.Item("SancPlotID")
        Area = pyDataRow.Item("Area")
        Width = pyDataRow.Item("Width")
        Depth = pyDataRow.Item("Depth")
        AbutRoad = pyDataRow.Item("AbutRoad")
        Landuse = pyDataRow.Item("Landuse")
        PworkName = pyDataRow.Item("PworkName")
        BldgName = pyDataRow.Item("BldgName")
        INDPlotNo = pyDataRow.Item("INDPlotNo")
        PlotCode = pyDataRow.Item("PlotCode")
        GrossPlotArea = pyDataRow.Item("GrossPlotArea")
        NetPlotArea = pyDataRow.Item("NetPlotArea")
    End Sub
    ''' <summary>
    ''' Returns all rows that share one SancPlotID as a DataTable and does not change this instance.
    ''' If the query throws, the error is logged and Nothing is returned.
    ''' </summary>
    Public Function GetSanctionPlottedArea(ByVal piSancPlotID As Long) As DataTable
        Dim strSql As String
        Dim dtb As DataTable
        Try
            strSql = "Select INDPlotID, SancPlotID, Area, Width, Depth, AbutRoad, Landuse, PworkName, BldgName, INDPlotNo, PlotCode, GrossPlotArea, NetPlotArea " & _
                      " From B_SanctionPlottedArea  "
            strSql += " Where SancPlotID = " & piSancPlotID
            dtb = GetData(strSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return dtb
        Catch vException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_SanctionPlottedArea", "GetSanctionPlottedArea", vException.Message)
        Finally
            strSql = Nothing
            ' Return has already captured the table before Finally runs, so clearing the local
            ' variable here does not affect what the caller receives.
            dtb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes every row whose SancPlotID equals this instance's SancPlotID, not just the row named
    ''' by INDPlotID. Calling it on one loaded plot therefore removes all of its siblings too. It
    ''' runs in a "DataSource" transaction and returns True, or False after a rollback and a log
    ''' entry.
    ''' </summary>
    Public Function Delete()
        Try
            Dim fbTrans As Boolean
            Dim vStrsql As String
            fbTrans = BeginTrans("DataSource")
            vStrsql = "Delete From B_SanctionPlottedArea WHERE SancPlotID = " & miSancPlotID
            DeleteData(vStrsql, "TCDataSource", Nothing)
            CommitTrans(True, "DataSource")
            Return True
        Catch vException As Exception
            RollBackTrans(True, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "B_SanctionPlottedArea", "Delete", vException.Message)
            Return False
        Finally
        End Try
    End Function
#End Region
End Class

#End Region
