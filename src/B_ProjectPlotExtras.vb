' Holds one row of the B_ProjectPlotExtras table as a set of private fields and moves that row to
' and from the database using SQL text built with StringBuilder. Save inserts every field except
' the ID as a new row, Update rewrites the same fields on the rows matching the current PlotID,
' and DeleteByProposalID removes all rows for a given plot. GetExtraPlotDetails loads the first
' row for a plot into the fields through Ini_ExtraPlotDetails, while GetPlotExtras returns
' matching rows as a DataSet, filtered by colony, proposal or plot according to enColumnType. The
' fields are the only shared state: callers set PlotID and the other properties before Save or
' Update, or call GetExtraPlotDetails first to fill them. Database calls use the TCDataSource
' connection name, except that GetExtraPlotDetails can be given another one.
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions


Public Class B_ProjectPlotExtras

#Region "Enumerations"
    ''' <summary>
    ''' Chooses which column GetPlotExtras filters on. Only 1, 2 and 3 are defined, so any other
    ''' integer cast to this type matches no branch there, and the query runs with no filter.
    ''' </summary>
    Public Enum enColumnType
        ProposalId = 1
        ColonyId = 2
        PlotId = 3
    End Enum
#End Region

#Region "Class Variables"
    ''' <summary>
    ''' Set only by Save, from the result of AddData, or by Ini_ExtraPlotDetails, from the ID
    ''' column. Neither Save nor Update writes it to the table.
    ''' </summary>
    Private miID As Integer
    ''' <summary>
    ''' Key for Update's WHERE clause and the first value Save inserts. GetExtraPlotDetails sets it
    ''' to 0 when no row is found.
    ''' </summary>
    Private miPlotID As Integer
    Private miIsPlotUnderReservation As Integer
    ''' <summary>
    ''' String fields start as Nothing and are passed through GetQuote when written to SQL, while
    ''' numeric fields are appended as they are.
    ''' </summary>
    Private msNameofReservation As String
    Private msReservationType As String
    Private msReservationArea As String
    Private miIsReservationBoundTallies As Integer
    Private miIsPlotNotInPossesion As Integer
    Private miIsPhysicallyTally As Integer
    Private miIsPlotBoundriesTally As Integer
    Private miNoOfTreesOnSite As Integer
    Private miNoOfTreesAffected As Integer
    Private miIsAnyExistingStructure As Integer
    Private miNoOfExistingStructures As Integer
    Private miIsStructAreaTalliesDrwg As Integer
    Private msStructuresDemolished As String
    Private miIsHighTensionLocMatchDrwg As Integer
    Private miIsDrwgTallyDPRemark As Integer
    Private miIsOccupantTenentsTallies As Integer
    Private miIsTreesShownCorrectly As Integer
    Private miIsReqRoadFrmCenterOfLane As Integer
    Private miNoOfRccColumn As Integer
    ''' <summary>
    ''' Double fields are appended with StringBuilder's default number formatting in both Save and
    ''' Update.
    ''' </summary>
    Private mdSizeofFootingforColumn As Double
    Private mdSizeofFootingforBasement As Double
    ''' <summary>
    ''' These three flags are Short, unlike the other Integer flags, so Ini_ExtraPlotDetails
    ''' converts their columns to Short.
    ''' </summary>
    Private miIsPropHeritage As Short
    Private msHeritageRemarks As String
    Private miIsPropForest As Short
    Private msForestFull As String
    Private msForestPart As String
    Private miIsPropKharland As Short
    Private msIsKharlandFull As String
    Private msIsKharlandPart As String
    Private miIsReservationAreaTally As Integer
    Private miIsProposedChangeInFlowNalla As Integer
    Private miIsPropTaxDocSubmitted As Integer
    Private miIsPlotPartlyInReservation As Integer
    Private miIsShiftingOfreservationReq As Integer
    ''' <summary>
    ''' Inserted as the last value by Save but set before IsShiftingOfreservationReq by Update.
    ''' Update names each column, so the order there does not matter.
    ''' </summary>
    Private mdRearSide As Double

#End Region


#Region "Class Property Declarations"
    ''' <summary>
    ''' Each property below only stores or returns its field, with no checks. Assigning through a
    ''' property therefore has the same effect as writing the field directly, which
    ''' Ini_ExtraPlotDetails relies on.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal Value As Integer)
            miID = Value
        End Set

    End Property

    Public Property PlotID() As Integer
        Get
            Return miPlotID
        End Get
        Set(ByVal Value As Integer)
            miPlotID = Value
        End Set

    End Property

    Public Property IsPlotUnderReservation() As Integer
        Get
            Return miIsPlotUnderReservation
        End Get
        Set(ByVal Value As Integer)
            miIsPlotUnderReservation = Value
        End Set

    End Property

    Public Property NameofReservation() As String
        Get
            Return msNameofReservation
        End Get
        Set(ByVal Value As String)
            msNameofReservation = Value
        End Set

    End Property

    Public Property ReservationType() As String
        Get
            Return msReservationType
        End Get
        Set(ByVal Value As String)
            msReservationType = Value
        End Set

    End Property

    Public Property ReservationArea() As String
        Get
            Return msReservationArea
        End Get
        Set(ByVal Value As String)
            msReservationArea = Value
        End Set

    End Property

    Public Property IsReservationBoundTallies() As Integer
        Get
            Return miIsReservationBoundTallies
        End Get
        Set(ByVal Value As Integer)
            miIsReservationBoundTallies = Value
        End Set

    End Property
    Public Property IsPlotNotInPossesion() As Integer
        Get
            Return miIsPlotNotInPossesion
        End Get
        Set(ByVal Value As Integer)
            miIsPlotNotInPossesion = Value
        End Set

    End Property

    Public Property IsPhysicallyTally() As Integer
        Get
            Return miIsPhysicallyTally
        End Get
        Set(ByVal Value As Integer)
            miIsPhysicallyTally = Value
        End Set

    End Property

    Public Property IsPlotBoundriesTally() As Integer
        Get
            Return miIsPlotBoundriesTally
        End Get
        Set(ByVal Value As Integer)
            miIsPlotBoundriesTally = Value
        End Set

    End Property
    Public Property NoOfTreesOnSite() As Integer
        Get
            Return miNoOfTreesOnSite
        End Get
        Set(ByVal Value As Integer)
            miNoOfTreesOnSite = Value
        End Set

    End Property

    Public Property NoOfTreesAffected() As Integer
        Get
            Return miNoOfTreesAffected
        End Get
        Set(ByVal Value As Integer)
            miNoOfTreesAffected = Value
        End Set

    End Property

    Public Property IsAnyExistingStructure() As Integer
        Get
            Return miIsAnyExistingStructure
        End Get
        Set(ByVal Value As Integer)
            miIsAnyExistingStructure = Value
        End Set

    End Property

    Public Property NoOfExistingStructures() As Integer
        Get
            Return miNoOfExistingStructures
        End Get
        Set(ByVal Value As Integer)
            miNoOfExistingStructures = Value
        End Set

    End Property
    Public Property IsStructAreaTalliesDrwg() As Integer
        Get
            Return miIsStructAreaTalliesDrwg
        End Get
        Set(ByVal Value As Integer)
            miIsStructAreaTalliesDrwg = Value
        End Set

    End Property
    Public Property StructuresDemolished() As String
        Get
            Return msStructuresDemolished
        End Get
        Set(ByVal Value As String)
            msStructuresDemolished = Value
        End Set

    End Property

    Public Property IsHighTensionLocMatchDrwg() As Integer
        Get
            Return miIsHighTensionLocMatchDrwg
        End Get
        Set(ByVal Value As Integer)
            miIsHighTensionLocMatchDrwg = Value
        End Set

    End Property

    Public Property IsDrwgTallyDPRemark() As Integer
        Get
            Return miIsDrwgTallyDPRemark
        End Get
        Set(ByVal Value As Integer)
            miIsDrwgTallyDPRemark = Value
        End Set

    End Property
    Public Property IsOccupantTenentsTallies() As Integer
        Get
            Return miIsOccupantTenentsTallies
        End Get
        Set(ByVal Value As Integer)
            miIsOccupantTenentsTallies = Value
        End Set

    End Property

    Public Property IsTreesShownCorrectly() As Integer
        Get
            Return miIsTreesShownCorrectly
        End Get
        Set(ByVal Value As Integer)
            miIsTreesShownCorrectly = Value
        End Set

    End Property

    Public Property IsReqRoadFrmCenterOfLane() As Integer
        Get
            Return miIsReqRoadFrmCenterOfLane
        End Get
        Set(ByVal Value As Integer)
            miIsReqRoadFrmCenterOfLane = Value
        End Set

    End Property

    Public Property NoOfRccColumn() As Integer
        Get
            Return miNoOfRccColumn
        End Get
        Set(ByVal Value As Integer)
            miNoOfRccColumn = Value
        End Set

    End Property

    Public Property SizeofFootingforColumn() As Double
        Get
            Return mdSizeofFootingforColumn
        End Get
        Set(ByVal Value As Double)
            mdSizeofFootingforColumn = Value
        End Set

    End Property

    Public Property SizeofFootingforBasement() As Double
        Get
            Return mdSizeofFootingforBasement
        End Get
        Set(ByVal Value As Double)
            mdSizeofFootingforBasement = Value
        End Set

    End Property
    Public Property IsPropHeritage() As Short
        Get
            Return miIsPropHeritage
        End Get
        Set(ByVal Value As Short)
            miIsPropHeritage = Value
        End Set

    End Property
    Public Property HeritageRemarks() As String
        Get
            Return msHeritageRemarks
        End Get
        Set(ByVal Value As String)
            msHeritageRemarks = Value
        End Set

    End Property
    Public Property IsPropForest() As Short
        Get
            Return miIsPropForest
        End Get
        Set(ByVal Value As Short)
            miIsPropForest = Value
        End Set

    End Property
    Public Property ForestFull() As String
        Get
            Return msForestFull
        End Get
        Set(ByVal Value As String)
            msForestFull = Value
        End Set

    End Property
    Public Property ForestPart() As String
        Get
            Return msForestPart
        End Get
        Set(ByVal Value As String)
            msForestPart = Value
        End Set

    End Property
    Public Property IsPropKharland() As Short
        Get
            Return miIsPropKharland
        End Get
        Set(ByVal Value As Short)
            miIsPropKharland = Value
        End Set

    End Property
    Public Property IsKharlandFull() As String
        Get
            Return msIsKharlandFull
        End Get
        Set(ByVal Value As String)
            msIsKharlandFull = Value
        End Set

    End Property
    Public Property IsKharlandPart() As String
        Get
            Return msIsKharlandPart
        End Get
        Set(ByVal Value As String)
            msIsKharlandPart = Value
        End Set

    End Property
    Public Property IsReservationAreaTally() As Integer
        Get
            Return miIsReservationAreaTally
        End Get
        Set(ByVal Value As Integer)
            miIsReservationAreaTally = Value
        End Set

    End Property

    Public Property IsProposedChangeInFlowNalla() As Integer
        Get
            Return miIsProposedChangeInFlowNalla
        End Get
        Set(ByVal Value As Integer)
            miIsProposedChangeInFlowNalla = Value
        End Set

    End Property

    Public Property IsPropTaxDocSubmitted() As Integer
        Get
            Return miIsPropTaxDocSubmitted
        End Get
        Set(ByVal Value As Integer)
            miIsPropTaxDocSubmitted = Value
        End Set

    End Property

    Public Property IsPlotPartlyInReservation() As Integer
        Get
            Return miIsPlotPartlyInReservation
        End Get
        Set(ByVal Value As Integer)
            miIsPlotPartlyInReservation = Value
        End Set

    End Property
    Public Property IsShiftingOfreservationReq() As Integer
        Get
            Return miIsShiftingOfreservationReq
        End Get
        Set(ByVal Value As Integer)
            miIsShiftingOfreservationReq = Value
        End Set

    End Property
    Public Property RearSide() As Double
        Get
            Return mdRearSide
        End Get
        Set(ByVal Value As Double)
            mdRearSide = Value
        End Set

    End Property

#End Region

#Region "Class Methods"

    ''' <summary>
    ''' Inserts the current field values as a new row inside a transaction and returns miID on
    ''' success or -1 on any exception. The function has no declared type, so it returns Object. It
    ''' does not check whether a row for this PlotID already exists.
    ''' </summary>
    Public Function Save()
        ' Stays False until BeginTrans returns, so an exception while the SQL is still being built
        ' reaches RollBackTrans with False.
        Dim lbTransStarted As Boolean
        Dim lsSql As New StringBuilder

        Try
            ' The column list and the Values list both hold 37 entries in the same order, PlotID
            ' through RearSide. Adding or moving a column means editing both lists at matching
            ' positions. For example, the fifteenth column, StructuresDemolished, pairs with the
            ' fifteenth value, GetQuote(msStructuresDemolished, False).
            lsSql.Append(" Insert Into B_ProjectPlotExtras ") _
                .Append(" ( PlotID,IsPlotUnderReservation,NameofReservation,ReservationType,ReservationArea,") _
                .Append(" IsReservationBoundTallies,IsPlotNotInPossesion,IsPhysicallyTally,IsPlotBoundriesTally, ") _
                .Append(" NoOfTreesOnSite,NoOfTreesAffected,isAnyExistingStructure,NoOfExistingStructures, ") _
                .Append(" IsStructAreaTalliesDrwg,StructuresDemolished,IsHighTensionLocMatchDrwg,IsDrwgTallyDPRemark,") _
                .Append(" IsOccupantTenentsTallies,IsTreesShownCorrectly,IsReqRoadFrmCenterOfLane,NoOfRccColumn,") _
                .Append(" SizeofFootingforColumn,SizeofFootingforBasement,IsPropHeritage,HeritageRemarks,IsPropForest,") _
                .Append(" ForestFull,ForestPart,IsPropKharland,IsKharlandFull,IsKharlandPart,IsReservationAreaTally,") _
                .Append(" IsProposedChangeInFlowNalla,IsPropTaxDocSubmitted,IsPlotPartlyInReservation,IsShiftingOfreservationReq,RearSide)") _
                .Append(" Values (").Append(miPlotID).Append(",") _
                .Append(miIsPlotUnderReservation).Append(",") _
                .Append(GetQuote(msNameofReservation, False)).Append(",") _
                .Append(GetQuote(msReservationType, False)).Append(",") _
                .Append(GetQuote(msReservationArea, False)).Append(",") _
                .Append(miIsReservationBoundTallies).Append(",") _
                .Append(miIsPlotNotInPossesion).Append(",") _
                .Append(miIsPhysicallyTally).Append(",") _
                .Append(miIsPlotBoundriesTally).Append(",") _
                .Append(miNoOfTreesOnSite).Append(",") _
                .Append(miNoOfTreesAffected).Append(",") _
                .Append(miIsAnyExistingStructure).Append(",") _
                .Append(miNoOfExistingStructures).Append(",") _
                .Append(miIsStructAreaTalliesDrwg).Append(",") _
                .Append(GetQuote(msStructuresDemolished, False)).Append(",") _
                .Append(miIsHighTensionLocMatchDrwg).Append(",") _
                .Append(miIsDrwgTallyDPRemark).Append(",") _
                .Append(miIsOccupantTenentsTallies).Append(",") _
                .Append(miIsTreesShownCorrectly).Append(",") _
                .Append(miIsReqRoadFrmCenterOfLane).Append(",") _
                .Append(miNoOfRccColumn).Append(",") _
                .Append(mdSizeofFootingforColumn).Append(",") _
                .Append(mdSizeofFootingforBasement).Append(",") _
                .Append(miIsPropHeritage).Append(",") _
                .Append(GetQuote(msHeritageRemarks, False)).Append(",") _
                .Append(miIsPropForest).Append(",") _
                .Append(GetQuote(msForestFull, False)).Append(",") _
                .Append(GetQuote(msForestPart, False)).Append(",") _
                .Append(miIsPropKharland).Append(",") _
                .Append(GetQuote(msIsKharlandFull, False)).Append(",") _
                .Append(GetQuote(msIsKharlandPart, False)).Append(",") _
                .Append(miIsReservationAreaTally).Append(",") _
                .Append(miIsProposedChangeInFlowNalla).Append(",") _
                .Append(miIsPropTaxDocSubmitted).Append(",") _
                .Append(miIsPlotPartlyInReservation).Append(",") _
                .Append(miIsShiftingOfreservationReq).Append(",") _
                .Append(mdRearSide).Append(")")

            ' The flag returned here goes to both CommitTrans and RollBackTrans, so each of them
            ' acts on the same begin result.
            lbTransStarted = BeginTrans("TCDataSource")
            ' The value from AddData is the new row's ID; Save returns it and PlotID is kept.
            miID = AddData(lsSql.ToString, "Into B_ProjectPlotExtras", "TCDataSource", Nothing)
            ' Reached only if AddData returned without throwing. An exception skips the commit and
            ' goes to the rollback in Catch.
            CommitTrans(lbTransStarted, "TCDataSource")

            ' The return passes through Finally, which only drops the StringBuilder reference.
            Return miID

        Catch loError As Exception
            ' Assigning the function name sets the return value to -1. Execution then continues
            ' through the logging and rollback lines and leaves after Finally with that value, so
            ' callers test for -1 rather than catching an exception.
            Save = -1
            ' The log entry carries the method label SaveSiteInformation, not Save, which matters
            ' when searching the error log.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Into B_ProjectPlotExtras", "SaveSiteInformation", loError.Message)
            ' Runs after logging, so a failure inside RollBackTrans would escape Save without the
            ' -1 being returned.
            RollBackTrans(lbTransStarted, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try

    End Function


    ''' <summary>
    ''' The parameter miPlotID hides the field of the same name, so inside this method it means the
    ''' argument, and the field is reached only through Me. The function has no declared type and no
    ''' Return, so it yields Nothing. Callers read the loaded values through the properties instead.
    ''' </summary>
    Public Function GetExtraPlotDetails(ByVal miPlotID As Integer, Optional ByVal psDataSource As String = "TCDataSource")

        Dim lsSql As New StringBuilder
        Dim loDataSet As DataSet

        Try
            ' This column list must include every column Ini_ExtraPlotDetails reads by name. If
            ' one is dropped here, loading the row fails and the exception is logged below.
            lsSql.Append(" Select ID,PlotID,IsPlotUnderReservation,NameofReservation,ReservationType,ReservationArea, ") _
                .Append(" IsReservationBoundTallies,IsPlotNotInPossesion,IsPhysicallyTally,IsPlotBoundriesTally, ") _
                .Append(" NoOfTreesOnSite,NoOfTreesAffected,isAnyExistingStructure,NoOfExistingStructures, ") _
                .Append(" IsStructAreaTalliesDrwg,StructuresDemolished,IsHighTensionLocMatchDrwg,IsDrwgTallyDPRemark,") _
                .Append(" IsOccupantTenentsTallies,IsTreesShownCorrectly,IsReqRoadFrmCenterOfLane,NoOfRccColumn, ") _
                .Append(" SizeofFootingforColumn,SizeofFootingforBasement,IsPropHeritage,HeritageRemarks,IsPropForest,") _
                .Append(" ForestFull,ForestPart,IsPropKharland,IsKharlandFull,IsKharlandPart,IsReservationAreaTally, ") _
                .Append(" IsProposedChangeInFlowNalla,IsPropTaxDocSubmitted,IsPlotPartlyInReservation,IsShiftingOfreservationReq,RearSide ") _
                .Append(" From  B_ProjectPlotExtras ") _
                .Append(" Where PlotID = ").Append(miPlotID)

            ' The empty second argument and the Nothing arguments are passed as they are to
            ' GetData. Only psDataSource varies between callers, and it defaults to TCDataSource.
            loDataSet = GetData(lsSql.ToString, "", Nothing, psDataSource, Nothing)

            ' The Integer row count is converted to Boolean, so any nonzero count is True. When
            ' several rows share the PlotID, only the first row returned is loaded.
            If loDataSet.Tables(0).Rows.Count Then
                Ini_ExtraPlotDetails(loDataSet.Tables(0).Rows(0))
            Else
                ' Me is needed here to reach the field rather than the parameter. PlotID = 0 then
                ' tells callers that nothing was found, while every other field keeps whatever
                ' value it held before the call.
                Me.miPlotID = 0
            End If

        Catch loError As Exception
            ' The exception is logged and not rethrown, so after a failure callers see the fields
            ' as they were left, possibly partly filled by Ini_ExtraPlotDetails.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ExtraPlotDetails", "GetExtraPlotDetails", loError.Message)
        Finally
            ' If GetData threw, loDataSet is still Nothing, and this check avoids calling Dispose
            ' on it.
            If Not loDataSet Is Nothing Then loDataSet.Dispose()
            loDataSet = Nothing
            lsSql = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Copies one DataRow into the fields through the properties, looking up each column by name.
    ''' The row must contain all 38 columns in the select list of GetExtraPlotDetails. Friend limits
    ''' callers to this assembly.
    ''' </summary>
    Friend Sub Ini_ExtraPlotDetails(ByVal pyDataRow As DataRow)

        ' Each DataRow item is an Object that is converted implicitly to the property's type. A
        ' database null in any column cannot convert to Integer, Double or String this way, so it
        ' throws, and the rows must have values in every column.
        ID = pyDataRow("ID")
        PlotID = pyDataRow("PlotID")
        IsPlotUnderReservation = pyDataRow("IsPlotUnderReservation")
        NameofReservation = pyDataRow("NameofReservation")
        ReservationType = pyDataRow("ReservationType")
        ReservationArea = pyDataRow("ReservationArea")
        IsReservationBoundTallies = pyDataRow("IsReservationBoundTallies")
        IsPlotNotInPossesion = (pyDataRow("IsPlotNotInPossesion"))
        IsPhysicallyTally = pyDataRow("IsPhysicallyTally")
        IsPlotBoundriesTally = pyDataRow("IsPlotBoundriesTally")
        NoOfTreesOnSite = pyDataRow("NoOfTreesOnSite")
        NoOfTreesAffected = pyDataRow("NoOfTreesAffected")
        IsAnyExistingStructure = pyDataRow("IsAnyExistingStructure")
        NoOfExistingStructures = pyDataRow("NoOfExistingStructures")
        IsStructAreaTalliesDrwg = pyDataRow("IsStructAreaTalliesDrwg")
        StructuresDemolished = pyDataRow("StructuresDemolished")
        IsHighTensionLocMatchDrwg = pyDataRow("IsHighTensionLocMatchDrwg")
        IsDrwgTallyDPRemark = pyDataRow("IsDrwgTallyDPRemark")
        IsOccupantTenentsTallies = pyDataRow("IsOccupantTenentsTallies")
        IsTreesShownCorrectly = pyDataRow("IsTreesShownCorrectly")
        IsReqRoadFrmCenterOfLane = pyDataRow("IsReqRoadFrmCenterOfLane")
        NoOfRccColumn = pyDataRow("NoOfRccColumn")
        SizeofFootingforColumn = pyDataRow("SizeofFootingforColumn")
        SizeofFootingforBasement = pyDataRow("SizeofFootingforBasement")
        ' The Short properties narrow the column value, so a value outside the Short range, -32768
        ' to 32767, raises an overflow during the conversion.
        IsPropHeritage = pyDataRow("IsPropHeritage")
        HeritageRemarks = pyDataRow("HeritageRemarks")
        IsPropForest = pyDataRow("IsPropForest")
        ForestFull = pyDataRow("ForestFull")
        ForestPart = pyDataRow("ForestPart")
        IsPropKharland = pyDataRow("IsPropKharland")
        IsKharlandFull = pyDataRow("IsKharlandFull")
        IsKharlandPart = pyDataRow("IsKharlandPart")
        IsReservationAreaTally = pyDataRow("IsReservationAreaTally")
        IsProposedChangeInFlowNalla = pyDataRow("IsProposedChangeInFlowNalla")
        IsPropTaxDocSubmitted = pyDataRow("IsPropTaxDocSubmitted")
        IsPlotPartlyInReservation = pyDataRow("IsPlotPartlyInReservation")
        IsShiftingOfreservationReq = pyDataRow("IsShiftingOfreservationReq")
        RearSide = pyDataRow("RearSide")

    End Sub
    ''' <summary>
    ''' Rewrites all data columns on the rows whose PlotID equals the current PlotID field. The
    ''' function returns Nothing on success and rethrows on failure, unlike Save and
    ''' DeleteByProposalID, which report failure without throwing.
    ''' </summary>
    Public Function Update()

        Dim lsSql As New StringBuilder

        Try
            ' ID and PlotID are not in the SET list, so neither changes. The last five values are
            ' read through their properties rather than their fields, which gives the same values
            ' because the getters only return the fields.
            lsSql.Append(" Update B_ProjectPlotExtras set  ") _
                    .Append(" IsPlotUnderReservation =").Append(miIsPlotUnderReservation).Append(",") _
                    .Append(" NameofReservation  = ").Append(GetQuote(msNameofReservation, False)).Append(",") _
                    .Append(" ReservationType  =	 ").Append(GetQuote(msReservationType, False)).Append(",") _
                    .Append(" ReservationArea  = ").Append(GetQuote(msReservationArea, False)).Append(",") _
                    .Append(" IsReservationBoundTallies 	= ").Append(miIsReservationBoundTallies).Append(",") _
                    .Append(" IsPlotNotInPossesion 	= ").Append(miIsPlotNotInPossesion).Append(",") _
                    .Append(" IsPhysicallyTally  = ").Append(miIsPhysicallyTally).Append(",") _
                    .Append(" IsPlotBoundriesTally  =").Append(miIsPlotBoundriesTally).Append(",") _
                    .Append(" NoOfTreesOnSite  =").Append(miNoOfTreesOnSite).Append(",") _
                    .Append(" NoOfTreesAffected  = ").Append(miNoOfTreesAffected).Append(",") _
                    .Append(" IsAnyExistingStructure 	= ").Append(miIsAnyExistingStructure).Append(",") _
                    .Append(" NoOfExistingStructures  = ").Append(miNoOfExistingStructures).Append(",") _
                    .Append(" IsStructAreaTalliesDrwg  = ").Append(miIsStructAreaTalliesDrwg).Append(",") _
                    .Append(" StructuresDemolished  = ").Append(GetQuote(msStructuresDemolished, False)).Append(",") _
                    .Append(" IsHighTensionLocMatchDrwg  = ").Append(miIsHighTensionLocMatchDrwg).Append(",") _
                    .Append(" IsDrwgTallyDPRemark  = ").Append(miIsDrwgTallyDPRemark).Append(",") _
                    .Append(" IsOccupantTenentsTallies  = ").Append(miIsOccupantTenentsTallies).Append(",") _
                    .Append(" IsTreesShownCorrectly  = ").Append(miIsTreesShownCorrectly).Append(",") _
                    .Append(" IsReqRoadFrmCenterOfLane  = ").Append(miIsReqRoadFrmCenterOfLane).Append(",") _
                    .Append(" NoOfRccColumn  =").Append(miNoOfRccColumn).Append(",") _
                    .Append(" SizeofFootingforColumn 	= ").Append(mdSizeofFootingforColumn).Append(",") _
                    .Append(" SizeofFootingforBasement  = ").Append(mdSizeofFootingforBasement).Append(",") _
                    .Append(" IsPropHeritage  = ").Append(miIsPropHeritage).Append(",") _
                    .Append(" HeritageRemarks 	= ").Append(GetQuote(msHeritageRemarks, False)).Append(",") _
                    .Append(" IsPropForest 	= ").Append(miIsPropForest).Append(",") _
                    .Append(" ForestFull  	= ").Append(GetQuote(msForestFull, False)).Append(",") _
                    .Append(" ForestPart  	= ").Append(GetQuote(msForestPart, False)).Append(",") _
                    .Append(" IsPropKharland  	= ").Append(miIsPropKharland).Append(",") _
                    .Append(" IsKharlandFull   	= ").Append(GetQuote(msIsKharlandFull, False)).Append(",") _
                    .Append(" IsKharlandPart   	= ").Append(GetQuote(msIsKharlandPart, False)).Append(",") _
                    .Append(" IsReservationAreaTally   	= ").Append(IsReservationAreaTally).Append(",") _
                    .Append(" IsProposedChangeInFlowNalla   	= ").Append(IsProposedChangeInFlowNalla).Append(",") _
                    .Append(" IsPropTaxDocSubmitted   	= ").Append(IsPropTaxDocSubmitted).Append(",") _
                    .Append(" IsPlotPartlyInReservation   	= ").Append(IsPlotPartlyInReservation).Append(",") _
                    .Append(" RearSide   	= ").Append(mdRearSide).Append(",") _
                    .Append(" IsShiftingOfreservationReq   	= ").Append(IsShiftingOfreservationReq)
            ' Matches on the field, so every row with that PlotID is rewritten. If PlotID was left
            ' at 0 by a failed GetExtraPlotDetails, only rows whose PlotID is 0 are touched.
            lsSql.Append(" where PlotID   = ").Append(miPlotID)
            ' Runs without BeginTrans and CommitTrans, unlike Save and DeleteByProposalID, so no
            ' transaction wraps this update from here.
            UpdateData(lsSql.ToString, "TCDataSource", Nothing)

            Return Nothing

        Catch loError As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectPlotExtras", "Update", loError.Message)
            ' The exception is rethrown after logging, so the caller must handle it. Finally still
            ' runs before it propagates.
            Throw loError
        Finally
            lsSql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deletes every row whose PlotID equals the argument, whatever the method's name suggests. The
    ''' parameter hides the miPlotID field, so the field is neither used nor changed. The method
    ''' returns Nothing in every case.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miPlotID As Integer)

        Dim lbTransStarted As Boolean
        Dim lsSql As String

        Try
            lbTransStarted = BeginTrans("TCDataSource")
            ' For example, an argument of 12 gives " Delete From B_ProjectPlotExtras where PlotID
            ' = 12". Calling ToString on a String returns that same text.
            lsSql = " Delete From B_ProjectPlotExtras where PlotID = " & miPlotID
            DeleteData(lsSql.ToString, "TCDataSource", Nothing)
            ' The commit is reached only if DeleteData did not throw. Deleting zero rows is not
            ' treated as an error here.
            CommitTrans(lbTransStarted, "TCDataSource")

            Return Nothing

        Catch loError As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectPlotExtras", "DeleteByID", loError.Message)
            ' The failure is logged under the label DeleteByID and then rolled back, and it is not
            ' rethrown, so callers cannot tell success from failure by the return value.
            RollBackTrans(lbTransStarted, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Returns rows of the extras table joined to B_Colony_Plots and filtered by the column piType
    ''' selects. It returns Nothing if the query throws, because the exception is logged and the
    ''' return value is never assigned.
    ''' </summary>
    Public Function GetPlotExtras(ByVal piType As B_ProjectPlotExtras.enColumnType, ByVal piId As Integer) As DataSet

        Dim lsSql As New StringBuilder
        Dim loDataSet As DataSet

        Try
            ' The inner join leaves out extras rows whose PlotID has no row in B_Colony_Plots,
            ' even when filtering by PlotId. The constant condition 1 = 1 lets each optional
            ' filter below start with And.
            lsSql.Append(" Select PE.ID,PE.PlotID,PE.IsPlotUnderReservation,PE.NameofReservation,PE.ReservationType,") _
                .Append(" PE.ReservationArea,PE.IsReservationBoundTallies,PE.IsPlotNotInPossesion,PE.IsPhysicallyTally, ") _
                .Append(" PE.IsPlotBoundriesTally,PE.NoOfTreesOnSite,PE.NoOfTreesAffected,PE.isAnyExistingStructure,") _
                .Append(" PE.NoOfExistingStructures,PE.IsStructAreaTalliesDrwg,PE.StructuresDemolished,") _
                .Append(" PE.IsHighTensionLocMatchDrwg,PE.IsDrwgTallyDPRemark,PE.IsOccupantTenentsTallies, ") _
                .Append(" PE.IsTreesShownCorrectly,PE.IsReqRoadFrmCenterOfLane,PE.NoOfRccColumn,PE.SizeofFootingforColumn,") _
                .Append(" PE.SizeofFootingforBasement,PE.IsPropHeritage,PE.HeritageRemarks,PE.IsPropForest,PE.ForestFull,") _
                .Append(" PE.ForestPart,PE.IsPropKharland,PE.IsKharlandFull,PE.IsKharlandPart,PE.IsReservationAreaTally,") _
                .Append(" PE.IsProposedChangeInFlowNalla,PE.IsPropTaxDocSubmitted,PE.IsPlotPartlyInReservation,PE.IsShiftingOfreservationReq,PE.RearSide ") _
                .Append(" From  B_ProjectPlotExtras PE ") _
                .Append(" Inner Join B_Colony_Plots CP On CP.PlotID=PE.PlotID ") _
                .Append(" Where 1 = 1 ")

            ' The ColonyId and ProposalId filters test columns of the plot, CP.
            If piType = enColumnType.ColonyId Then
                ' For piType = ColonyId and piId = 7, this appends " And CP.ColonyId=7".
                lsSql.Append(" And CP.ColonyId=").Append(piId)
            ElseIf piType = enColumnType.ProposalId Then
                lsSql.Append(" And CP.ProposalId=").Append(piId)
            ElseIf piType = enColumnType.PlotId Then
                ' Only this branch tests the extras table itself. If piType matches none of the
                ' three branches, no condition is added and every joined row is returned.
                lsSql.Append(" And PE.PlotID=").Append(piId)
            End If


            loDataSet = GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)
            ' Assigning the function name sets the value returned after the Try block ends.
            GetPlotExtras = loDataSet

        Catch loError As Exception
            ' The log entry reuses the labels B_ExtraPlotDetails and GetExtraPlotDetails, so
            ' failures here appear in the log under those names, not GetPlotExtras.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ExtraPlotDetails", "GetExtraPlotDetails", loError.Message)
        Finally
            If Not loDataSet Is Nothing Then loDataSet.Dispose()
            loDataSet = Nothing
            lsSql = Nothing
        End Try

    End Function

#End Region

End Class
