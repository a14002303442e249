' Maps three database tables onto classes: one holds the sanctioned area split for a proposal, and
' the other two hold sanctioned parking rows and sanctioned floor rows for a building. Each class
' keeps one row in private fields behind properties. It builds SQL text from those fields to
' insert, update or delete the row, and a Friend Sub copies a fetched DataRow back into the
' properties. All database work goes through clsDataAccessFunctions. Exceptions are caught and
' logged through clsFunctions.ErrorLog and never rethrown, so callers only see a 0 or Nothing
' result. A typical sequence sets the properties and then calls Save or Create, or loads a row
' with a Get…Detail method, changes the properties and then calls Update.
Imports RALNETEC.DataAccess

''' <summary>
''' One row of B_GlobalSanctionData, keyed in practice by ProposalID: Update, GetMyDetail and
''' DeleteSanctionData all select by ProposalId, and only Create sets Id.
''' </summary>
Public Class B_GlobalSanctionData
    ''' <summary>
    ''' Set from the identity that AddData returns in Create, or from the "ID" column in
    ''' Ini_Process; Update and the delete never read it.
    ''' </summary>
    Private miId As Integer = 0
    Private mlProposalID As Long = 0
    Private mdEWS_Area As Double
    Private mdLIG_Area As Double
    Private mdPlotted_Area As Double
    Private mdAmenity_Area As Double

    Public Property Id() As Integer
        Get
            Id = miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property EWS_Area() As Double
        Get
            EWS_Area = mdEWS_Area
        End Get
        Set(ByVal Value As Double)
            mdEWS_Area = Value
        End Set
    End Property

    Public Property LIG_Area() As Double
        Get
            LIG_Area = mdLIG_Area
        End Get
        Set(ByVal Value As Double)
            mdLIG_Area = Value
        End Set
    End Property
    Public Property Plotted_Area() As Double
        Get
            Plotted_Area = mdPlotted_Area
        End Get
        Set(ByVal Value As Double)
            mdPlotted_Area = Value
        End Set
    End Property

    Public Property Amenity_Area() As Double
        Get
            Amenity_Area = mdAmenity_Area
        End Get
        Set(ByVal Value As Double)
            mdAmenity_Area = Value
        End Set
    End Property


    ''' <summary>
    ''' Has no declared return type, so it returns Object: 0 after a logged failure, and Nothing on
    ''' success because no value is assigned on that path. The new key is stored in Id.
    ''' </summary>
    Public Function Create()

        Dim lbFlag As Boolean
        Dim lsSql As String

        Try
            ' The BeginTrans result is kept only until it is overwritten before CommitTrans.
            lbFlag = clsDataAccessFunctions.BeginTrans("DataSource")

            ' Trailing spaces before the closing bracket are harmless padding. Column order here
            ' must match the value order in the VALUES list built next.
            lsSql = "INSERT INTO B_GlobalSanctionData" & _
                    "(" & _
                    "ProposalId" & _
                    ", " & "EWS_Area" & _
                    ", " & "LIG_Area" & _
                    ", " & "Plotted_Area" & _
                    ", " & "Amenity_Area" & _
                    "  "

            ' The values are concatenated as plain numbers with no quoting. ProposalID comes from
            ' the field, and the areas come through their property getters, which return the same
            ' fields.
            lsSql = lsSql & ") VALUES(" & _
                        mlProposalID & _
                        "," & EWS_Area & _
                        "," & LIG_Area & _
                        "," & Plotted_Area & _
                        "," & Amenity_Area & _
                        ")"

            ' AddData receives the table name along with the SQL, and its result becomes this
            ' object's Id, so a successful Create leaves the instance pointing at the new row.
            Me.miId = clsDataAccessFunctions.AddData(lsSql, "B_GlobalSanctionData", "TCDataSource")

            ' Forcing the flag to True means CommitTrans is always asked to commit, whatever
            ' BeginTrans returned.
            lbFlag = True
            clsDataAccessFunctions.CommitTrans(lbFlag, "DataSource")

        Catch ex As Exception
            ' The flag is likewise forced to True so RollBackTrans is asked to roll back. Then the
            ' error is logged and 0 is returned.
            lbFlag = True
            clsDataAccessFunctions.RollBackTrans(lbFlag, "DataSource")
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "B_GlobalSanctionData", "Create", ex.Message)
            Return 0
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Overwrites the four area columns on every row whose ProposalId equals ProposalID. Id is not
    ''' consulted, so ProposalID must be set (for example by GetMyDetail) before calling. Returns 0
    ''' on failure and Nothing otherwise.
    ''' </summary>
    Public Function Update()

        Dim lbFlag As Boolean
        Dim lsSql As String

        Try
            lbFlag = clsDataAccessFunctions.BeginTrans("DataSource")
            lsSql = "UPDATE B_GlobalSanctionData SET "

            lsSql = lsSql & " EWS_Area = " & EWS_Area
            lsSql = lsSql & "," & vbCrLf & _
                    " LIG_Area = " & LIG_Area
            lsSql = lsSql & "," & vbCrLf & _
                    " Plotted_Area = " & Plotted_Area
            lsSql = lsSql & "," & vbCrLf & _
                    " Amenity_Area = " & Amenity_Area

            ' The WHERE clause follows the last SET item directly, which is why no comma is
            ' appended after Amenity_Area.
            lsSql = lsSql & " WHERE ProposalId = " & mlProposalID

            clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource")

            lbFlag = True
            clsDataAccessFunctions.CommitTrans(lbFlag, "DataSource")

        Catch ex As Exception
            lbFlag = True
            clsDataAccessFunctions.RollBackTrans(lbFlag, "DataSource")
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "B_GlobalSanctionData", "Update", ex.Message)
            Return 0

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Loads the first matching row into this instance. When no row matches, every property keeps
    ''' its previous value, so callers cannot tell "not found" from the object's prior state. Errors
    ''' are logged and swallowed.
    ''' </summary>
    Public Function GetMyDetail(ByVal plProposalID As Long)
        Dim lsSql As String = "Select Id, ProposalId, EWS_Area, LIG_Area, Plotted_Area, Amenity_Area From B_GlobalSanctionData Where ProposalID = " & plProposalID
        Dim lodt As DataTable


        Try
            lodt = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource").Tables(0)
            ' Only Rows(0) is used. If several rows share the ProposalID, the rest are ignored.
            If lodt.Rows.Count > 0 Then
                Ini_Process(lodt.Rows(0))
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "BP_FlatDetails", "GetDistinctFloorDetails", ex.Message)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Removes every row for the given proposal inside a transaction on "TCDataSource". The flag
    ''' returned by BeginTrans is passed unchanged to CommitTrans, or to RollBackTrans after
    ''' logging.
    ''' </summary>
    Public Function DeleteSanctionData(ByVal plProposalID As Long)
        Dim lbFlag As Boolean
        Dim lsSql As String

        Try
            lbFlag = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSql = "Delete from B_GlobalSanctionData where ProposalId = " & plProposalID
            clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource")

            clsDataAccessFunctions.CommitTrans(lbFlag, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_GlobalSanctionData", "DeleteSanctionData", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lbFlag, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Each cell is converted implicitly to the property type. A DBNull cell would raise a cast
    ''' exception, which GetMyDetail catches and logs after the earlier properties are already
    ''' assigned. Lookups such as "ID" succeed against an "Id" column because DataRow column names
    ''' match case-insensitively when no exact match exists.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)

        Id = pyDataRow("ID")
        ProposalID = pyDataRow("ProposalID")

        EWS_Area = pyDataRow("EWS_Area")
        LIG_Area = pyDataRow("LIG_Area")
        Plotted_Area = pyDataRow("Plotted_Area")
        Amenity_Area = pyDataRow("Amenity_Area")

    End Sub

End Class

''' <summary>
''' One row of B_GIFTSanctionedParking per ParkingId, grouped by BuildingId. Fields are filled by
''' the property setters or by Ini_ParkingDetail and are read directly when SQL is built.
''' </summary>
Public Class B_GIFTSanctionedParking
    Private miParkingId As Integer
    Private miBuildingId As Integer
    Private mdTotalBUArea As Double
    Private mdPark_ReqArea As Double
    Private miPark_ReqNo As Integer
    Private mdCar_Percent As Double
    Private mdTW_Percent As Double
    Private miBasement_PropNo As Integer
    Private miMLP_PropNo As Integer
#Region " Properties "
    Public Property ParkingId() As Integer
        Get
            ParkingId = miParkingId
        End Get
        Set(ByVal Value As Integer)
            miParkingId = Value
        End Set
    End Property
    Public Property BuildingId() As Integer
        Get
            BuildingId = miBuildingId
        End Get
        Set(ByVal Value As Integer)
            miBuildingId = Value
        End Set
    End Property
    Public Property TotalBUArea() As Double
        Get
            TotalBUArea = mdTotalBUArea
        End Get
        Set(ByVal Value As Double)
            mdTotalBUArea = Value
        End Set
    End Property
    Public Property Park_ReqArea() As Double
        Get
            Park_ReqArea = mdPark_ReqArea
        End Get
        Set(ByVal Value As Double)
            mdPark_ReqArea = Value
        End Set
    End Property
    Public Property Park_ReqNo() As Integer
        Get
            Park_ReqNo = miPark_ReqNo
        End Get
        Set(ByVal Value As Integer)
            miPark_ReqNo = Value
        End Set
    End Property
    Public Property Car_Percent() As Double
        Get
            Car_Percent = mdCar_Percent
        End Get
        Set(ByVal Value As Double)
            mdCar_Percent = Value
        End Set
    End Property
    Public Property TW_Percent() As Double
        Get
            TW_Percent = mdTW_Percent
        End Get
        Set(ByVal Value As Double)
            mdTW_Percent = Value
        End Set
    End Property
    Public Property Basement_PropNo() As Integer
        Get
            Basement_PropNo = miBasement_PropNo
        End Get
        Set(ByVal Value As Integer)
            miBasement_PropNo = Value
        End Set
    End Property
    Public Property MLP_PropNo() As Integer
        Get
            MLP_PropNo = miMLP_PropNo
        End Get
        Set(ByVal Value As Integer)
            miMLP_PropNo = Value
        End Set
    End Property
#End Region

#Region " Functions/Methods "
    ''' <summary>
    ''' Runs without a transaction; on failure the error is logged, ParkingId keeps its earlier
    ''' value and 0 is returned.
    ''' </summary>
    Public Function Save()
        Dim lsSql As String

        Try
            lsSql = "Insert Into B_GIFTSanctionedParking (BuildingId, TotalBUArea, Park_ReqArea, Park_ReqNo, Car_Percent, TW_Percent, Basement_PropNo, MLP_PropNo) " & _
                         " Values (" & _
                           miBuildingId & "," & _
                           mdTotalBUArea & "," & _
                           mdPark_ReqArea & "," & _
                           miPark_ReqNo & "," & _
                           mdCar_Percent & "," & _
                           mdTW_Percent & "," & _
                           miBasement_PropNo & "," & _
                           miMLP_PropNo & ")"

            ' The returned identity is stored as ParkingId, so a later Update on this same
            ' instance targets the row just inserted.
            miParkingId = clsDataAccessFunctions.AddData(lsSql.ToString, "B_GIFTSanctionedParking", "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_GIFTSanctionedParking", "Save", ex.Message)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Rewrites every column except BuildingId for the row whose ParkingId equals this instance's
    ''' ParkingId, so a row cannot be moved to another building here. There is no transaction.
    ''' Failures are logged, and the method returns Nothing in every case.
    ''' </summary>
    Public Function Update()
        Dim lsSql As String
        Try
            lsSql = "Update B_GIFTSanctionedParking Set TotalBUArea=" & mdTotalBUArea & ",Park_ReqArea=" & mdPark_ReqArea & _
                    ",Park_ReqNo=" & miPark_ReqNo & ",Car_Percent=" & mdCar_Percent & ",TW_Percent=" & mdTW_Percent & _
                    ",Basement_PropNo=" & miBasement_PropNo & ",MLP_PropNo=" & miMLP_PropNo & _
                    " Where ParkingId=" & miParkingId
            clsDataAccessFunctions.UpdateData(lsSql.ToString, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_GIFTSanctionedParking", "Update", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deletes all parking rows of one building, not a single ParkingId, inside a transaction that
    ''' is committed, or rolled back after logging.
    ''' </summary>
    Public Function Delete(ByVal piBuildingId As Integer)

        Dim lbFlag As Boolean
        Dim lsSql As String

        Try
            lbFlag = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSql = " Delete From B_GIFTSanctionedParking where BuildingId = " & _
                        piBuildingId
            clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbFlag, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "B_GIFTSanctionedParking", "Delete", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lbFlag, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Accepts a comma-separated list of building ids and returns the raw DataSet from GetData, or
    ''' Nothing if an exception was logged.
    ''' </summary>
    Public Function GetListOfParking(ByVal msBuildingId As String) As DataSet
        Dim lsSql As String
        Dim lods As DataSet
        Try
            ' The building ids reach the SQL only through SafeIdList, so just integer text, or NULL
            ' when no id is valid, goes inside the IN list.
            Dim lsIds As String = SafeIdList(msBuildingId)
            ' An empty list becomes "In (NULL)", which is valid SQL that matches no row because
            ' comparing with NULL is never true. For example, an input of "abc" yields an empty
            ' result table rather than a syntax error.
            If lsIds = "" Then lsIds = "NULL"
            lsSql = "Select ParkingId, BuildingId, TotalBUArea, Park_ReqArea, Park_ReqNo, Car_Percent, TW_Percent, Basement_PropNo, MLP_PropNo From B_GIFTSanctionedParking Where BuildingId In (" & lsIds & ")"
            lods = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")
            ' The return value is captured here, before Finally runs, so clearing lods afterwards
            ' does not affect what the caller receives.
            Return lods
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "B_GIFTSanctionedParking", "GetListOfFloors", ex.Message)
        Finally
            lods = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads one parking row by its key into this instance, or marks it as not found.
    ''' </summary>
    Public Function GetParkingDetail(ByVal piParkingId As Integer)
        Dim lsSql As String
        Dim lods As DataSet

        Try
            lsSql = "Select ParkingId, BuildingId, TotalBUArea, Park_ReqArea, Park_ReqNo, Car_Percent, TW_Percent, Basement_PropNo, MLP_PropNo From B_GIFTSanctionedParking Where ParkingId =" & piParkingId
            lods = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")

            ' Rows.Count is an Integer used as a Boolean: any nonzero count is True and 0 is
            ' False.
            If lods.Tables(0).Rows.Count Then
                Ini_ParkingDetail(lods.Tables(0).Rows(0))
            Else
                ' Only ParkingId is reset when nothing matches. Callers should test ParkingId = 0,
                ' because the other properties keep their old values.
                miParkingId = 0
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "B_GIFTSanctionedParking", "GetParkingDetail", ex.Message)
        Finally
            lods = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies each column into its property through implicit conversion. A DBNull in any column
    ''' raises inside the caller's Try, leaving the object partly filled.
    ''' </summary>
    Friend Sub Ini_ParkingDetail(ByVal pyDataRow As DataRow)
        ParkingId = pyDataRow("ParkingId")
        BuildingId = pyDataRow("BuildingId")
        TotalBUArea = pyDataRow("TotalBUArea")
        Park_ReqArea = pyDataRow("Park_ReqArea")
        Park_ReqNo = pyDataRow("Park_ReqNo")
        Car_Percent = pyDataRow("Car_Percent")
        TW_Percent = pyDataRow("TW_Percent")
        Basement_PropNo = pyDataRow("Basement_PropNo")
        MLP_PropNo = pyDataRow("MLP_PropNo")
    End Sub

    ''' <summary>
    ''' Keeps only the comma-separated pieces that parse as Integer, after trimming, and rewrites
    ''' them in canonical form. For example, " 12, x, 007,-3" becomes "12,7,-3", Nothing becomes "",
    ''' and a string with no valid piece also becomes "".
    ''' </summary>
    Private Shared Function SafeIdList(ByVal psIds As String) As String
        Dim loIds As New List(Of String)
        Dim liId As Integer
        If psIds Is Nothing Then Return ""
        For Each lsPart As String In psIds.Split(","c)
            ' TryParse rejects decimals, empty pieces and values outside Integer range, so "1.5",
            ' "" and "9999999999" are all dropped silently.
            If Integer.TryParse(lsPart.Trim(), liId) Then loIds.Add(liId.ToString())
        Next
        Return String.Join(",", loIds)
    End Function
#End Region

End Class

''' <summary>
''' One row of B_GIFTSanctionedFloors per FloorID, grouped by BuildingId. Its methods mirror
''' B_GIFTSanctionedParking, with FloorName as the only text column.
''' </summary>
Public Class B_GIFTSanctionedFloors
    Private miFloorID As Integer
    Private miBuildingId As Integer
    Private msFloorName As String
    Private mdComArea As Double
    Private mdResiArea As Double
    Private mdInstArea As Double
    Private mdTotalBUArea As Double
    Private mdDeductArea As Double
    Private mdServiceArea As Double

#Region " Properties "
    Public Property FloorID() As Integer
        Get
            FloorID = miFloorID
        End Get
        Set(ByVal Value As Integer)
            miFloorID = Value
        End Set
    End Property
    Public Property BuildingId() As Integer
        Get
            BuildingId = miBuildingId
        End Get
        Set(ByVal Value As Integer)
            miBuildingId = Value
        End Set
    End Property
    Public Property FloorName() As String
        Get
            FloorName = msFloorName
        End Get
        Set(ByVal Value As String)
            msFloorName = Value
        End Set
    End Property
    Public Property ComArea() As Double
        Get
            ComArea = mdComArea
        End Get
        Set(ByVal Value As Double)
            mdComArea = Value
        End Set
    End Property
    Public Property ResiArea() As Double
        Get
            ResiArea = mdResiArea
        End Get
        Set(ByVal Value As Double)
            mdResiArea = Value
        End Set
    End Property
    Public Property InstArea() As Double
        Get
            InstArea = mdInstArea
        End Get
        Set(ByVal Value As Double)
            mdInstArea = Value
        End Set
    End Property
    Public Property TotalBUArea() As Double
        Get
            TotalBUArea = mdTotalBUArea
        End Get
        Set(ByVal Value As Double)
            mdTotalBUArea = Value
        End Set
    End Property
    Public Property DeductArea() As Double
        Get
            DeductArea = mdDeductArea
        End Get
        Set(ByVal Value As Double)
            mdDeductArea = Value
        End Set
    End Property
    Public Property ServiceArea() As Double
        Get
            ServiceArea = mdServiceArea
        End Get
        Set(ByVal Value As Double)
            mdServiceArea = Value
        End Set
    End Property
#End Region

#Region " Functions/Methods "
    ''' <summary>
    ''' Runs without a transaction; on failure the error is logged, FloorID keeps its earlier value
    ''' and 0 is returned.
    ''' FloorName goes through GetQuote while the areas are added as plain numbers.
    ''' </summary>
    Public Function Save()
        Dim lsSql As String

        Try
            lsSql = "Insert Into B_GIFTSanctionedFloors (BuildingId, FloorName, ComArea, ResiArea, InstArea, TotalBUArea, DeductArea, ServiceArea) " & _
                            " Values (" & _
                           miBuildingId & "," & _
                           clsFunctions.GetQuote(msFloorName) & "," & _
                           mdComArea & "," & _
                           mdResiArea & "," & _
                           mdInstArea & "," & _
                           mdTotalBUArea & "," & _
                           mdDeductArea & "," & _
                           ServiceArea & ")"

            ' The new FloorID is taken from AddData, so Update can follow directly on the same
            ' instance.
            miFloorID = clsDataAccessFunctions.AddData(lsSql.ToString, "B_GIFTSanctionedFloors", "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_GIFTSanctionedFloors", "Save", ex.Message)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Rewrites FloorName and all area columns for the row matching FloorID, using the same
    ''' GetQuote handling for the name as Save. BuildingId is left unchanged, there is no
    ''' transaction, and failures are only logged.
    ''' </summary>
    Public Function Update()
        Dim lsSql As String
        Try
            lsSql = "Update B_GIFTSanctionedFloors Set FloorName=" & clsFunctions.GetQuote(msFloorName) & ",ComArea=" & mdComArea & _
                    ",ResiArea=" & mdResiArea & ",InstArea=" & mdInstArea & ",TotalBUArea=" & mdTotalBUArea & ",DeductArea=" & mdDeductArea & _
                    ",ServiceArea=" & mdServiceArea & _
                    " Where FloorId=" & miFloorID
            clsDataAccessFunctions.UpdateData(lsSql.ToString, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_GIFTSanctionedFloors", "Update", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Removes every floor row of the building in one committed transaction. On error it logs first
    ''' and then rolls back with the flag BeginTrans returned.
    ''' </summary>
    Public Function Delete(ByVal piBuildingId As Integer)

        Dim lbFlag As Boolean
        Dim lsSql As String

        Try
            lbFlag = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSql = " Delete From B_GIFTSanctionedFloors where  BuildingId = " & _
                        piBuildingId
            clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbFlag, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "B_GIFTSanctionedFloors", "Delete", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lbFlag, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same id filtering as GetListOfParking: invalid pieces are dropped, and an empty result turns
    ''' into "In (NULL)", which returns an empty table.
    ''' </summary>
    Public Function GetListOfFloors(ByVal msBuildingId As String) As DataSet
        Dim lsSql As String
        Dim lods As DataSet
        Try
            Dim lsIds As String = SafeIdList(msBuildingId)
            If lsIds = "" Then lsIds = "NULL"
            lsSql = "Select FloorId, BuildingId, FloorName, ComArea, ResiArea, InstArea, TotalBUArea, DeductArea, ServiceArea From B_GIFTSanctionedFloors Where BuildingId In (" & lsIds & ")"
            lods = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")
            ' The DataSet reference is returned before Finally clears the local variable. After a
            ' logged exception the function returns Nothing instead.
            Return lods
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "B_GIFTSanctionedFloors", "GetListOfFloors", ex.Message)
        Finally
            lods = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fills this instance from the floor row with the given key, or resets FloorID to 0 when the
    ''' row does not exist.
    ''' </summary>
    Public Function GetFloorDetail(ByVal piFloorId As Integer)
        Dim lsSql As String
        Dim lods As DataSet

        Try
            lsSql = "Select FloorId, BuildingId, FloorName, ComArea, ResiArea, InstArea, TotalBUArea, DeductArea, ServiceArea From B_GIFTSanctionedFloors Where FloorId =" & piFloorId
            lods = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")

            If lods.Tables(0).Rows.Count Then
                Ini_FloorDetail(lods.Tables(0).Rows(0))
            Else
                ' Only FloorID signals the miss; FloorName and the areas still hold whatever was
                ' loaded before.
                miFloorID = 0
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "B_GIFTSanctionedFloors", "GetListOfFloors", ex.Message)
        Finally
            lods = Nothing
        End Try
    End Function

    ''' <summary>
    ''' FloorName is assigned straight from the row, so a DBNull name raises a cast exception that
    ''' GetFloorDetail logs.
    ''' </summary>
    Friend Sub Ini_FloorDetail(ByVal pyDataRow As DataRow)
        FloorID = pyDataRow("FloorId")
        BuildingId = pyDataRow("BuildingId")
        FloorName = pyDataRow("FloorName")
        ComArea = pyDataRow("ComArea")
        ResiArea = pyDataRow("ResiArea")
        InstArea = pyDataRow("InstArea")
        TotalBUArea = pyDataRow("TotalBUArea")
        DeductArea = pyDataRow("DeductArea")
        ServiceArea = pyDataRow("ServiceArea")
    End Sub

    ''' <summary>
    ''' Identical to the parking helper. For example, "4,,5 " yields "4,5", so only integer text
    ''' ever reaches the IN list.
    ''' </summary>
    Private Shared Function SafeIdList(ByVal psIds As String) As String
        Dim loIds As New List(Of String)
        Dim liId As Integer
        If psIds Is Nothing Then Return ""
        For Each lsPart As String In psIds.Split(","c)
            If Integer.TryParse(lsPart.Trim(), liId) Then loIds.Add(liId.ToString())
        Next
        Return String.Join(",", loIds)
    End Function
#End Region

End Class
