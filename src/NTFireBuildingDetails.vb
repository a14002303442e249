' Reads and writes rows of the NT_FireBuildingDetails table, with one instance holding one
' building or floor row of a proposal. Callers set the properties and then call Save to insert a
' new row, which stores the generated key on the instance, or Update to rewrite the row matched by
' ID and ProposalID. GetFireBuildingList returns every row of a proposal as a table. GetMydetails
' copies a single row into the instance through Ini_Process. Save and Update each run inside a
' clsDataAccessFunctions transaction; on an exception they roll back and log instead of
' rethrowing.
Imports RALNETEC.DataAccess
Public Class NTFireBuildingDetails
    ''' <summary>
    ''' Update never writes this column. It only narrows the WHERE clause together with mlID.
    ''' </summary>
    Private mlProposalID As Long
    ''' <summary>
    ''' Stays at zero until Save succeeds or a row is loaded. Update uses it as its row key.
    ''' </summary>
    Private mlID As Long
    Private msBuildingNo As String
    Private mdHeight As Double
    Private mdBuiltupArea As Double
    Private miNoOfFloors As Integer
    Private msOccType As String
    Private miBuildingUse As Integer
    Private msBuildingName As String
    Private msFloorName As String
    ''' <summary>
    ''' Rate and Amount are stored exactly as set. No code here derives Amount from Rate or from
    ''' BuiltupArea.
    ''' </summary>
    Private mdRate As Double
    Private mdAmount As Double
    Private msRemarks As String

    Public Property ID() As Long
        Get
            Return mlID
        End Get
        Set(ByVal Value As Long)
            mlID = Value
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
    Public Property BuildingNo() As String
        Get
            Return msBuildingNo
        End Get
        Set(ByVal Value As String)
            msBuildingNo = Value
        End Set
    End Property
    Public Property Height() As Double
        Get
            Return mdHeight
        End Get
        Set(ByVal Value As Double)
            mdHeight = Value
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
    Public Property NoOfFloors() As Integer
        Get
            Return miNoOfFloors
        End Get
        Set(ByVal Value As Integer)
            miNoOfFloors = Value
        End Set
    End Property
    Public Property OccType() As String
        Get
            Return msOccType
        End Get
        Set(ByVal Value As String)
            msOccType = Value
        End Set
    End Property
    Public Property BuildingUse() As Integer
        Get
            Return miBuildingUse
        End Get
        Set(ByVal Value As Integer)
            miBuildingUse = Value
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
    Public Property FloorName() As String
        Get
            Return msFloorName
        End Get
        Set(ByVal Value As String)
            msFloorName = Value
        End Set
    End Property
    Public Property Rate() As Double
        Get
            Return mdRate
        End Get
        Set(ByVal Value As Double)
            mdRate = Value
        End Set
    End Property
    Public Property Amount() As Double
        Get
            Return mdAmount
        End Get
        Set(ByVal Value As Double)
            mdAmount = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' This always inserts, even when mlID is already set, so calling it twice adds two rows.
    ''' </summary>
    Public Function Save()
        Dim llReturn As Boolean
        Try
            Dim lsSQL As String
            ' The column list must stay in the same order as the VALUES list below. String fields
            ' pass through GetQuote, while numeric fields are concatenated directly.
            lsSQL = "INSERT INTO NT_FireBuildingDetails(ProposalId,BuildingNo,Height,BuiltupArea,NoOfFloors,OccType, BuildingUse, BuildingName, FloorName, "
            lsSQL &= "Rate, Amount, Remarks )" & vbCrLf & _
                "VALUES (" & _
                mlProposalID & "," & _
                RALNETEC.DataAccess.clsFunctions.GetQuote(msBuildingNo) & "," & _
                mdHeight & "," & _
                mdBuiltupArea & "," & _
                miNoOfFloors & "," & _
                RALNETEC.DataAccess.clsFunctions.GetQuote(msOccType) & "," & _
                BuildingUse & "," & _
                RALNETEC.DataAccess.clsFunctions.GetQuote(BuildingName) & "," & _
                RALNETEC.DataAccess.clsFunctions.GetQuote(FloorName) & "," & _
                Rate & "," & _
                Amount & "," & _
                RALNETEC.DataAccess.clsFunctions.GetQuote(Remarks) & ")"

            ' This flag is declared outside the Try so that the Catch can pass it to
            ' RollBackTrans. The same flag goes to CommitTrans on success.
            llReturn = clsDataAccessFunctions.BeginTrans
            Dim llNewID As Long = clsDataAccessFunctions.AddData(lsSQL, "NT_FireBuildingDetails")
            clsDataAccessFunctions.CommitTrans(llReturn)
            ' The new key is assigned only after the commit. If the insert fails, mlID keeps its
            ' previous value.
            mlID = llNewID
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(llReturn)
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_FireBuildingDetails", "Save", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every column except ID and ProposalId from the current property values. A caller
    ''' should load or Save the instance first so that mlID and mlProposalID identify an existing
    ''' row.
    ''' </summary>
    Public Function Update()
        Dim llReturn As Boolean
        Try
            Dim lsSQL As String
            llReturn = clsDataAccessFunctions.BeginTrans
            lsSQL = "UPDATE NT_FireBuildingDetails SET "
            lsSQL &= " BuildingNo = " & RALNETEC.DataAccess.clsFunctions.GetQuote(msBuildingNo) & "," & vbCrLf & _
                    " Height = " & mdHeight & "," & vbCrLf & _
                    " BuiltupArea = " & mdBuiltupArea & "," & vbCrLf & _
                    " NoOfFloors = " & miNoOfFloors & "," & vbCrLf & _
                    " BuildingUse = " & BuildingUse & "," & vbCrLf & _
                    " BuildingName = " & RALNETEC.DataAccess.clsFunctions.GetQuote(BuildingName) & "," & vbCrLf & _
                    " FloorName = " & RALNETEC.DataAccess.clsFunctions.GetQuote(FloorName) & "," & vbCrLf & _
                    " Rate = " & Rate & "," & vbCrLf & _
                    " Amount = " & Amount & "," & vbCrLf & _
                    " Remarks = " & RALNETEC.DataAccess.clsFunctions.GetQuote(Remarks) & "," & vbCrLf & _
                    " OccType = " & RALNETEC.DataAccess.clsFunctions.GetQuote(OccType)
            ' Both keys must match. For example, ID 12 with mlProposalID 5 changes nothing if row
            ' 12 belongs to proposal 6.
            lsSQL &= " WHERE ID = " & mlID & " And ProposalId = " & mlProposalID

            ' The result of UpdateData is discarded, so a caller cannot tell whether any row
            ' matched.
            clsDataAccessFunctions.UpdateData(lsSQL)
            clsDataAccessFunctions.CommitTrans(llReturn)
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(llReturn)
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_FireBuildingDetails", "Update", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the proposal's rows ordered by ID. On an exception the error is logged and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function GetFireBuildingList(ByVal piProposalID As Long) As DataTable
        Dim lsSQL As String
        Dim dtData As DataTable
        Try
            lsSQL = "SELECT Id,ProposalId,BuildingNo,Height,BuiltupArea,NoOfFloors,OccType, BuildingUse, BuildingName, FloorName, Rate, Amount, Remarks From NT_FireBuildingDetails Where ProposalID = " & piProposalID
            lsSQL &= " order by ID ASC "
            dtData = clsDataAccessFunctions.GetData(lsSQL).Tables(0)
            ' The return value is captured before the Finally block runs, so setting dtData to
            ' Nothing there does not affect the table the caller receives.
            Return dtData
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "NT_FireBuildingDetails", "GetFireBuildingList", ex.Message)
        Finally
            lsSQL = Nothing
            dtData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills this instance rather than returning a new object. If no row has the given ID, every
    ''' property keeps its current value.
    ''' </summary>
    Public Function GetMydetails(ByVal plID As Long)
        Dim lsSQL As String
        Dim dtData As DataTable
        Try
            lsSQL = "SELECT Id,ProposalId,BuildingNo,Height,BuiltupArea,NoOfFloors,OccType, BuildingUse, BuildingName, FloorName, Rate, Amount, Remarks  From NT_FireBuildingDetails Where Id = " & plID
            lsSQL &= " order by ID ASC "
            dtData = clsDataAccessFunctions.GetData(lsSQL).Tables(0)
            If dtData.Rows.Count > 0 Then
                Ini_Process(dtData.Rows(0))
            End If
        Catch ex As Exception
            ' The log entry is labelled GetFireBuildingList, so errors from this method appear
            ' under that name.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "NT_FireBuildingDetails", "GetFireBuildingList", ex.Message)
        Finally
            lsSQL = Nothing
            dtData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each column value is converted implicitly to the property's type. A DBNull value in any of
    ''' these columns raises InvalidCastException, which escapes to the caller or to GetMydetails'
    ''' Catch. DataRow column lookup ignores case, so "ID" finds the selected "Id" column.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        ID = pyDataRow("ID")
        ProposalID = pyDataRow("ProposalID")
        BuildingNo = pyDataRow("BuildingNo")
        Height = pyDataRow("Height")
        BuiltupArea = pyDataRow("BuiltupArea")
        NoOfFloors = pyDataRow("NoOfFloors")
        BuildingUse = pyDataRow("BuildingUse")
        BuildingName = pyDataRow("BuildingName")
        FloorName = pyDataRow("FloorName")
        Rate = pyDataRow("Rate")
        Amount = pyDataRow("Amount")
        Remarks = pyDataRow("Remarks")
        OccType = pyDataRow("OccType")
    End Sub

End Class
