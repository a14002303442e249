' Holds one proposal's area, margin, floor-height, staircase, duct, road and tenement values and
' moves them to and from the BP_Project_AnnexureC table, keyed by ProposalId. Each property is a
' plain read-write wrapper over one private field, and those fields are the only state the data
' methods share. Save and Update build SQL text straight from the fields, so every property should
' be set before either is called. GetDetailByProposalId fills the fields through Ini_Process,
' which other code can also call on a row it already holds. Each data method logs a failure and
' then rethrows it.
Imports System.Data.OleDb
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.Utility.Search
Imports RALNETEC.Utility.Search.clsSearch
Imports RALNETEC.BPAMS.Utils


Public Class ProposalAppendixC

#Region "Class level variables"
    ''' <summary>
    ''' Save writes this value as a column and Update uses it only in the WHERE clause.
    ''' GetDetailByProposalId takes its key as a parameter, and Ini_Process then replaces this field
    ''' with the row's own ProposalId.
    ''' </summary>
    Private miProposalId As Integer
    Private mdPermissibleArea75 As Double
    Private mdPermissibleArea As Double
    ''' <summary>
    ''' Short-typed, like miIsDuctsize. Both go into SQL as their plain number and are read back
    ''' through implicit conversion in Ini_Process.
    ''' </summary>
    Private miIsBasement As Short
    Private mdGroundPermissible As Double
    Private mdGroundProposed As Double
    Private mdFrontMargin As Double
    Private mdSideMargin1 As Double
    Private mdSideMargin2 As Double
    Private mdRearMargin As Double
    Private mdMinFloorHeight As Double
    Private mdMaxFloorHeight As Double

    Private mdStaircaseWidth As Double
    Private miIsDuctsize As Short

    Private mdCommercialArea As Double
    Private mdResidentialArea As Double
    Private mdRoadWidth As Double
    Private mdNoOfTenementsPre As Double
#End Region

#Region "Property Procedures"

    ''' <summary>
    ''' Each getter and setter only reads or writes its backing field, with no checks. That is why
    ''' Update can mix property reads with direct field reads and still get the same values.
    ''' </summary>
    Public Property ProposalId() As Integer
        Get
            ProposalId = miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property

    Public Property PermissibleArea75() As Double
        Get
            PermissibleArea75 = mdPermissibleArea75
        End Get
        Set(ByVal Value As Double)
            mdPermissibleArea75 = Value
        End Set
    End Property

    Public Property PermissibleArea() As Double
        Get
            PermissibleArea = mdPermissibleArea
        End Get
        Set(ByVal Value As Double)
            mdPermissibleArea = Value
        End Set
    End Property
    Public Property IsBasement() As Short
        Get
            IsBasement = miIsBasement
        End Get
        Set(ByVal Value As Short)
            miIsBasement = Value
        End Set
    End Property
    Public Property GroundPermissible() As Double
        Get
            GroundPermissible = mdGroundPermissible
        End Get
        Set(ByVal Value As Double)
            mdGroundPermissible = Value
        End Set
    End Property
    Public Property GroundProposed() As Double
        Get
            GroundProposed = mdGroundProposed
        End Get
        Set(ByVal Value As Double)
            mdGroundProposed = Value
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
    Public Property SideMargin1() As Double
        Get
            SideMargin1 = mdSideMargin1
        End Get
        Set(ByVal Value As Double)
            mdSideMargin1 = Value
        End Set
    End Property
    Public Property SideMargin2() As Double
        Get
            SideMargin2 = mdSideMargin2
        End Get
        Set(ByVal Value As Double)
            mdSideMargin2 = Value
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
    Public Property MinFloorHeight() As Double
        Get
            MinFloorHeight = mdMinFloorHeight
        End Get
        Set(ByVal Value As Double)
            mdMinFloorHeight = Value
        End Set
    End Property

    Public Property MaxFloorHeight() As Double
        Get
            MaxFloorHeight = mdMaxFloorHeight
        End Get
        Set(ByVal Value As Double)
            mdMaxFloorHeight = Value
        End Set
    End Property

    Public Property StaircaseWidth() As Double
        Get
            StaircaseWidth = mdStaircaseWidth
        End Get
        Set(ByVal Value As Double)
            mdStaircaseWidth = Value
        End Set
    End Property
    Public Property IsDuctsize() As Short
        Get
            IsDuctsize = miIsDuctsize
        End Get
        Set(ByVal Value As Short)
            miIsDuctsize = Value
        End Set
    End Property
    Public Property CommercialArea() As Double
        Get
            CommercialArea = mdCommercialArea
        End Get
        Set(ByVal Value As Double)
            mdCommercialArea = Value
        End Set
    End Property

    Public Property ResidentialArea() As Double
        Get
            ResidentialArea = mdResidentialArea
        End Get
        Set(ByVal Value As Double)
            mdResidentialArea = Value
        End Set
    End Property
    Public Property RoadWidth() As Double
        Get
            RoadWidth = mdRoadWidth
        End Get
        Set(ByVal Value As Double)
            mdRoadWidth = Value
        End Set
    End Property
    Public Property NoOfTenementsPre() As Double
        Get
            NoOfTenementsPre = mdNoOfTenementsPre
        End Get
        Set(ByVal Value As Double)
            mdNoOfTenementsPre = Value
        End Set
    End Property

#End Region

#Region "User Define Methods"

    ''' <summary>
    ''' Inserts the current field values as a new row. Failures are logged and rethrown, and
    ''' no result is assigned, so a caller gets Nothing back on success.
    ''' </summary>
    Public Function Save()
        Dim lsSql As String
        Dim liInsertedRow As Integer
        Try
            ' The column list and the VALUES list are positional: the 18 names here pair
            ' one-to-one with the 18 values below. A new column must be added at the same position
            ' in both lists.
            lsSql = "INSERT INTO BP_Project_AnnexureC(" _
                                  & "ProposalId" _
                                  & ", PermissibleArea75" _
                                  & ", PermissibleArea" _
                                  & ", IsBasement" _
                                  & ", GroundPermissible" _
                                  & ", GroundProposed" _
                                  & ", FrontMargin" _
                                  & ", SideMargin1" _
                                  & ", SideMargin2" _
                                  & ", RearMargin" _
                                  & ", MinFloorHeight" _
                                  & ",MaxFloorHeight" _
                                  & ", StaircaseWidth" _
                                  & ", IsDuctsize" _
                                  & ", CommercialArea" _
                                  & ", ResidentialArea" _
                                  & ", RoadWidth" _
                                  & ",NoOfTenementsPre "
            ' The & operator joins each number in as its string form, so a FrontMargin of 3.5
            ' appears in the SQL as ,3.5. No quoting is added, because every value is numeric.
            lsSql = lsSql & ")" & vbCrLf _
                                  & "VALUES (" _
                                  & miProposalId _
                                  & "," & mdPermissibleArea75 _
                                  & "," & mdPermissibleArea _
                                  & "," & miIsBasement _
                                  & "," & mdGroundPermissible _
                                  & "," & mdGroundProposed _
                                  & "," & mdFrontMargin _
                                  & "," & mdSideMargin1 _
                                  & "," & mdSideMargin2 _
                                  & "," & mdRearMargin _
                                  & "," & mdMinFloorHeight _
                                  & "," & mdMaxFloorHeight _
                                  & "," & mdStaircaseWidth _
                                  & "," & miIsDuctsize _
                                  & "," & mdCommercialArea _
                                  & "," & mdResidentialArea _
                                  & "," & mdRoadWidth _
                                  & "," & mdNoOfTenementsPre _
                                  & ")"
            ' AddData gets the SQL, the table name and the TCDataSource connection name. Its
            ' integer result is kept in liInsertedRow and is not passed back to the caller.
            liInsertedRow = clsDataAccessFunctions.AddData(lsSql, "BP_Project_AnnexureC", "TCDataSource", Nothing)
        Catch ex As Exception
            ' Today() stamps the entry with the date only. After the message is logged, Throw
            ' rethrows the same exception with its stack trace intact.
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "BP_Project_AnnexureC", "Save", ex.Message)
            Throw
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Overwrites every stored column of the row whose ProposalId matches; ProposalId itself is
    ''' only used to find the row. If no row matches, nothing is written and no row is created,
    ''' so a new proposal goes through Save instead. Errors are logged and rethrown, and the
    ''' result is always Nothing.
    ''' </summary>
    Public Function Update()
        Dim lsSql As String
        Dim tran As Boolean

        Try
            ' The transaction is opened before any SQL is built. Its Boolean result in tran is
            ' handed back unchanged to CommitTrans or RollBackTrans. If BeginTrans itself throws,
            ' tran still holds its default False when the Catch block passes it to RollBackTrans.
            tran = BeginTrans("DataSource")
            lsSql = "UPDATE BP_Project_AnnexureC SET "
            ' SET covers every column except ProposalId. The order differs from Save's list, which
            ' does not matter here because each value is named. RoadWidth and NoOfTenementsPre
            ' read the fields directly, which gives the same values as their getters.
            lsSql = lsSql & " PermissibleArea75 =" & PermissibleArea75 _
                & "," & vbCrLf & " PermissibleArea =" & PermissibleArea _
                & "," & vbCrLf & " IsBasement = " & IsBasement _
                & "," & vbCrLf & " GroundPermissible = " & GroundPermissible _
                & "," & vbCrLf & " GroundProposed = " & GroundProposed _
                & "," & vbCrLf & " FrontMargin = " & FrontMargin _
                & "," & vbCrLf & " SideMargin1 = " & SideMargin1 _
                & "," & vbCrLf & " SideMargin2 = " & SideMargin2 _
                & "," & vbCrLf & " RearMargin = " & RearMargin _
                & "," & vbCrLf & " MinFloorHeight = " & MinFloorHeight _
                & "," & vbCrLf & " MaxFloorHeight = " & MaxFloorHeight _
                & "," & vbCrLf & " StaircaseWidth = " & StaircaseWidth _
                & "," & vbCrLf & " IsDuctsize = " & IsDuctsize _
                & "," & vbCrLf & " CommercialArea = " & CommercialArea _
                & "," & vbCrLf & " RoadWidth = " & mdRoadWidth _
                & "," & vbCrLf & " NoOfTenementsPre = " & mdNoOfTenementsPre _
                & "," & vbCrLf & " ResidentialArea = " & ResidentialArea
            ' Every row that carries this ProposalId receives the same values.
            lsSql = lsSql & " WHERE ProposalId = " & miProposalId
            clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)
            ' The commit runs only after UpdateData returns. If the update fails, control jumps to
            ' the Catch block and the transaction is rolled back instead of committed.
            CommitTrans(tran, "DataSource")
        Catch ex As Exception
            RollBackTrans(tran, "DataSource")
            ErrorLog(Today(), "RALNETEC.BPAMS", "BP_Project_AnnexureC", "Update", ex.Message)
            Throw
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the stored row for the given proposal into this object's properties. If no row
    ''' exists, the properties keep whatever values they already had, so a reused instance is
    ''' not reset. Errors are logged and rethrown, and the result is always Nothing.
    ''' </summary>
    Public Function GetDetailByProposalId(ByVal piProposalID As Long)
        Dim lsSql As String
        Dim lodt As DataTable

        Try
            ' The Long parameter is appended as text, so 42 gives Where ProposalId=42. Ini_Process
            ' reads the columns by name, not by position. Dropping a name from this list makes
            ' Ini_Process throw when it reaches that column.
            lsSql = "Select ProposalId, PermissibleArea75, PermissibleArea, IsBasement, GroundPermissible, GroundProposed, FrontMargin, SideMargin1, SideMargin2, RearMargin, MinFloorHeight, MaxFloorHeight, StaircaseWidth, IsDuctsize, CommercialArea, ResidentialArea, RoadWidth,NoOfTenementsPre" _
                    & " From BP_Project_AnnexureC " _
                    & " Where ProposalId=" & piProposalID

            ' Only the first table of the returned DataSet is read.
            lodt = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' Only the first row is loaded. If the query returns several rows, the rest are
            ' ignored.
            If lodt.Rows.Count > 0 Then
                Ini_Process(lodt.Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_Project_AnnexureC", "GetDetailById", ex.Message)
            Throw
        Finally
            lsSql = Nothing
            lodt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies one row into the properties by column name, relying on implicit conversion from
    ''' Object to the Integer, Double and Short property types. A DBNull in any of these columns
    ''' cannot convert and throws InvalidCastException. A missing column name throws
    ''' ArgumentException. Friend scope lets other code in the same assembly call this directly.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        ' ProposalId is taken from the row itself, so after loading it matches the stored key.
        ProposalId = pyDataRow("ProposalId")
        PermissibleArea75 = pyDataRow("PermissibleArea75")
        PermissibleArea = pyDataRow("PermissibleArea")
        ' A stored value outside the range of Short fails here with an OverflowException, and the
        ' same holds for IsDuctsize below.
        IsBasement = pyDataRow("IsBasement")
        GroundPermissible = pyDataRow("GroundPermissible")
        GroundProposed = pyDataRow("GroundProposed")
        FrontMargin = pyDataRow("FrontMargin")
        SideMargin1 = pyDataRow("SideMargin1")
        SideMargin2 = pyDataRow("SideMargin2")
        RearMargin = pyDataRow("RearMargin")
        MinFloorHeight = pyDataRow("MinFloorHeight")
        MaxFloorHeight = pyDataRow("MaxFloorHeight")

        StaircaseWidth = pyDataRow("StaircaseWidth")
        IsDuctsize = pyDataRow("IsDuctsize")

        CommercialArea = pyDataRow("CommercialArea")
        ResidentialArea = pyDataRow("ResidentialArea")

        RoadWidth = pyDataRow("RoadWidth")
        ' NoOfTenementsPre is loaded last. A new column must be added here, to the Select list and
        ' to the Save and Update statements, or its value will not make the round trip to the
        ' table and back.
        NoOfTenementsPre = pyDataRow("NoOfTenementsPre")

    End Sub

#End Region

End Class
