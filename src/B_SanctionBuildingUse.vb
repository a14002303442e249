' Maps one row of the B_SanctionBuildingUse table onto private fields and public properties. It
' builds SQL text from those fields to insert, update, read and delete rows, using the shared
' data-access helpers on the "TCDataSource" connection. Callers fill the properties and call
' SaveSanctionBuildingUse, which stores the returned key in BuildingUseId. UpdateBuildingDetails
' then needs both BuildingId and BuildingUseId set, either by that save or by GetBuildingUseById,
' which copies a row into the fields through Ini_BuildingUse. The remaining methods return a
' DataSet or a count for a building or proposal, or delete a building's rows, without changing the
' object's fields. Each method catches its own exceptions and logs them through ErrorLog.
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Public Class B_SanctionBuildingUse
#Region "Declarations"
    ''' <summary>
    ''' Row key. SaveSanctionBuildingUse fills it from AddData's result, and Ini_BuildingUse fills
    ''' it from a loaded row. The WHERE clause of UpdateBuildingDetails needs it.
    ''' </summary>
    Private mlBuildingUseId As Long
    ''' <summary>
    ''' Owning building key. It is written into inserts and into the update's WHERE clause.
    ''' GetBuildingUseById sets it to 0 when no row is loaded.
    ''' </summary>
    Private mlBuildingId As Long
    ''' <summary>
    ''' Both enum fields are written to SQL as their integer values through CInt and read back with
    ''' CInt, so the database columns hold enum numbers.
    ''' </summary>
    Private menBuildingUse As clsEnums.enBuildingUse
    Private menBuildingSubUse As clsEnums.enBuildingSubUse
    Private mdIndividual_TerraceArea As Double
    Private mdTotal_TerraceArea As Double
    Private mdTotal_StaircaseArea As Double
    Private mdPaid_StaircaseArea As Double
    Private mdTotal_LiftArea As Double
    Private mdPaid_LiftArea As Double
    Private mdPaid_Passage As Double
    Private mdTotal_Passage As Double
    Private mdLiftMachineRoomArea As Double
    ''' <summary>
    ''' Count-like values such as tenements, balconies, flowerbeds and cupboards are stored as
    ''' Double and converted with CDbl like the area fields; WCNo is the only Integer.
    ''' </summary>
    Private mdNo_Of_Tenements As Double
    Private mdBalcony_Area As Double
    Private miWCNo As Integer
    Private mdEnclosed_Balcony_Area As Double
    Private mdTotal_Balcony_Area As Double
    Private mdAHU_Area As Double
    Private mdFSI As Double
    Private mdBLDG_BUA As Double
    Private mdBLDG_EXISTINGFSI As Double
    Private mdBLDG_ACTUALPROPFSI As Double
    Private mdNoOfBalcony As Double
    Private mdNoOfFlowerbeds As Double
    Private mdNoOfCupboards As Double
    ''' <summary>
    ''' Floor count is held as text. It is the only value passed through GetQuote in inserts and
    ''' updates, and Ini_BuildingUse reads it back with CStr.
    ''' </summary>
    Private msNO_OF_FLOORS As String
#End Region

#Region "Properties"

    Public Property BuildingUseId() As Long
        Get
            Return mlBuildingUseId
        End Get
        Set(ByVal Value As Long)
            mlBuildingUseId = Value
        End Set
    End Property

    Public Property BuildingId() As Long
        Get
            Return mlBuildingId
        End Get
        Set(ByVal Value As Long)
            mlBuildingId = Value
        End Set
    End Property

    Public Property BuildingUse() As clsEnums.enBuildingUse
        Get
            Return menBuildingUse
        End Get
        Set(ByVal Value As clsEnums.enBuildingUse)
            menBuildingUse = Value
        End Set
    End Property

    Public Property BuildingSubUse() As clsEnums.enBuildingSubUse
        Get
            Return menBuildingSubUse
        End Get
        Set(ByVal Value As clsEnums.enBuildingSubUse)
            menBuildingSubUse = Value
        End Set
    End Property

    Public Property Individual_TerraceArea() As Double
        Get
            Return mdIndividual_TerraceArea
        End Get
        Set(ByVal Value As Double)
            mdIndividual_TerraceArea = Value
        End Set
    End Property

    Public Property Total_TerraceArea() As Double
        Get
            Return mdTotal_TerraceArea
        End Get
        Set(ByVal Value As Double)
            mdTotal_TerraceArea = Value
        End Set
    End Property

    Public Property Total_StaircaseArea() As Double
        Get
            Return mdTotal_StaircaseArea
        End Get
        Set(ByVal Value As Double)
            mdTotal_StaircaseArea = Value
        End Set
    End Property

    Public Property Paid_StaircaseArea() As Double
        Get
            Return mdPaid_StaircaseArea
        End Get
        Set(ByVal Value As Double)
            mdPaid_StaircaseArea = Value
        End Set
    End Property

    Public Property Total_LiftArea() As Double
        Get
            Return mdTotal_LiftArea
        End Get
        Set(ByVal Value As Double)
            mdTotal_LiftArea = Value
        End Set
    End Property

    Public Property Paid_Passage() As Double
        Get
            Return mdPaid_Passage
        End Get
        Set(ByVal Value As Double)
            mdPaid_Passage = Value
        End Set
    End Property

    Public Property Total_Passage() As Double
        Get
            Return mdTotal_Passage
        End Get
        Set(ByVal Value As Double)
            mdTotal_Passage = Value
        End Set
    End Property

    Public Property LiftMachineRoomArea() As Double
        Get
            Return mdLiftMachineRoomArea
        End Get
        Set(ByVal Value As Double)
            mdLiftMachineRoomArea = Value
        End Set
    End Property

    Public Property AHU_Area() As Double
        Get
            Return mdAHU_Area
        End Get
        Set(ByVal Value As Double)
            mdAHU_Area = Value
        End Set
    End Property

    Public Property Enclosed_Balcony_Area() As Double
        Get
            Return mdEnclosed_Balcony_Area
        End Get
        Set(ByVal Value As Double)
            mdEnclosed_Balcony_Area = Value
        End Set
    End Property

    Public Property Total_Balcony_Area() As Double
        Get
            Return mdTotal_Balcony_Area
        End Get
        Set(ByVal Value As Double)
            mdTotal_Balcony_Area = Value
        End Set
    End Property

    Public Property No_Of_Tenements() As Double
        Get
            Return mdNo_Of_Tenements
        End Get
        Set(ByVal Value As Double)
            mdNo_Of_Tenements = Value
        End Set
    End Property

    Public Property Balcony_Area() As Double
        Get
            Return mdBalcony_Area
        End Get
        Set(ByVal Value As Double)
            mdBalcony_Area = Value
        End Set
    End Property

    Public Property FSI() As Double
        Get
            Return mdFSI
        End Get
        Set(ByVal Value As Double)
            mdFSI = Value
        End Set
    End Property

    Public Property Paid_LiftArea() As Double
        Get
            Return mdPaid_LiftArea
        End Get
        Set(ByVal Value As Double)
            mdPaid_LiftArea = Value
        End Set
    End Property
    Public Property WCNo() As Integer
        Get
            Return miWCNo
        End Get
        Set(ByVal Value As Integer)
            miWCNo = Value
        End Set
    End Property
    Public Property BLDG_BUA() As Double
        Get
            Return mdBLDG_BUA
        End Get
        Set(ByVal Value As Double)
            mdBLDG_BUA = Value
        End Set
    End Property
    Public Property BLDG_EXISTINGFSI() As Double
        Get
            Return mdBLDG_EXISTINGFSI
        End Get
        Set(ByVal Value As Double)
            mdBLDG_EXISTINGFSI = Value
        End Set
    End Property
    Public Property BLDG_ACTUALPROPFSI() As Double
        Get
            Return mdBLDG_ACTUALPROPFSI
        End Get
        Set(ByVal Value As Double)
            mdBLDG_ACTUALPROPFSI = Value
        End Set
    End Property
    Public Property NoOfBalcony() As Double
        Get
            Return mdNoOfBalcony
        End Get
        Set(ByVal Value As Double)
            mdNoOfBalcony = Value
        End Set
    End Property
    Public Property NoOfFlowerbeds() As Double
        Get
            Return mdNoOfFlowerbeds
        End Get
        Set(ByVal Value As Double)
            mdNoOfFlowerbeds = Value
        End Set
    End Property
    Public Property NoOfCupboards() As Double
        Get
            Return mdNoOfCupboards
        End Get
        Set(ByVal Value As Double)
            mdNoOfCupboards = Value
        End Set
    End Property


    Public Property NO_OF_FLOORS() As String
        Get
            Return msNO_OF_FLOORS
        End Get
        Set(ByVal Value As String)
            msNO_OF_FLOORS = Value
        End Set
    End Property
#End Region
#Region "Methods"

    ''' <summary>
    ''' Inserts a new row from the current fields and returns AddData's result, which is also kept
    ''' in BuildingUseId, or -1 if anything throws. The function declares no return type, so callers
    ''' receive an Object boxing either the Long key or the Integer -1.
    ''' </summary>
    Public Function SaveSanctionBuildingUse()
        Dim mblnTrans As Boolean
        Dim loStrBuilder As New StringBuilder
        Dim loValueStrBuilder As New StringBuilder
        Try
            With loStrBuilder
                .Append("Insert Into B_SanctionBuildingUse ")
                ' The column list names 26 columns, and the values appended below follow exactly
                ' this order, so any column added or moved here must be mirrored in the values
                ' section. BuildingUseId is not inserted; it comes back from AddData.
                .Append(" (BuildingId,BuildingUse, BuildingSubUse, ")
                .Append(" Individual_TerraceArea, Total_TerraceArea, Total_StaircaseArea,  ")
                .Append(" Paid_StaircaseArea, Total_LiftArea, Paid_Passage, Total_Passage, LiftMachineRoomArea,  ")
                .Append(" AHU_Area, Enclosed_Balcony_Area, Total_Balcony_Area, No_Of_Tenements, Balcony_Area, ")
                .Append(" FSI, Paid_LiftArea,WCNo, BLDG_BUA, BLDG_EXISTINGFSI, BLDG_ACTUALPROPFSI, NoOfBalcony, NoOfFlowerbeds ,NoOfCupboards, NO_OF_FLOORS ) ")
                .Append(" Values (")

                .Append(mlBuildingId & ",")
                .Append(CInt(menBuildingUse) & ",")
                ' This reads the sub-use through the BuildingSubUse property, which returns the
                ' same backing field the other lines use directly.
                .Append(CInt(BuildingSubUse) & ",")

                .Append(mdIndividual_TerraceArea & ",")
                .Append(mdTotal_TerraceArea & ",")
                .Append(mdTotal_StaircaseArea & ",")
                .Append(mdPaid_StaircaseArea & ",")
                .Append(mdTotal_LiftArea & ",")
                .Append(mdPaid_Passage & ",")
                .Append(mdTotal_Passage & ",")
                .Append(mdLiftMachineRoomArea & ",")
                .Append(mdAHU_Area & ",")
                .Append(mdEnclosed_Balcony_Area & ",")
                .Append(mdTotal_Balcony_Area & ",")
                .Append(mdNo_Of_Tenements & ",")
                .Append(mdBalcony_Area & ",")
                .Append(mdFSI & ",")
                .Append(mdPaid_LiftArea & ",")
                .Append(miWCNo & ",")
                .Append(mdBLDG_BUA & ",")
                .Append(mdBLDG_EXISTINGFSI & ",")
                .Append(mdBLDG_ACTUALPROPFSI & ",")
                .Append(mdNoOfBalcony & ",")
                .Append(mdNoOfFlowerbeds & ",")
                .Append(mdNoOfCupboards & ",")
                ' The last value has no trailing comma. Only the floor text goes through GetQuote;
                ' every other value is concatenated as a bare number.
                .Append(GetQuote(msNO_OF_FLOORS, False))
                .Append(")")

            End With

            ' The flag returned by BeginTrans is passed to both CommitTrans and RollBackTrans, so
            ' the same value governs commit on success and rollback in the catch. It is still
            ' False if BeginTrans itself throws.
            mblnTrans = BeginTrans("TCDataSource")
            ' The key is stored before the commit, so after a successful call the object already
            ' carries the key that UpdateBuildingDetails needs.
            mlBuildingUseId = AddData(loStrBuilder.ToString(), "B_SanctionBuildingUse", "TCDataSource", Nothing)
            CommitTrans(mblnTrans, "TCDataSource")
            Return mlBuildingUseId
        Catch ex As Exception
            Dim strError As String
            strError = ex.Message
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildingUse", "SaveSanctionBuildingUse", strError)
            RollBackTrans(mblnTrans, "TCDataSource")
            ' Failure returns -1 instead of rethrowing. BuildingUseId may still hold AddData's
            ' result if the commit step was the part that threw, so callers should test the return
            ' value rather than the property.
            Return -1
        Finally
            loStrBuilder = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Rewrites every stored column except the two keys, for the row matching both BuildingId and
    ''' BuildingUseId. If either key does not match, no row changes and this code raises no error.
    ''' No transaction is opened here. Failures are logged and rethrown, and on success the function
    ''' returns Nothing because it has no Return.
    ''' </summary>
    Public Function UpdateBuildingDetails()
        Dim loSqlStr As New StringBuilder
        Try
            With loSqlStr
                .Append(" UPDate B_SanctionBuildingUse set  ")
                .Append(" BuildingUse = ").Append(CInt(menBuildingUse)).Append(",")
                .Append(" BuildingSubUse = ").Append(CInt(menBuildingSubUse)).Append(",")
                .Append(" Individual_TerraceArea = ").Append(mdIndividual_TerraceArea).Append(",")
                .Append(" Total_TerraceArea = ").Append(mdTotal_TerraceArea).Append(",")
                .Append(" Total_StaircaseArea = ").Append(mdTotal_StaircaseArea).Append(",")
                .Append(" Paid_StaircaseArea = ").Append(mdPaid_StaircaseArea).Append(",")
                .Append(" Total_LiftArea = ").Append(mdTotal_LiftArea).Append(",")
                .Append(" Paid_Passage = ").Append(mdPaid_Passage).Append(",")
                .Append(" Total_Passage = ").Append(mdTotal_Passage).Append(",")
                .Append(" LiftMachineRoomArea = ").Append(mdLiftMachineRoomArea).Append(",")
                .Append(" AHU_Area = ").Append(mdAHU_Area).Append(",")
                .Append(" Enclosed_Balcony_Area = ").Append(mdEnclosed_Balcony_Area).Append(",")
                .Append(" Total_Balcony_Area = ").Append(mdTotal_Balcony_Area).Append(",")
                .Append(" No_Of_Tenements = ").Append(mdNo_Of_Tenements).Append(",")
                .Append(" Balcony_Area = ").Append(mdBalcony_Area).Append(",")
                .Append(" FSI = ").Append(mdFSI).Append(",")
                .Append(" Paid_LiftArea = ").Append(mdPaid_LiftArea).Append(",")
                .Append(" BLDG_BUA = ").Append(mdBLDG_BUA).Append(",")
                .Append(" BLDG_EXISTINGFSI = ").Append(mdBLDG_EXISTINGFSI).Append(",")
                .Append(" BLDG_ACTUALPROPFSI = ").Append(mdBLDG_ACTUALPROPFSI).Append(",")
                .Append(" NoOfBalcony  = ").Append(mdNoOfBalcony).Append(",")
                .Append(" NoOfFlowerbeds   = ").Append(mdNoOfFlowerbeds).Append(",")
                .Append(" NoOfCupboards = ").Append(mdNoOfCupboards).Append(",")
                .Append(" NO_OF_FLOORS = ").Append(GetQuote(msNO_OF_FLOORS, False)).Append(",")
                ' WCNo is the last assignment and carries no comma, so a new column must go before
                ' it with its own trailing comma.
                .Append(" WCNo = ").Append(miWCNo)
                ' Filtering on both keys limits the update to one use row of this building.
                .Append(" where BuildingId = ").Append(mlBuildingId)
                .Append(" And BuildingUseId = ").Append(mlBuildingUseId)

            End With
            UpdateData(loSqlStr.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildingUse", "UpdateBuildingUse", ex.Message)
            Throw ex
        Finally
            loSqlStr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every use row of one building, with the same columns Ini_BuildingUse expects. On an
    ''' exception it logs and the function returns Nothing, so callers must check the result before
    ''' reading Tables(0).
    ''' </summary>
    Public Function GetSantionBuildingUse(ByVal plBuildingId As Long) As DataSet
        Dim loSqlStr As New StringBuilder
        Try
            With loSqlStr
                .Append(" Select ")
                .Append(" BuildingId, BuildingUseId, BuildingUse, BuildingSubUse, ")
                .Append(" Individual_TerraceArea, Total_TerraceArea, Total_StaircaseArea,  ")
                .Append(" Paid_StaircaseArea, Total_LiftArea, Paid_Passage, Total_Passage, LiftMachineRoomArea,  ")
                .Append(" AHU_Area, Enclosed_Balcony_Area, Total_Balcony_Area, No_Of_Tenements,Balcony_Area,  ")
                .Append(" FSI, Paid_LiftArea, WCNo, BLDG_BUA, BLDG_EXISTINGFSI, BLDG_ACTUALPROPFSI, ")
                .Append(" NoOfBalcony, NoOfFlowerbeds, NoOfCupboards, NO_OF_FLOORS ")
                .Append(" From B_SanctionBuildingUse  ")
                .Append(" WHERE  BuildingId = ").Append(plBuildingId)
            End With
            Return GetData(loSqlStr.ToString, "", Nothing, "TCDataSource", Nothing)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildingUse", "GetSantionBuildingUse", ex.Message)

        Finally
            loSqlStr = Nothing
        End Try

    End Function
   
    ''' <summary>
    ''' Loads one use row into this object. Afterwards BuildingId = 0 means no row matched or the
    ''' load failed. In that case the other fields may hold earlier or partly loaded values.
    ''' </summary>
    Public Function GetBuildingUseById(ByVal plBuildingUseId As Long)
        Dim lodstBuildingUse As DataSet
        Dim loSqlStr As New StringBuilder
        Try
            With loSqlStr
                .Append(" Select ")
                .Append(" BuildingId, BuildingUseId, BuildingUse, BuildingSubUse, ")
                .Append(" Individual_TerraceArea, Total_TerraceArea, Total_StaircaseArea,  ")
                .Append(" Paid_StaircaseArea, Total_LiftArea, Paid_Passage, Total_Passage, LiftMachineRoomArea,  ")
                .Append(" AHU_Area, Enclosed_Balcony_Area, Total_Balcony_Area, No_Of_Tenements,Balcony_Area,  ")
                .Append(" FSI, Paid_LiftArea, WCNo, BLDG_BUA, BLDG_EXISTINGFSI, BLDG_ACTUALPROPFSI, ")
                .Append(" NoOfBalcony, NoOfFlowerbeds, NoOfCupboards, NO_OF_FLOORS ")
                .Append(" From B_SanctionBuildingUse  ")
                .Append(" WHERE  BuildingUseId = ").Append(plBuildingUseId)
            End With
            ' If more than one row matched, only the first is copied into the object.
            lodstBuildingUse = GetData(loSqlStr.ToString, "", Nothing, "TCDataSource", Nothing)
            If lodstBuildingUse.Tables(0).Rows.Count <> 0 Then
                Call Ini_BuildingUse(lodstBuildingUse.Tables(0).Rows(0))
            Else
                mlBuildingId = 0
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildingUse", "GetBuildingUseById", ex.Message)
            ' Failures from GetData, and any DBNull or bad value hitting a conversion inside
            ' Ini_BuildingUse, end up here and are logged.
            mlBuildingId = 0
        Finally
            loSqlStr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies one DataRow into the fields through the properties, so the row's column names must
    ''' match the SELECT lists above. A missing column throws ArgumentException, and a DBNull in any
    ''' converted column throws InvalidCastException; either one leaves the fields assigned before
    ''' it already changed. Friend access lets other classes in the same assembly use it on rows
    ''' such as those from GetSantionBuildingUse.
    ''' </summary>
    Friend Sub Ini_BuildingUse(ByVal pyDataRow As DataRow)
        ' Both key columns are assigned without an explicit conversion and rely on an implicit
        ' late-bound conversion to Long.
        BuildingId = pyDataRow("BuildingId")
        BuildingUseId = pyDataRow("BuildingUseId")
        ' The row value goes through CInt and is then converted to the enum type on assignment.
        BuildingUse = CInt(pyDataRow("BuildingUse"))
        BuildingSubUse = CInt(pyDataRow("BuildingSubUse"))
        Individual_TerraceArea = CDbl(pyDataRow("Individual_TerraceArea"))
        Total_TerraceArea = CDbl(pyDataRow("Total_TerraceArea"))
        Total_StaircaseArea = CDbl(pyDataRow("Total_StaircaseArea"))
        Paid_StaircaseArea = CDbl(pyDataRow("Paid_StaircaseArea"))
        Total_LiftArea = CDbl(pyDataRow("Total_LiftArea"))
        Paid_Passage = CDbl(pyDataRow("Paid_Passage"))
        Total_Passage = CDbl(pyDataRow("Total_Passage"))
        LiftMachineRoomArea = CDbl(pyDataRow("LiftMachineRoomArea"))
        AHU_Area = CDbl(pyDataRow("AHU_Area"))
        Enclosed_Balcony_Area = CDbl(pyDataRow("Enclosed_Balcony_Area"))
        Total_Balcony_Area = CDbl(pyDataRow("Total_Balcony_Area"))
        No_Of_Tenements = CDbl(pyDataRow("No_Of_Tenements"))
        Balcony_Area = CDbl(pyDataRow("Balcony_Area"))
        FSI = CDbl(pyDataRow("FSI"))
        Paid_LiftArea = CDbl(pyDataRow("Paid_LiftArea"))
        WCNo = CInt(pyDataRow("WCNo"))
        BLDG_BUA = CDbl(pyDataRow("BLDG_BUA"))
        BLDG_EXISTINGFSI = CDbl(pyDataRow("BLDG_EXISTINGFSI"))
        BLDG_ACTUALPROPFSI = CDbl(pyDataRow("BLDG_ACTUALPROPFSI"))
        NoOfBalcony = CDbl(pyDataRow("NoOfBalcony"))
        NoOfFlowerbeds = CDbl(pyDataRow("NoOfFlowerbeds"))
        NoOfCupboards = CDbl(pyDataRow("NoOfCupboards"))
        NO_OF_FLOORS = CStr(pyDataRow("NO_OF_FLOORS"))
    End Sub
    ''' <summary>
    ''' Deletes every use row of the given building, not one use by its id, inside its own
    ''' transaction. Errors are logged and rolled back without rethrowing. The function returns
    ''' Nothing in every case, so the result cannot show whether the delete worked.
    ''' </summary>
    Public Function DeleteBuildingUse(ByVal plBuldingID As Long)
        Dim mblnTrans As Boolean
        Dim lsSQL As String
        Try
            mblnTrans = BeginTrans("TCDataSource")
            lsSQL = "Delete From B_SanctionBuildingUse where BuildingId = " & plBuldingID
            DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(mblnTrans, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildingUse", "DeleteBuildingUse", ex.Message)
            RollBackTrans(mblnTrans, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Totals building-use rows across the plots of one proposal by joining plots to buildings to
    ''' uses. Each result row covers one distinct BuildingUse, BuildingSubUse, building name,
    ''' BuildingId and No_Of_Floors. For example, two rows of building 7 with the same use, sub-use
    ''' and floors and Total_TerraceArea of 40 and 60 become one row with 100. Paid_Passage,
    ''' AHU_Area, Balcony_Area, Paid_LiftArea, WCNo and No_Of_Tenements are not returned.
    ''' </summary>
    Public Function GetBuildingUseByPlotId(ByVal plProposalId As Long, Optional ByVal plPlotId As Long = 0, Optional ByVal penIsCheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As DataSet
        Dim lodsBuildingUse As DataSet
        Dim lsSQL As String
        Try
            lsSQL = "Select BuildingUse,BuildingSubUse, BU.BuildingId, SB.Name , No_Of_Floors, " & _
                "SUM(Individual_TerraceArea) as Individual_TerraceArea," & _
                "SUM(Total_TerraceArea) as Total_TerraceArea," & _
                "SUM(Total_StaircaseArea) as Total_StaircaseArea," & _
                "SUM(Paid_StaircaseArea) as Paid_StaircaseArea," & _
                "SUM(Total_LiftArea) as Total_LiftArea," & _
                "SUM(Total_Balcony_Area) as Total_Balcony_Area," & _
                "SUM(FSI) as FSI, " & _
                "SUM(BLDG_BUA) as BLDG_BUA, " & _
                "SUM(BLDG_EXISTINGFSI) as BLDG_EXISTINGFSI, " & _
                "SUM(BLDG_ACTUALPROPFSI) as BLDG_ACTUALPROPFSI, " & _
                "SUM(NoOfBalcony) as NoOfBalcony , " & _
                "SUM(NoOfFlowerbeds) as NoOfFlowerbeds, " & _
                "SUM(NoOfCupboards) as NoOfCupboards, " & _
                "SUM(Enclosed_Balcony_Area) as Enclosed_Balcony_Area , " & _
                "SUM(LiftMachineRoomArea) as LiftMachineRoomArea, " & _
                "SUM(Total_Passage) as Total_Passage " & _
            "From B_SanctionPlots SP " & _
            "Inner Join B_SanctionBuildings SB On SB.PlotId=SP.PlotId " & _
            "Inner Join B_SanctionBuildingUse BU on BU.BuildingId=SB.BuildingId " & _
            "Where 1=1 "
            ' The base WHERE clause is "1=1", so every filter can be appended with a leading AND.
            lsSQL = lsSQL & " And SP.ProposalId=" & plProposalId
            ' A plot id of 0 or less, including the default, keeps all plots of the proposal.
            If plPlotId > 0 Then
                lsSQL = lsSQL & " And SP.PlotId=" & plPlotId
            End If
            ' None is never sent as a filter value; it falls back to PlotDetails, so omitting the
            ' argument and passing PlotDetails produce the same query.
            If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                lsSQL = lsSQL & " AND  IsCheckBy =" & penIsCheckBy
            Else
                lsSQL = lsSQL & " AND  IsCheckBy =" & clsEnums.enPlotDetails.PlotDetails
            End If
            lsSQL = lsSQL + " Group By BuildingUse,BuildingSubUse,SB.Name,BU.BuildingId, No_Of_Floors "

            ' On an exception the function logs and returns Nothing.
            lodsBuildingUse = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            Return lodsBuildingUse
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildingUse", "GetBuildingUseByPlotId", ex.Message)
        Finally
             lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of a join that runs down through floors to units, so the result is a unit count
    ''' rather than a use count. A use with two floors of three units each adds 6. A use with no
    ''' floors, or floors with no units, adds nothing because the joins are inner joins.
    ''' </summary>
    Public Function GetBuildingUseCount(ByVal plProposalId As Long, Optional ByVal plBuildingUse As String = "", Optional ByVal penIsCheckBy As clsEnums.enPlotDetails = clsEnums.enPlotDetails.None) As Integer
        Dim lodsbuilding As DataSet
        Dim lsSQL As String
        Try
            lsSQL = "Select Count(BuildingUse) as counts " & _
            "From B_SanctionPlots SP " & _
            "Inner Join B_SanctionBuildings SB On SB.PlotId=SP.PlotId " & _
            "Inner Join B_SanctionBuildingUse BU on BU.BuildingId=SB.BuildingId " & _
            "Inner Join B_SanctionFloors SF On SF.BuildingUseId=BU.BuildingUseId " & _
            "Inner Join B_SanctionUnits SU On SU.FloorId=SF.FloorId " & _
            "Where 1=1 "
            lsSQL = lsSQL & " And SP.ProposalId=" & plProposalId
         
            ' The use filter is a comma-separated list. Each piece is trimmed and kept only if it
            ' parses as Long, so " 1, x,3" becomes "1,3" and yields IN (1,3).
            If Trim(plBuildingUse) <> "" Then
                Dim lsUseList As String = ""
                For Each lsUse As String In plBuildingUse.Split(","c)
                    Dim llUse As Long
                    If Long.TryParse(Trim(lsUse), llUse) Then
                        lsUseList = lsUseList & If(lsUseList = "", "", ",") & llUse
                    End If
                Next
                lsSQL = lsSQL & " And BU.BuildingUse IN (" & lsUseList & ")"
            End If

            ' The same fallback applies here: None becomes a PlotDetails filter.
            If penIsCheckBy <> clsEnums.enPlotDetails.None Then
                lsSQL = lsSQL & " AND  IsCheckBy =" & penIsCheckBy
            Else
                lsSQL = lsSQL & " AND  IsCheckBy =" & clsEnums.enPlotDetails.PlotDetails
            End If
            lodsbuilding = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            ' The aggregate returns one row, and its count is converted implicitly to Integer. On
            ' an exception the function returns 0, the Integer default, so a 0 can also come from
            ' a failure.
            Return lodsbuilding.Tables(0).Rows(0).Item("counts")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SanctionBuildingUse", "GetBuildingUseCount", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

#End Region
End Class
