' Holds one row of utility figures for a proposal, such as area, water and waste amounts as Double
' values, and moves it to and from the B_UtilityStatementBuilding table over the TCDataSource
' connection. Each method builds SQL from the fields, passes it to the shared GetData, AddData,
' UpdateData or DeleteData helpers, and reports exceptions to ErrorLog. The insert and both
' deletes run between BeginTrans and CommitTrans, and the flag BeginTrans returns is handed back
' to CommitTrans or RollBackTrans. Loading by Id fills the fields through
' Ini_UtilityStatementBuilding, while loading by proposal returns the raw DataSet.
Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions


Public Class B_UtilityStatementBuilding

#Region "Properties"
    ''' <summary>
    ''' Set from AddData after an insert, reset to 0 when a lookup by Id finds nothing, and used as
    ''' the key by UpdateUtilityStatementBuilding.
    ''' </summary>
    Private mlId As Long
    Private mlProposalID As Long
    Private mlBuArea As Double
    Private mlFireWater As Double
    Private mlPotableWater As Double
    Private mlFlushingWater As Double
    Private mlTotalSewerageGen As Double
    Private mlEwaste As Double
    Private mlOrganicWaste As Double
    Private mlInertWaste As Double
    Private mlRecyclableWast As Double

#End Region
    Public Property Id() As Long
        Get
            Return mlId
        End Get
        Set(ByVal Value As Long)
            mlId = Value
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

    Public Property BuArea() As Double
        Get
            Return mlBuArea
        End Get
        Set(ByVal Value As Double)
            mlBuArea = Value
        End Set
    End Property

    Public Property FireWater() As Double
        Get
            Return mlFireWater
        End Get
        Set(ByVal Value As Double)
            mlFireWater = Value
        End Set
    End Property

    Public Property PotableWater() As Double
        Get
            Return mlPotableWater
        End Get
        Set(ByVal Value As Double)
            mlPotableWater = Value
        End Set
    End Property

    Public Property FlushingWater() As Double
        Get
            Return mlFlushingWater
        End Get
        Set(ByVal Value As Double)
            mlFlushingWater = Value
        End Set
    End Property
    Public Property TotalSewerageGen() As Double
        Get
            Return mlTotalSewerageGen
        End Get
        Set(ByVal Value As Double)
            mlTotalSewerageGen = Value
        End Set
    End Property

    Public Property Ewaste() As Double
        Get
            Return mlEwaste
        End Get
        Set(ByVal Value As Double)
            mlEwaste = Value
        End Set
    End Property
    Public Property OrganicWaste() As Double
        Get
            Return mlOrganicWaste
        End Get
        Set(ByVal Value As Double)
            mlOrganicWaste = Value
        End Set
    End Property
    Public Property InertWaste() As Double
        Get
            Return mlInertWaste
        End Get
        Set(ByVal Value As Double)
            mlInertWaste = Value
        End Set
    End Property

    Public Property RecyclableWast() As Double
        Get
            Return mlRecyclableWast
        End Get
        Set(ByVal Value As Double)
            mlRecyclableWast = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the new Id on success, or -1 when anything fails.
    ''' </summary>
    Public Function SaveUtilityStatementBuilding()
        Dim lsSql As New StringBuilder
        Dim lblnRecordStatus As Boolean
        Try
            lsSql.Append("Insert Into B_UtilityStatementBuilding ").Append(" ( ProposalID, BuArea, FireWater, PotableWater, FlushingWater ,TotalSewerageGen, Ewaste, OrganicWaste, InertWaste ,RecyclableWast   )").Append(" Values (")
            ' The ten values must follow the order of the column list above. For example,
            ' ProposalID 7 and BuArea 120 start the list as Values (7,120,...
            lsSql.Append(mlProposalID & "," & mlBuArea & "," & mlFireWater & "," & mlPotableWater & "," & mlFlushingWater & "," & mlTotalSewerageGen & "," & mlEwaste & "," & mlOrganicWaste & " ," & mlInertWaste & " ," & mlRecyclableWast & ")")
            ' The Boolean is kept so CommitTrans or RollBackTrans receive the same flag for this
            ' connection.
            lblnRecordStatus = BeginTrans("TCDataSource")

            mlId = AddData(lsSql.ToString, "B_UtilityStatementBuilding", "TCDataSource", Nothing)

            CommitTrans(lblnRecordStatus, "TCDataSource")
            Return mlId
        Catch ex As Exception
            ' Assigning to the function name sets the return value, so the caller receives -1
            ' after the log and rollback run.
            SaveUtilityStatementBuilding = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_UtilityStatementBuilding", "SaveUtilityStatementBuilding", ex.Message)
            RollBackTrans(lblnRecordStatus, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the row with the given Id into the properties. When no such row exists, only mlId is
    ''' reset to 0 and the other fields keep their old values, so callers can test Id for 0.
    ''' </summary>
    Public Function GetUtilityStatementBuildingById(ByVal PId As Long)
        Dim lsSql As New StringBuilder
        Dim dsDataSet As DataSet


        Try
            lsSql.Append("Select Id, ProposalID, BuArea,FireWater, PotableWater , FlushingWater ,TotalSewerageGen , Ewaste, OrganicWaste, InertWaste, RecyclableWast  From B_UtilityStatementBuilding ")
            lsSql.Append(" Where Id= ").Append(PId)
            dsDataSet = GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)

            If dsDataSet.Tables(0).Rows.Count <> 0 Then
                Ini_UtilityStatementBuilding(dsDataSet.Tables(0).Rows(0))
            Else
                mlId = 0
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_UtilityStatementBuilding", "GetUtilityStatementBuildingById", ex.Message)
        Finally
            ' The DataSet can be disposed here because any needed values were already copied into
            ' the fields.
            If dsDataSet IsNot Nothing Then dsDataSet.Dispose()
            dsDataSet = Nothing
            lsSql = Nothing
        End Try

    End Function
    ''' <summary>
    ''' The column names must match the select list of GetUtilityStatementBuildingById. Each value
    ''' is converted to Long or Double by the property assignment.
    ''' </summary>
    Friend Sub Ini_UtilityStatementBuilding(ByVal pyDataRow As DataRow)

        Id = pyDataRow("Id")
        ProposalID = pyDataRow("ProposalID")
        BuArea = pyDataRow("BuArea")
        FireWater = pyDataRow("FireWater")
        PotableWater = pyDataRow("PotableWater")
        FlushingWater = pyDataRow("FlushingWater")
        TotalSewerageGen = pyDataRow("TotalSewerageGen")
        Ewaste = pyDataRow("Ewaste")
        OrganicWaste = pyDataRow("OrganicWaste")
        InertWaste = pyDataRow("InertWaste")
        RecyclableWast = pyDataRow("RecyclableWast")
    End Sub
    ''' <summary>
    ''' Returns every row for the proposal without touching the fields; an empty table means there
    ''' are none. Clearing ldsDataSet in Finally does not affect the reference already returned. On
    ''' an exception the error is logged and Nothing is returned.
    ''' </summary>
    Public Function GetAllUtilityStatementBuilding(ByVal miProposalId As Long) As DataSet
        Dim lsSql As New StringBuilder
        Dim ldsDataSet As DataSet
        Try
            lsSql.Append("Select  Id, ProposalID, BuArea,FireWater, PotableWater , FlushingWater ,TotalSewerageGen , Ewaste, OrganicWaste, InertWaste ,RecyclableWast  From B_UtilityStatementBuilding ")
            lsSql.Append(" Where ProposalID = ").Append(miProposalId)
            ldsDataSet = GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)

            Return ldsDataSet

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_UtilityStatementBuilding", "GetAllUtilityStatementBuilding", ex.Message)

        Finally
            ldsDataSet = Nothing
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes all fields back to the row whose Id equals the current Id, so a prior load or save
    ''' must have set it. ProposalID is overwritten too. Errors are logged and thrown again, and no
    ''' transaction is opened here.
    ''' </summary>
    Function UpdateUtilityStatementBuilding()
        Dim lsSql As New StringBuilder

        Try
            lsSql.Append(" UPDate B_UtilityStatementBuilding set  ").Append(" ProposalID  = ").Append(mlProposalID).Append(",").Append(" BuArea = ").Append(BuArea).Append(",").Append(" FireWater  = ").Append(FireWater).Append(",").Append(" PotableWater = ").Append(PotableWater).Append(",").Append(" FlushingWater   = ").Append(FlushingWater).Append(",").Append(" TotalSewerageGen = ").Append(TotalSewerageGen).Append(",").Append(" OrganicWaste = ").Append(OrganicWaste).Append(",").Append(" Ewaste = ").Append(Ewaste).Append(",").Append(" InertWaste = ").Append(InertWaste).Append(",").Append(" RecyclableWast  = ").Append(RecyclableWast)

            lsSql.Append(" where Id  = ").Append(Id)
            UpdateData(lsSql.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_UtilityStatementBuilding", "UpdateUtilityStatementBuilding", ex.Message)
            Throw (ex)
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes the row with that Id inside a transaction. On an error it logs and rolls back
    ''' without throwing, so the caller carries on normally.
    ''' </summary>
    Function DeleteById(ByVal PID As Long)
        Dim lblnTrans As Boolean
        Dim lsSql As String
        Try

            lblnTrans = BeginTrans("TCDataSource")
            lsSql = "Delete From B_UtilityStatementBuilding where Id = " & PID


            DeleteData(lsSql.ToString, "TCDataSource", Nothing)
            CommitTrans(lblnTrans, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_UtilityStatementBuilding", "DeleteById", ex.Message)
            RollBackTrans(lblnTrans, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes every row attached to the proposal, with the same transaction and error handling as
    ''' DeleteById.
    ''' </summary>
    Function DeleteByProposalID(ByVal miPropoalId As Long)
        Dim lblnTrans As Boolean
        Dim lsSql As String
        Try

            lblnTrans = BeginTrans("TCDataSource")
            lsSql = "Delete From B_UtilityStatementBuilding where ProposalID = " & miPropoalId


            DeleteData(lsSql.ToString, "TCDataSource", Nothing)
            CommitTrans(lblnTrans, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_UtilityStatementBuilding", "DeleteByProposalID", ex.Message)
            RollBackTrans(lblnTrans, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function

End Class
