Imports RALNETEC.DataAccess
''' <summary>
''' Holds one row of the BP_MahadaDetails table, with its floor, room, tenant, occupant and area
''' values, and reads, inserts, updates and deletes that table by building SQL text from these
''' fields and passing it to clsDataAccessFunctions against the "TCDataSource" connection.
''' </summary>
Public Class BP_Mahada_Details
    ''' <summary>
    ''' miId is the row key: Add fills it from the value AddData returns, GetMyDetail fills it
    ''' through Ini_Mahada, and Update uses it to pick the row to change.
    ''' </summary>
    Private miId, miProposalID, miFloorNo As Integer
    Private msRoomNo, msNameofTenants, msNameofOccupants As String
    Private miUserType As Short
    ''' <summary>
    ''' The six area values are written straight into the SQL as numbers by Add and Update, so they
    ''' carry no quoting and keep whatever value the caller set, zero by default.
    ''' </summary>
    Private mdExistingcarpetArea, mdExistingBUA, mdCarpetArea, mdBuiltupArea, mdBalanceArea, mdTotalBUA As Double

    Public Property ID() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property
    Public Property ProposalID() As Integer
        Get
            Return miProposalID
        End Get
        Set(ByVal Value As Integer)
            miProposalID = Value
        End Set
    End Property
    Public Property FloorNo() As Integer
        Get
            Return miFloorNo
        End Get
        Set(ByVal Value As Integer)
            miFloorNo = Value
        End Set
    End Property
    Public Property RoomNo() As String
        Get
            Return msRoomNo
        End Get
        Set(ByVal Value As String)
            msRoomNo = Value
        End Set
    End Property
    Public Property NameofTenants() As String
        Get
            Return msNameofTenants
        End Get
        Set(ByVal Value As String)
            msNameofTenants = Value
        End Set
    End Property
    Public Property NameofOccupants() As String
        Get
            Return msNameofOccupants
        End Get
        Set(ByVal Value As String)
            msNameofOccupants = Value
        End Set
    End Property
    Public Property UserType() As Short
        Get
            Return miUserType
        End Get
        Set(ByVal Value As Short)
            miUserType = Value
        End Set
    End Property
    Public Property ExistingcarpetArea() As Double
        Get
            Return mdExistingcarpetArea
        End Get
        Set(ByVal Value As Double)
            mdExistingcarpetArea = Value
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
    Public Property CarpetArea() As Double
        Get
            Return mdCarpetArea
        End Get
        Set(ByVal Value As Double)
            mdCarpetArea = Value
        End Set
    End Property
    Public Property BuiltupArea() As Double
        Get
            Return mdBuiltupArea
        End Get
        Set(ByVal Value As Double)
            mdBuiltupArea = Value
        End Set
    End Property
    Public Property BalanceArea() As Double
        Get
            Return mdBalanceArea
        End Get
        Set(ByVal Value As Double)
            mdBalanceArea = Value
        End Set
    End Property
    Public Property TotalBUA() As Double
        Get
            Return mdTotalBUA
        End Get
        Set(ByVal Value As Double)
            mdTotalBUA = Value
        End Set
    End Property
    ''' <summary>
    ''' Loads one row into this object. It looks the row up by ID, and also by proposal only when
    ''' piProposalID is above zero, so the default of 0 matches on ID alone. For example,
    ''' GetMyDetail(5, 12) adds "AND PROPOSALID = 12", while GetMyDetail(5) does not. When nothing
    ''' matches, no field is touched and the object keeps its earlier values. The function has no
    ''' Return, so it yields Nothing and callers read the result from the properties.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Long, Optional ByVal piProposalID As Integer = 0)
        Dim dsDataSet As DataSet
        Try
            Dim lsSql As String
            lsSql = "SELECT ID, PROPOSALID, FloorNo, RoomNo, NameofTenants, NameofOccupants, UserType, ExistingcarpetArea, ExistingBUA, "
            lsSql = lsSql & " CarpetArea, BuiltupArea, BalanceArea, TotalBUA from BP_MahadaDetails where ID = " & piID
            If piProposalID > 0 Then lsSql = lsSql & " AND PROPOSALID = " & piProposalID
            dsDataSet = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            ' Only the first row is used; if more than one row matches, the rest are ignored.
            If dsDataSet.Tables(0).Rows.Count > 0 Then
                Call Ini_Mahada(dsDataSet.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "BP_MahadaDetails", "GetMyDetail", ex.Message)
            ' The error is logged first and then rethrown unchanged, so callers still see the
            ' failure.
            Throw
        Finally
            dsDataSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every row for one proposal, sorted by ID from lowest to highest, or an empty table
    ''' when there are none.
    ''' </summary>
    Public Function GetListOfMahada(ByVal piProposalID As Integer) As DataSet
        Dim dsDataSet As DataSet
        Try
            Dim lsSql As String
            lsSql = "SELECT ID, PROPOSALID, FloorNo, RoomNo, NameofTenants, NameofOccupants, UserType, ExistingcarpetArea, ExistingBUA, "
            lsSql = lsSql & " CarpetArea, BuiltupArea, BalanceArea, TotalBUA from BP_MahadaDetails where PROPOSALID = " & piProposalID
            lsSql = lsSql & " Order By ID ASC"
            dsDataSet = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)

            ' The value to return is taken here, so setting dsDataSet to Nothing in Finally does
            ' not clear what the caller receives.
            Return dsDataSet
        Catch ex As Exception
            ' This handler logs and does not rethrow, so the function ends without a Return and
            ' gives the caller Nothing instead of a DataSet.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "BP_MahadaDetails", "GetListOfMahada", ex.Message)
        Finally
            dsDataSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts the current field values as a new row. ID is not in the column list, so the key
    ''' comes from the database and is stored back into miId. A later Update call on the same object
    ''' therefore targets the row that was just added.
    ''' </summary>
    Public Function Add()
        Try
            If clsDataAccessFunctions.BeginTrans("DataSource") = False Then
            End If
            Dim lsSQL As String
            lsSQL = "INSERT INTO BP_MahadaDetails(PROPOSALID, FloorNo, RoomNo, NameofTenants, NameofOccupants, UserType, ExistingcarpetArea, "
            lsSQL = lsSQL & " ExistingBUA, CarpetArea,  BuiltupArea,  BalanceArea, TotalBUA"
            lsSQL = lsSQL & ")" & vbCrLf & "VALUES("
            ' String fields pass through clsFunctions.GetQuote before being joined into the SQL,
            ' while the numeric fields are joined as they are.
            lsSQL = lsSQL & miProposalID & "," & miFloorNo & "," & clsFunctions.GetQuote(msRoomNo) & "," & clsFunctions.GetQuote(msNameofTenants) & "," & clsFunctions.GetQuote(msNameofOccupants) & ","
            lsSQL = lsSQL & miUserType & "," & mdExistingcarpetArea & "," & mdExistingBUA & "," & mdCarpetArea & "," & mdBuiltupArea & "," & mdBalanceArea & "," & mdTotalBUA
            lsSQL = lsSQL + ")"

            miId = clsDataAccessFunctions.AddData(lsSQL, "BP_MahadaDetails", "TCDataSource")
            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch ex As Exception
            ' On any failure the transaction is rolled back, the error is logged, and it is then
            ' rethrown to the caller.
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "BP_MahadaDetails", "Add", ex.Message)
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Overwrites every column except ID and ProposalID for the row whose ID equals miId. Set miId
    ''' first, through GetMyDetail, Add or the ID property. With the default of 0, the WHERE clause
    ''' matches ID = 0.
    ''' </summary>
    Public Function Update()
        Try
            If clsDataAccessFunctions.BeginTrans("DataSource") = False Then
            End If
            Dim lsSQL As String
            lsSQL = "UPDATE BP_MahadaDetails SET "
            lsSQL = lsSQL & " FloorNo = " & miFloorNo & "," & vbCrLf & _
                            " RoomNo = " & clsFunctions.GetQuote(msRoomNo) & "," & vbCrLf & _
                            " NameofTenants = " & clsFunctions.GetQuote(msNameofTenants) & "," & vbCrLf & _
                            " NameofOccupants = " & clsFunctions.GetQuote(msNameofOccupants) & "," & vbCrLf & _
                            " UserType = " & miUserType & "," & vbCrLf & _
                            " ExistingcarpetArea = " & mdExistingcarpetArea & "," & vbCrLf & _
                            " ExistingBUA = " & mdExistingBUA & "," & vbCrLf & _
                            " CarpetArea = " & mdCarpetArea & "," & vbCrLf & _
                            " BuiltupArea = " & mdBuiltupArea & "," & vbCrLf & _
                            " BalanceArea = " & mdBalanceArea & "," & vbCrLf & _
                            " TotalBUA = " & mdTotalBUA
            ' The WHERE clause uses only the ID, so the row's proposal is never checked or changed
            ' here.
            lsSQL = lsSQL & " WHERE ID = " & miId
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "BP_MahadaDetails", "Update", ex.Message)
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Removes all rows that belong to the given proposal in one statement, not the single row held
    ''' by this object, and leaves the object's fields as they were.
    ''' </summary>
    Public Function Delete(ByVal iProposalID As Integer)
        Try
            If clsDataAccessFunctions.BeginTrans("DataSource") = False Then
            End If
            Dim lsSQL As String
            lsSQL = "DELETE BP_MahadaDetails" & _
                    " WHERE PROPOSALID = " & iProposalID

            clsDataAccessFunctions.DeleteData(lsSQL, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "BP_MahadaDetails", "Delete", ex.Message)
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Copies one result row into the properties by column name. Each value is converted implicitly
    ''' from Object to the property's type, so every listed column must be in the row and
    ''' convertible. Lookups such as "ProposalID" still match the query's "PROPOSALID" column,
    ''' because DataRow column names are found without regard to case.
    ''' </summary>
    Friend Sub Ini_Mahada(ByVal pyDataRow As DataRow)
        ID = pyDataRow.Item("ID")
        ProposalID = pyDataRow.Item("ProposalID")
        FloorNo = pyDataRow.Item("FloorNo")
        RoomNo = pyDataRow.Item("RoomNo")
        NameofTenants = pyDataRow.Item("NameofTenants")
        NameofOccupants = pyDataRow.Item("NameofOccupants")
        UserType = pyDataRow.Item("UserType")
        ExistingcarpetArea = pyDataRow.Item("ExistingcarpetArea")
        ExistingBUA = pyDataRow.Item("ExistingBUA")
        CarpetArea = pyDataRow.Item("CarpetArea")
        BuiltupArea = pyDataRow.Item("BuiltupArea")
        BalanceArea = pyDataRow.Item("BalanceArea")
        TotalBUA = pyDataRow.Item("TotalBUA")
    End Sub
End Class
