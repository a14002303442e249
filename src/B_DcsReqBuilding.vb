' Stores and reads building cooling-requirement rows in table B_DcsReqBuilding through the shared
' clsDataAccessFunctions helpers on the "TCDataSource" connection. The private fields mirror the
' table's columns. Callers either set them through the properties and then call the insert or
' update method, or fill them from the database by id. Each method builds its SQL text by
' appending field values, writing Double values with the invariant culture. Errors are logged
' through clsFunctions.ErrorLog, and only the update method rethrows them.
Imports System.Text
Imports System.Globalization
Imports RALNETEC.DataAccess

Public Class B_DcsReqBuilding

    ''' <summary>
    ''' Row key, set from AddData's return after an insert, or from the row on a load (reset to 0
    ''' when no row matches), and used as the WHERE key by the update.
    ''' </summary>
    Private mlId As Long
    Private mlProposalID As Long
    Private mlBuArea As Double
    Private mlCoolingArea As Double
    Private mlCoolingVolume As Double
    Private mlVentiltionVolume As Double
    Private mlTotlRequirement As Double

    Public Property Id() As Long
        Get
            Id = mlId
        End Get
        Set(ByVal value As Long)
            mlId = value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal value As Long)
            mlProposalID = value
        End Set
    End Property

    Public Property BuArea() As Double
        Get
            Return mlBuArea
        End Get
        Set(ByVal value As Double)
            mlBuArea = value
        End Set
    End Property

    Public Property CoolingArea() As Double
        Get
            Return mlCoolingArea
        End Get
        Set(ByVal value As Double)
            mlCoolingArea = value
        End Set
    End Property

    Public Property CoolingVolume() As Double
        Get
            Return mlCoolingVolume
        End Get
        Set(ByVal value As Double)
            mlCoolingVolume = value
        End Set
    End Property

    Public Property VentiltionVolume() As Double
        Get
            Return mlVentiltionVolume
        End Get
        Set(ByVal value As Double)
            mlVentiltionVolume = value
        End Set
    End Property

    Public Property TotlRequirement() As Double
        Get
            Return mlTotlRequirement
        End Get
        Set(ByVal value As Double)
            mlTotlRequirement = value
        End Set
    End Property

    Public Function SaveDcsRequirementBuilding()
        Dim lsSql As New StringBuilder
        Dim lbBoolTrans As Boolean
        Try
            ' Id is left out of the column list; the key comes back from AddData instead and is
            ' kept in mlId.
            lsSql.Append("Insert Into B_DcsReqBuilding ").Append(" ( ProposalID, BuArea, CoolingArea, CoolingVolume, VentiltionVolume, TotlRequirement )").Append(" Values (")
            ' Invariant culture keeps the decimal separator a period, so 1234.5 is written as
            ' 1234.5 rather than 1234,5. A comma would split into an extra value in the VALUES
            ' list. ProposalID is a Long and needs no culture.
            lsSql.Append(mlProposalID).Append(",").Append(mlBuArea.ToString(CultureInfo.InvariantCulture)).Append(",").Append(mlCoolingArea.ToString(CultureInfo.InvariantCulture)).Append(",").Append(mlCoolingVolume.ToString(CultureInfo.InvariantCulture)).Append(",").Append(mlVentiltionVolume.ToString(CultureInfo.InvariantCulture)).Append(",").Append(mlTotlRequirement.ToString(CultureInfo.InvariantCulture)).Append(")")
            ' The returned flag must be passed back to CommitTrans or RollBackTrans. If BeginTrans
            ' itself throws, the flag stays False, and False is what reaches RollBackTrans.
            lbBoolTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            mlId = clsDataAccessFunctions.AddData(lsSql.ToString(), "B_DcsReqBuilding", "TCDataSource")
            Call clsDataAccessFunctions.CommitTrans(lbBoolTrans, "TCDataSource")
            SaveDcsRequirementBuilding = mlId
        Catch ex As Exception
            ' Callers tell failure from success by this -1; on success the result is the new key.
            SaveDcsRequirementBuilding = -1
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DcsReqBuilding", "SaveDcsRequirementBuilding", ex.Message)
            Call clsDataAccessFunctions.RollBackTrans(lbBoolTrans, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills this object's fields from the row with the given key and returns no value of its own.
    ''' When nothing matches, only mlId is reset to 0 and the other fields keep their earlier
    ''' values, so callers check Id to know whether a row was found.
    ''' </summary>
    Public Function GetDcsRequiementById(ByVal PId As Long)
        Dim lsSql As New StringBuilder
        Dim lyDataSet As DataSet
        Try
            lsSql.Append("Select Id,ProposalID,BuArea,CoolingArea, CoolingVolume, VentiltionVolume,TotlRequirement From B_DcsReqBuilding ")
            lsSql.Append(" Where Id= ").Append(PId)
            lyDataSet = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)
            If lyDataSet.Tables(0).Rows.Count <> 0 Then
                Call Ini_DcsReqBuilding(lyDataSet.Tables(0).Rows(0))
            Else
                mlId = 0
            End If
        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DcsReqBuilding", "GetDcsRequiementById", ex.Message)
        Finally
            ' The data set is still Nothing here when GetData threw before assigning it.
            If Not lyDataSet Is Nothing Then
                lyDataSet.Dispose()
            End If
            lyDataSet = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each Object value from the row is converted implicitly on assignment, so a DBNull in any
    ''' column raises an exception. That exception is logged by the caller's catch, leaving the
    ''' fields partly filled. Friend access lets other classes in the assembly fill an object from
    ''' rows they fetched themselves, such as those from GetAllDcsRequiement.
    ''' </summary>
    Friend Sub Ini_DcsReqBuilding(ByVal pyDataRow As DataRow)
        Id = pyDataRow("Id")
        ProposalID = pyDataRow("ProposalID")
        BuArea = pyDataRow("BuArea")
        CoolingArea = pyDataRow("CoolingArea")
        CoolingVolume = pyDataRow("CoolingVolume")
        VentiltionVolume = pyDataRow("VentiltionVolume")
        TotlRequirement = pyDataRow("TotlRequirement")
    End Sub

    ''' <summary>
    ''' Returns every row of one proposal, or Nothing if the query failed and was logged.
    ''' </summary>
    Public Function GetAllDcsRequiement(ByVal miProposalID As Long) As DataSet
        Dim lsSql As New StringBuilder
        Dim lDS As DataSet

        Try
            lsSql.Append("Select Id,ProposalID, BuArea, CoolingArea, CoolingVolume, VentiltionVolume , TotlRequirement From B_DcsReqBuilding ")
            lsSql.Append(" Where ProposalId= ").Append(miProposalID)
            lDS = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)
            GetAllDcsRequiement = lDS
        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DcsReqBuilding", "GetAllDcsRequiement", ex.Message)
        Finally
            If Not lDS Is Nothing Then
                lDS.Dispose()
            End If
            lDS = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overwrites all columns of the row whose key equals Id, so Id must first come from a save or
    ''' a load. No transaction is opened here, unlike in the insert and delete methods, and a
    ''' failure is rethrown after logging.
    ''' </summary>
    Public Function UpdateDcsReqBuilding()
        Dim lsSQl As New StringBuilder
        Try
            lsSQl.Append(" UPDate B_DcsReqBuilding set  ").Append(" ProposalID  = ").Append(mlProposalID).Append(",").Append(" BuArea = ").Append(BuArea.ToString(CultureInfo.InvariantCulture)).Append(",").Append(" CoolingArea = ").Append(CoolingArea.ToString(CultureInfo.InvariantCulture)).Append(",").Append(" CoolingVolume = ").Append(CoolingVolume.ToString(CultureInfo.InvariantCulture)).Append(",").Append(" VentiltionVolume  = ").Append(VentiltionVolume.ToString(CultureInfo.InvariantCulture)).Append(",").Append(" TotlRequirement = ").Append(TotlRequirement.ToString(CultureInfo.InvariantCulture))
            lsSQl.Append(" where Id  = ").Append(Id)
            clsDataAccessFunctions.UpdateData(lsSQl.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DcsReqBuilding", "UpdateDcsReqBuilding", ex.Message)
            Throw ex
        Finally
            lsSQl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs in a transaction that is rolled back on error. The error is logged but not rethrown, so
    ''' the caller gets no signal that the delete failed.
    ''' </summary>
    Public Function DeleteByID(ByVal Iid As Long)
        Dim lbBoolTrans As Boolean
        Dim lsSQl As String
        Try
            lbBoolTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSQl = " Delete From B_DcsReqBuilding where ID = " & Iid
            clsDataAccessFunctions.DeleteData(lsSQl.ToString, "TCDataSource")
            Call clsDataAccessFunctions.CommitTrans(lbBoolTrans, "TCDataSource")
        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DcsReqBuilding", "DeleteByID", ex.Message)
            Call clsDataAccessFunctions.RollBackTrans(lbBoolTrans, "TCDataSource")
        Finally
            lsSQl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as DeleteByID but is keyed on ProposalID, so one call can remove
    ''' zero, one or many rows.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miPoposalId As Long)
        Dim lbBoolTrans As Boolean
        Dim lsSQl As String
        Try
            lbBoolTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSQl = " Delete From B_DcsReqBuilding where ProposalID = " & miPoposalId
            clsDataAccessFunctions.DeleteData(lsSQl.ToString, "TCDataSource")
            Call clsDataAccessFunctions.CommitTrans(lbBoolTrans, "TCDataSource")
        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DcsReqBuilding", "DeleteByProposalID", ex.Message)
            Call clsDataAccessFunctions.RollBackTrans(lbBoolTrans, "TCDataSource")
        Finally
            lsSQl = Nothing
        End Try
    End Function
End Class
