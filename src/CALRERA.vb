Imports System.Data
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

''' <summary>
''' Keeps one BPTMC_BuildingHead row and its CALRERABuildingDetails objects together. Save writes
''' the head, then replaces its detail rows inside a transaction on "TCDataSource". GetBuildingHead
''' fills both the head and the list from one joined query.
''' </summary>
Public Class CALRERABuildingHead

    Private mlProposalID As Long
    Private mlBuildingHeadID As Long
    ''' <summary>
    ''' Set to the current date when the object is built, and replaced only by FillData. Save's
    ''' INSERT writes this value; the UPDATE branch never writes CreatedOn.
    ''' </summary>
    Private mdtCreatedOn As Date = Today
    ''' <summary>
    ''' A new object keeps 1/1/1900 here, so an INSERT stores that date. Only the UPDATE branch
    ''' writes Today to the column, and even then this field is not refreshed in memory.
    ''' </summary>
    Private mdtLastModified As Date = #1/1/1900#
    Private msAreaZone As String
    Private miNoOfBuldings As Integer
    ''' <summary>
    ''' Defaults to 2 unless a caller or FillData sets it. The value goes into both SQL statements
    ''' unchanged, as does IsViciBibiKaMaqbara below.
    ''' </summary>
    Private miIsViciAerodromes As Integer = 2
    Private mdDistanceFromAerodromes As Double
    Private miIsViciBibiKaMaqbara As Integer = 2
    'CALRERABuildingDetails class Fields
    Private mAlBuildingDetails As New ArrayList

    ''' <summary>
    ''' The setter keeps the caller's ArrayList itself. SaveDetails later overwrites BuildingHeadID
    ''' and BuildingID on the objects in it, and the caller sees those changes.
    ''' </summary>
    Public Property objBuildingDetails() As ArrayList
        Get
            Return mAlBuildingDetails
        End Get
        Set(ByVal pValue As ArrayList)
            mAlBuildingDetails = pValue
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property BuildingHeadID() As Long
        Get
            Return mlBuildingHeadID
        End Get
        Set(ByVal Value As Long)
            mlBuildingHeadID = Value
        End Set
    End Property

    Public ReadOnly Property CreatedOn() As Date
        Get
            Return mdtCreatedOn
        End Get
    End Property

    Public ReadOnly Property LastModified() As Date
        Get
            Return mdtLastModified
        End Get
    End Property

    Public Property AreaZone() As String
        Get
            Return msAreaZone
        End Get
        Set(ByVal Value As String)
            msAreaZone = Value
        End Set
    End Property

    Public Property NoOfBuldings() As Integer
        Get
            Return miNoOfBuldings
        End Get
        Set(ByVal Value As Integer)
            miNoOfBuldings = Value
        End Set
    End Property

    Public Property IsViciAerodromes() As Integer
        Get
            Return miIsViciAerodromes
        End Get
        Set(ByVal Value As Integer)
            miIsViciAerodromes = Value
        End Set
    End Property

    Public Property DistanceFromAerodromes() As Double
        Get
            Return mdDistanceFromAerodromes
        End Get
        Set(ByVal Value As Double)
            mdDistanceFromAerodromes = Value
        End Set
    End Property

    Public Property IsViciBibiKaMaqbara() As Integer
        Get
            Return miIsViciBibiKaMaqbara
        End Get
        Set(ByVal Value As Integer)
            miIsViciBibiKaMaqbara = Value
        End Set
    End Property

    ''' <summary>
    ''' BuildingHeadID decides the path. A value of 0 or less takes the INSERT, and AddData's result
    ''' becomes the new ID; anything above 0 updates that row. For example, a new object with ID 0
    ''' is inserted, gets, say, 7, and SaveDetails then keys every detail to 7.
    ''' </summary>
    Public Sub Save()
        Dim lbFlag As Boolean
        Dim lsSql As String
        Try
            ' The flag from BeginTrans is handed back unchanged to CommitTrans or RollBackTrans,
            ' so the commit or rollback matches this call's BeginTrans.
            lbFlag = BeginTrans("TCDataSource")
            If Me.BuildingHeadID <= 0 Then
                ' Text and date values go through GetQuote before being joined into the statement.
                ' Numeric values are joined in directly through string conversion.
                lsSql = "INSERT INTO BPTMC_BuildingHead (ProposalID," & " " & _
                       " CreatedOn,LastModified,AreaZone,NoOfBuldings,IsViciAerodromes,DistanceFromAerodromes,IsViciBibiKaMaqbara" & _
                        " ) VALUES " & _
                                " (" & Me.ProposalID & "," & _
                                "" & GetQuote(Me.CreatedOn, False) & "," & _
                                "" & GetQuote(Me.LastModified, False) & "," & _
                                "" & GetQuote(Me.AreaZone, False) & "," & _
                                " " & Me.NoOfBuldings & "," & _
                                " " & Me.IsViciAerodromes & "," & _
                                " " & Me.DistanceFromAerodromes & "," & _
                                " " & Me.IsViciBibiKaMaqbara & ")"
                ' The ID must be assigned before SaveDetails runs, because each detail row is
                ' written with Me.BuildingHeadID.
                Me.BuildingHeadID = AddData(lsSql, "BPTMC_BuildingHead", "TCDataSource", Nothing)

            Else
                ' The UPDATE stamps LastModified with Today in the table, but leaves CreatedOn and
                ' the in-memory mdtLastModified as they were.
                lsSql = " UPDATE BPTMC_BuildingHead SET " & _
                        " ProposalID =" & Me.ProposalID & "," & _
                        " LastModified =" & GetQuote(Today, False) & "," & _
                        " AreaZone =" & GetQuote(Me.AreaZone, False) & "," & _
                        " NoOfBuldings =" & Me.NoOfBuldings & "," & _
                        " IsViciAerodromes =" & Me.IsViciAerodromes & "," & _
                        " DistanceFromAerodromes =" & Me.DistanceFromAerodromes & "," & _
                        " IsViciBibiKaMaqbara =" & Me.IsViciBibiKaMaqbara & _
                        "  WHERE BuildingHeadID =" & Me.BuildingHeadID

                UpdateData(lsSql, "TCDataSource", Nothing)
            End If
            'Update all the assicated CALRERABuildingDetails record 
            SaveDetails()
            ' TO Save the data pass RS by reference
            CommitTrans(lbFlag, "TCDataSource")
        Catch exp As Exception
            ' The rollback covers the head write and the detail writes made since BeginTrans. The
            ' error is logged, and the bare Throw passes the same exception on to the caller.
            RollBackTrans(lbFlag, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABuildingHead", "Save", exp.Message)
            Throw
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Replaces all detail rows of this head rather than matching them one by one. Every object's
    ''' BuildingID is forced to 0, so its Save takes the INSERT path and receives a fresh ID. For
    ''' example, if rows 10 and 11 exist and the list holds both, both are deleted and then
    ''' reinserted, say as 12 and 13. Each detail Save makes its own BeginTrans/CommitTrans calls
    ''' while the head's transaction is still open.
    ''' </summary>
    Private Sub SaveDetails()
        Dim lsSql As String
        ' The delete runs first, so a detail removed from the list also disappears from the table.
        ' An empty list leaves the head with no detail rows at all.
        lsSql = "DELETE FROM BPTMC_BuildingDetails WHERE BuildingHeadID = " & Me.BuildingHeadID
        DeleteData(lsSql, "TCDataSource", Nothing)

        Dim loDetails As CALRERABuildingDetails
        For Each loDetails In Me.mAlBuildingDetails
            loDetails.BuildingHeadID = Me.BuildingHeadID
            loDetails.BuildingID = 0
            loDetails.Save()
        Next loDetails

    End Sub

    ''' <summary>
    ''' The query repeats the head columns on every detail row. The head fields come from the first
    ''' row, and every row with a BuildingID becomes a detail object. Errors are logged and not
    ''' rethrown, so a failure leaves the object partly filled and the caller is not told.
    ''' </summary>
    Public Sub GetBuildingHead(ByVal piProposalID As Long)
        Dim lsSQL As String
        Dim oDtBuldHead As DataTable
        Dim oDtBuldHeadRow As DataRow
        Dim loDetails As CALRERABuildingDetails
        Try

            ' The left join keeps a head that has no details, giving one row with null detail
            ' columns. If several heads share the ProposalID, the head fields come from the first
            ' row only, while details from all of them are collected.
            lsSQL = " SELECT BLDGHead.*, BPTMC_BuildingDetails.*  FROM BPTMC_BuildingHead BLDGHead " & _
             " Left Outer join BPTMC_BuildingDetails on BLDGHead.BuildingHeadID = BPTMC_BuildingDetails.BuildingHeadID " & _
             " WHERE ProposalID = " & piProposalID
            oDtBuldHead = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

            'For BuildingHead
            If oDtBuldHead.Rows.Count <> 0 Then
                ' With zero rows nothing is filled, and the object keeps its defaults, including
                ' BuildingHeadID 0. A later Save would therefore insert a new head.
                FillData(oDtBuldHead.Rows(0))
            End If


            'Getting Buildings Details Information
            For Each oDtBuldHeadRow In oDtBuldHead.Rows
                ' A null BuildingID marks the single row that the left join makes for a head
                ' without details. Skipping it keeps the list empty instead of building a detail
                ' from null columns.
                If Not IsDBNull(oDtBuldHeadRow("BuildingID")) Then
                loDetails = New CALRERABuildingDetails
                'BuildingDetails
                loDetails.FillData(oDtBuldHeadRow)
                mAlBuildingDetails.Add(loDetails)
                loDetails = Nothing
                End If
            Next
        Catch exp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABuildingHead", "GetBuildingHead", exp.Message)
        Finally
            oDtBuldHead = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Starts from the details table, so a head with no detail rows returns an empty table. It
    ''' hands back the raw DataSet and leaves this instance's fields unchanged. Errors are logged
    ''' and rethrown.
    ''' </summary>
    Public Function GetAllBuildingHead(ByVal piProposalID As Long) As DataSet


        Try
            Dim lsSql As String = " SELECT BPTMC_BuildingDetails.*, BLDGHead.*  FROM BPTMC_BuildingDetails " & _
            " Left Outer join BPTMC_BuildingHead BLDGHead on BLDGHead.BuildingHeadID = BPTMC_BuildingDetails.BuildingHeadID " & _
            " WHERE ProposalID = " & piProposalID
            Dim oDs As DataSet
            oDs = GetData(lsSql, "", Nothing, "TCDataSource", Nothing)

            Return oDs
        Catch exp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABuildingHead", "GetAllBuildingHead", exp.Message)
            Throw
        Finally

        End Try
    End Function
    'FillData for the SQL
    Friend Sub FillData(ByVal dtBuildingHead As DataRow)
        ' Copies each column by name, with implicit conversions. A DBNull in any column, for
        ' example AreaZone, makes the assignment throw. The catch logs it and raises a new error
        ' through Err.Raise, using the number, source and description of the caught error.
        Try
            Me.BuildingHeadID = dtBuildingHead("BuildingHeadID")
            Me.ProposalID = dtBuildingHead("ProposalID")
            ' CreatedOn and LastModified are read-only properties, so their backing fields are
            ' assigned directly.
            Me.mdtCreatedOn = dtBuildingHead("CreatedOn")
            Me.mdtLastModified = dtBuildingHead("LastModified")
            Me.AreaZone = dtBuildingHead("AreaZone")
            Me.NoOfBuldings = dtBuildingHead("NoOfBuldings")
            Me.IsViciAerodromes = dtBuildingHead("IsViciAerodromes")
            Me.DistanceFromAerodromes = dtBuildingHead("DistanceFromAerodromes")
            Me.IsViciBibiKaMaqbara = dtBuildingHead("IsViciBibiKaMaqbara")

        Catch exp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABuildingHead", "FillData", exp.Message)
            Err.Raise(Err.Number, Err.Source, Err.Description)
        Finally

        End Try
    End Sub

End Class
''' <summary>
''' Holds one BPTMC_BuildingDetails row. A BuildingID of 0 or less means the row is not yet stored,
''' and BuildingHeadID ties it to its head record.
''' </summary>
Public Class CALRERABuildingDetails
    Private mlBuildingHeadID As Long
    Private mlBuildingID As Long
    Private msBuildingName As String
    Private msBuildingUse As String
    Private msBuildingSubUse As String
    Private msBuildingType As String
    Private miBedsSeatingCapacity As Integer
    Private mdBuildingHeight As Double
    Private miBuildingFloors As Integer
    Private msDescription As String
    Private mdFront As Double
    Private mdRear As Double
    Private mdSide1 As Double
    Private mdSide2 As Double


    Public Property BuildingHeadID() As Long
        Get
            Return mlBuildingHeadID
        End Get
        Set(ByVal Value As Long)
            mlBuildingHeadID = Value
        End Set
    End Property
    Public Property BuildingID() As Long
        Get
            Return mlBuildingID
        End Get
        Set(ByVal Value As Long)
            mlBuildingID = Value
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


    Public Property BuildingUse() As String
        Get
            Return msBuildingUse
        End Get
        Set(ByVal Value As String)
            msBuildingUse = Value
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

    Public Property BuildingType() As String
        Get
            Return msBuildingType
        End Get
        Set(ByVal Value As String)
            msBuildingType = Value
        End Set
    End Property


    Public Property BedsSeatingCapacity() As Integer
        Get
            Return miBedsSeatingCapacity
        End Get
        Set(ByVal Value As Integer)
            miBedsSeatingCapacity = Value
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

    Public Property BuildingFloors() As Integer
        Get
            Return miBuildingFloors
        End Get
        Set(ByVal Value As Integer)
            miBuildingFloors = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Public Property Front() As Double
        Get
            Return mdFront
        End Get
        Set(ByVal Value As Double)
            mdFront = Value
        End Set
    End Property

    Public Property Rear() As Double
        Get
            Return mdRear
        End Get
        Set(ByVal Value As Double)
            mdRear = Value
        End Set
    End Property

    Public Property Side1() As Double
        Get
            Return mdSide1
        End Get
        Set(ByVal Value As Double)
            mdSide1 = Value
        End Set
    End Property

    Public Property Side2() As Double
        Get
            Return mdSide2
        End Get
        Set(ByVal Value As Double)
            mdSide2 = Value
        End Set
    End Property

    ''' <summary>
    ''' BuildingID decides between INSERT and UPDATE. When called from SaveDetails, BuildingID is
    ''' always 0, so that path always inserts. The method opens and commits its own transaction on
    ''' "TCDataSource".
    ''' </summary>
    Public Sub Save()
        Dim lbFlag As Boolean
        Dim lsSql As String
        Try
            lbFlag = BeginTrans("TCDataSource")
            If Me.BuildingID <= 0 Then
                lsSql = "INSERT INTO BPTMC_BuildingDetails" & _
                        " (BuildingHeadID,BuildingName,BuildingUse,BuildingSubUse,BuildingType,BedsSeatingCapacity,BuildingHeight,BuildingFloors, Description, Front, Rear, Side1, Side2)" & _
                        " VALUES " & _
                                " (" & Me.BuildingHeadID & "," & _
                                "" & GetQuote(Me.BuildingName, False) & "," & _
                                "" & GetQuote(Me.BuildingUse, False) & "," & _
                                "" & GetQuote(Me.BuildingSubUse, False) & "," & _
                                "" & GetQuote(Me.BuildingType, False) & "," & _
                                "" & Me.BedsSeatingCapacity & "," & _
                                "" & Me.BuildingHeight & "," & _
                                "" & Me.BuildingFloors & "," & _
                                "" & GetQuote(Me.msDescription, False) & "," & _
                                "" & Me.mdFront & "," & _
                                "" & Me.mdRear & "," & _
                                "" & Me.mdSide1 & "," & _
                                "" & Me.mdSide2 & ")"
                ' The value returned by AddData replaces BuildingID, so a second Save on this
                ' object runs the UPDATE branch.
                Me.BuildingID = AddData(lsSql, "BPTMC_BuildingDetails", "TCDataSource", Nothing)
            Else
                ' The UPDATE also rewrites BuildingHeadID, so changing that property before saving
                ' moves the row to another head.
                lsSql = "UPDATE BPTMC_BuildingDetails SET" & _
                        " BuildingHeadID=" & Me.BuildingHeadID & _
                        ",BuildingName=" & GetQuote(Me.BuildingName, False) & _
                        ",BuildingUse=" & GetQuote(Me.BuildingUse, False) & _
                        ",BuildingSubUse=" & GetQuote(Me.BuildingSubUse, False) & _
                        ",BuildingType=" & GetQuote(Me.BuildingType, False) & _
                        ",BedsSeatingCapacity=" & Me.BedsSeatingCapacity & _
                        ",BuildingHeight=" & Me.BuildingHeight & _
                        ",Description=" & GetQuote(Me.msDescription, False) & _
                        ",Front=" & Me.mdFront & _
                        ",Rear=" & Me.mdRear & _
                        ",Side1=" & Me.mdSide1 & _
                        ",Side2=" & Me.mdSide2 & "" & _
                        ",BuildingFloors=" & Me.BuildingFloors & "" & _
                        " WHERE BuildingID=" & Me.BuildingID
                UpdateData(lsSql, "TCDataSource", Nothing)
            End If
            ' TO Save the data pass RS by reference

            CommitTrans(lbFlag, "TCDataSource")
        Catch exp As Exception
            RollBackTrans(lbFlag, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABuildingDetails", "Save", exp.Message)
            Throw
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' The function never assigns a return value, so it returns Nothing; callers read the filled
    ''' properties instead. With piBuildingID of 0 or less, it loads the first row for the head. For
    ''' a head with three buildings, that is whichever row the query returns first, since no ORDER
    ''' BY is given.
    ''' </summary>
    Public Function GetBuildingDetails(ByVal piBuildingHeadID As Long, Optional ByVal piBuildingID As Long = 0)
        Dim lsSQL As String
        Dim oDtDetails As DataTable

        Try
            'For BuildingDetails

            If piBuildingID <= 0 Then
                ' ISNULL turns missing height and setback values into 0 so FillData's Double
                ' assignments succeed. The other columns are not wrapped, so a null name, use,
                ' type, capacity, floors or description still raises in FillData.
                lsSQL = " SELECT BuildingHeadID,BuildingID,BuildingName,BuildingUse,BuildingSubUse,BuildingType,BedsSeatingCapacity, " & _
                       " Isnull(BuildingHeight,0) as BuildingHeight, BuildingFloors, Description, Isnull(Front,0) as Front, " & _
                       " Isnull(Rear,0) as Rear, Isnull(Side1,0) as Side1, Isnull(Side2,0) as Side2 " & _
                       " FROM BPTMC_BuildingDetails " & _
                       " WHERE BuildingHeadID = " & piBuildingHeadID
                oDtDetails = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
                If oDtDetails.Rows.Count = 0 Then
                    ' With no rows the object keeps its current values. Exit Function still runs
                    ' the Finally block.
                    Exit Function
                End If
                FillData(oDtDetails.Rows(0))
            Else
                lsSQL = " SELECT BuildingHeadID,BuildingID,BuildingName,BuildingUse,BuildingSubUse,BuildingType,BedsSeatingCapacity," & _
                       " Isnull(BuildingHeight,0) as BuildingHeight, BuildingFloors, Description , Isnull(Front,0) as Front, " & _
                       " Isnull(Rear,0) as Rear, Isnull(Side1,0) as Side1, Isnull(Side2,0) as Side2 " & _
                       " FROM BPTMC_BuildingDetails " & _
                       " WHERE BuildingHeadID = " & piBuildingHeadID & _
                       " and BuildingID= " & piBuildingID
                oDtDetails = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

                If oDtDetails.Rows.Count <> 0 Then
                    FillData(oDtDetails.Rows(0))
                End If
            End If
        Catch exp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABuildingDetails", "GetBuildingDetails", exp.Message)
            Throw
        Finally
            oDtDetails = Nothing
        End Try
    End Function

    ' FillData for SQL
    Friend Sub FillData(ByVal dtBuildingDetails As DataRow)
        ' Same mapping pattern as the head's FillData. Description is read last, so a failure
        ' there comes after all the other properties have already been set.
        Try
            Me.BuildingHeadID = dtBuildingDetails("BuildingHeadID")
            Me.BuildingID = dtBuildingDetails("BuildingID")
            Me.BuildingName = dtBuildingDetails("BuildingName")
            Me.BuildingUse = dtBuildingDetails("BuildingUse")
            Me.BuildingSubUse = dtBuildingDetails("BuildingSubUse")
            Me.BuildingType = dtBuildingDetails("BuildingType")
            Me.BedsSeatingCapacity = dtBuildingDetails("BedsSeatingCapacity")
            Me.BuildingHeight = dtBuildingDetails("BuildingHeight")
            Me.BuildingFloors = dtBuildingDetails("BuildingFloors")
            Me.Front = dtBuildingDetails("Front")
            Me.Rear = dtBuildingDetails("Rear")
            Me.Side1 = dtBuildingDetails("Side1")
            Me.Side2 = dtBuildingDetails("Side2")
            Me.Description = dtBuildingDetails("Description")

        Catch exp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "GetBuildingDetails", "FillData", exp.Message)
            Err.Raise(Err.Number, Err.Source, Err.Description)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Deletes one row by ID in its own transaction and returns Nothing. It changes neither this
    ''' object nor any head's list, so a later head Save would reinsert the row if the object is
    ''' still in that list.
    ''' </summary>
    Public Function DeleteByBuildingID(ByVal piBuildingID As Integer)
        Dim lbFlag As Boolean
        Dim lsSql As String
        Try
            lbFlag = BeginTrans("TCDataSource")
            lsSql = " Delete From BPTMC_BuildingDetails Where BuildingID = " & piBuildingID
            DeleteData(lsSql.ToString, "TCDataSource", Nothing)
            CommitTrans(lbFlag, "TCDataSource")
        Catch exp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CALRERABuildingDetails", "DeleteByBuildingID", exp.Message)
            RollBackTrans(lbFlag, "TCDataSource")
            Throw
        Finally
            lsSql = Nothing
        End Try
    End Function
End Class
