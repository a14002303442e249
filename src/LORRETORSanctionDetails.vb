Imports System.Data.OleDb
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Text

''' <summary>
''' Holds one ELLANO_TemplateSanctions row in private fields, loads it by proposal, writes it back
''' through save(), checks whether a CCNo is in use, and copies sanction, floor and flat data from
''' one proposal to another.
''' </summary>
Public Class LORRETORSanctionDetails
#Region "Declarations"
    ''' <summary>
    ''' Connection name used only by UpdateSanctionDetails; every other database call here goes to
    ''' the TC data source, either through cTCDataSource or the literal "TCDataSource".
    ''' </summary>
    Private Const cDataSource As String = "DataSource"
    ''' <summary>
    ''' Takes its value from TCDataSource in the imported RALNETEC.DataAccess modules;
    ''' CreateSanctionDetails passes it to BeginTrans, AddData, CommitTrans and RollBackTrans.
    ''' </summary>
    Private Const cTCDataSource As String = TCDataSource
    ''' <summary>
    ''' Module name written to the error log by UpdateSanctionDetails; the other handlers pass the
    ''' same text as a literal.
    ''' </summary>
    Private Const cModuleName As String = "RALNETEC.BPAMS.FormTemplates"
    Private msCCNo As String
    Private msAutoDCRKey As String
    ''' <summary>
    ''' Zero marks an object with no stored row. save() inserts when this is 0 or less and updates
    ''' otherwise. GetSanctionDetailsRecord resets it to 0 when no row is found or the read fails.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Filled from and written to the NoOfSheet column (singular).
    ''' </summary>
    Private mlNoOfSheets As Long
    Private mdtCCDate As Date = #1/1/1900#
    Private mdCoverageArea As Double = 0
    Private mdBuildingHeight As Double = 0
    Private mdResidentialArea As Double = 0
    Private mdNonResidentialArea As Double = 0
    Private mdTenaments As Double = 0
    Private mdProfOffices As Double = 0
    Private mdShops As Double = 0
    Private mdOffices As Double = 0
    Private mdUnits As Double = 0
    Private mdTotalArea As Double = 0
    Private msAuthorityName As String
#End Region

#Region "public Properites"
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property CCNo() As String
        Get
            Return msCCNo
        End Get
        Set(ByVal Value As String)
            msCCNo = Value
        End Set
    End Property
    Public Property CCDate() As DateTime
        Get
            Return mdtCCDate
        End Get
        Set(ByVal Value As DateTime)
            mdtCCDate = Value
        End Set
    End Property
    Public Property CoverageArea() As Double
        Get
            Return mdCoverageArea
        End Get
        Set(ByVal Value As Double)
            mdCoverageArea = Value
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
    Public Property ResidentialArea() As Double
        Get
            Return mdResidentialArea
        End Get
        Set(ByVal Value As Double)
            mdResidentialArea = Value
        End Set
    End Property
    Public Property NonResidentialArea() As Double
        Get
            Return mdNonResidentialArea
        End Get
        Set(ByVal Value As Double)
            mdNonResidentialArea = Value
        End Set
    End Property
    Public Property Tenaments() As Double
        Get
            Return mdTenaments
        End Get
        Set(ByVal Value As Double)
            mdTenaments = Value
        End Set
    End Property
    Public Property ProfOffices() As Double
        Get
            Return mdProfOffices
        End Get
        Set(ByVal Value As Double)
            mdProfOffices = Value
        End Set
    End Property
    Public Property Shops() As Double
        Get
            Return mdShops
        End Get
        Set(ByVal Value As Double)
            mdShops = Value
        End Set
    End Property
    Public Property Offices() As Double
        Get
            Return mdOffices
        End Get
        Set(ByVal Value As Double)
            mdOffices = Value
        End Set
    End Property
    Public Property Units() As Double
        Get
            Return mdUnits
        End Get
        Set(ByVal Value As Double)
            mdUnits = Value
        End Set
    End Property
    Public Property TotalArea() As Double
        Get
            Return mdTotalArea
        End Get
        Set(ByVal Value As Double)
            mdTotalArea = Value
        End Set
    End Property
    Public Property AutoDCRKey() As String
        Get
            Return msAutoDCRKey
        End Get
        Set(ByVal Value As String)
            msAutoDCRKey = Value
        End Set
    End Property

    Public Property NoOfSheets() As Long
        Get
            Return mlNoOfSheets
        End Get
        Set(ByVal Value As Long)
            mlNoOfSheets = Value
        End Set
    End Property
    Public Property AuthorityName() As String
        Get
            Return msAuthorityName
        End Get
        Set(ByVal Value As String)
            msAuthorityName = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Builds a SELECT over the sixteen mapped columns, takes the WHERE clause from
    ''' GetSanctionDetailsSQLCondition and loads the first returned row into the fields through
    ''' Ini_LORRETORSacnctionDetails. The ParamArray lets callers pass the key inline:
    ''' GetSanctionDetailsRecord(1, 42) queries "... WHERE ProposalID = 42". Callers learn the
    ''' outcome from ProposalID afterwards, where 0 means nothing was loaded.
    ''' </summary>
    Public Function GetSanctionDetailsRecord(ByVal plFlag As Long, ByVal ParamArray pvFlagValue() As Object) As Object
        Dim lsSQLStmt As String
        Dim lyDataSet As DataSet
        Try
            'Execute SQL Query
            lsSQLStmt = "SELECT   ProposalID, CCNo, CCDate, CoverageArea, BuildingHeight, " & _
            vbCrLf & " ResidentialArea, NonResidentialArea, Tenaments, ProfOffices, Shops, " & _
            vbCrLf & " Offices, Units, TotalArea,AutoDCRKey,NoOfSheet, AuthorityName"
            ' Only flag 1 yields a condition. Any other flag leaves the WHERE empty, the query
            ' fails, and the catch below zeroes ProposalID.
            lsSQLStmt = lsSQLStmt & " FROM ELLANO_TemplateSanctions WHERE " & GetSanctionDetailsSQLCondition(plFlag, pvFlagValue)
            ' Reads through the connection named by the literal "TCDataSource", passed as the
            ' fourth argument with the two optional ones skipped.
            lyDataSet = GetData(lsSQLStmt, , , "TCDataSource")

            ' Only the first row is used, and any further rows with the same key are ignored. When
            ' there are no rows only ProposalID is reset, so the other fields keep whatever values
            ' they held before the call.
            If lyDataSet.Tables(0).Rows.Count > 0 Then
                Ini_LORRETORSacnctionDetails(lyDataSet.Tables(0).Rows(0))
            Else
                mlProposalID = 0
            End If
        Catch oExp As Exception
            ' Errors, including a failed conversion in Ini_LORRETORSacnctionDetails, are logged
            ' rather than rethrown. Zeroing ProposalID then makes a following save() take the
            ' insert path.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctionDetails", "GetSanctiondetails", oExp.Message)
            mlProposalID = 0
        Finally
            ' The DataSet is disposed in Finally, so it is released whether the query succeeded,
            ' returned nothing or threw.
            If lyDataSet IsNot Nothing Then
                lyDataSet.Dispose()
            End If
            lyDataSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Translates a flag into a WHERE fragment. Flag 1 takes the first element of the value array
    ''' as a Long, so flag 1 with {"42"} gives "ProposalID = 42". Any other flag matches no Case and
    ''' the function returns Nothing.
    ''' </summary>
    Private Function GetSanctionDetailsSQLCondition(ByVal plFlag As Long, ByVal pvFlagValue As Object) As String
        Select Case plFlag
            Case 1
                GetSanctionDetailsSQLCondition = "ProposalID = " & CLng(pvFlagValue(0))
        End Select
    End Function
    ''' <summary>
    ''' Copies each column of the row into the matching property by implicit conversion from Object.
    ''' A DBNull in any column raises an exception, and the properties assigned before it keep their
    ''' new values. The NoOfSheet column feeds NoOfSheets.
    ''' </summary>
    Friend Sub Ini_LORRETORSacnctionDetails(ByVal pyDataRow As DataRow)
        ProposalID = pyDataRow("ProposalID")
        CCNo = pyDataRow("CCNo")
        CCDate = pyDataRow("CCDate")
        CoverageArea = pyDataRow("CoverageArea")
        BuildingHeight = pyDataRow("BuildingHeight")
        ResidentialArea = pyDataRow("ResidentialArea")
        NonResidentialArea = pyDataRow("NonResidentialArea")
        Tenaments = pyDataRow("Tenaments")
        ProfOffices = pyDataRow("ProfOffices")
        Shops = pyDataRow("Shops")
        Offices = pyDataRow("Offices")
        Units = pyDataRow("Units")
        TotalArea = pyDataRow("TotalArea")
        AutoDCRKey = pyDataRow("AutoDCRKey")
        NoOfSheets = pyDataRow("NoOfSheet")
        AuthorityName = pyDataRow("AuthorityName")
    End Sub
    ''' <summary>
    ''' Rewrites every mapped column except ProposalID for the row whose ProposalID equals
    ''' mlProposalID, inside a transaction on the cDataSource connection. Text and date values go
    ''' through GetQuote, and numbers are appended directly to the statement.
    ''' </summary>
    Public Function UpdateSanctionDetails()
        Dim lsSQL As String
        Dim lbBeginTrans As Boolean
        Try
            ' The flag returned by BeginTrans is handed back to CommitTrans or RollBackTrans. The
            ' same connection name is passed to every call so they act on the transaction begun
            ' here.
            lbBeginTrans = BeginTrans(cDataSource)
            'Execute SQL Query 
            lsSQL = "UPDATE ELLANO_TemplateSanctions SET "
            lsSQL = lsSQL & " CCNo =  " & GetQuote(msCCNo)
            lsSQL = lsSQL & " , CCDate =  " & GetQuote(mdtCCDate)
            lsSQL = lsSQL & " , CoverageArea =  " & mdCoverageArea
            lsSQL = lsSQL & " , BuildingHeight =  " & mdBuildingHeight
            lsSQL = lsSQL & " , ResidentialArea =  " & mdResidentialArea
            lsSQL = lsSQL & " , NonResidentialArea =  " & mdNonResidentialArea
            lsSQL = lsSQL & " , Tenaments =  " & mdTenaments
            lsSQL = lsSQL & " , ProfOffices =  " & mdProfOffices
            lsSQL = lsSQL & " , Shops =  " & mdShops
            lsSQL = lsSQL & " , Offices =  " & mdOffices
            lsSQL = lsSQL & " , Units =  " & mdUnits
            lsSQL = lsSQL & " , TotalArea =  " & mdTotalArea
            lsSQL = lsSQL & " , AutoDCRKey =  " & GetQuote(msAutoDCRKey)
            lsSQL = lsSQL & " , NoOfSheet =  " & mlNoOfSheets
            lsSQL = lsSQL & " , AuthorityName =  " & GetQuote(msAuthorityName)

            ' The key comes from the field, so load or set ProposalID before calling. save() only
            ' routes here when it is above zero.
            lsSQL = lsSQL & " where ProposalID =" & mlProposalID
            UpdateData(lsSQL, cDataSource)
            CommitTrans(lbBeginTrans, cDataSource)
        Catch oExp As Exception
            ' Failure rolls back, logs under cModuleName and returns -1.
            RollBackTrans(lbBeginTrans, cDataSource)
            ErrorLog(Today, cModuleName, "LORRETORSanctionDetails", "UpdateSanctionDetails", oExp.Message)
            Return -1
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Inserts a new ELLANO_TemplateSanctions row from the fields inside a transaction on
    ''' cTCDataSource, writing mlProposalID as given into the ProposalID column. Returns the
    ''' ProposalID on success and -1 on any failure, and the catch writes no log entry.
    ''' </summary>
    Public Function CreateSanctionDetails()
        Dim lbBeginTrans As Boolean
        Dim lsSQL As String
        Try
            lbBeginTrans = BeginTrans(cTCDataSource)
            lsSQL = "INSERT INTO ELLANO_TemplateSanctions ( ProposalID, CCNo, CCDate, CoverageArea, BuildingHeight, " & _
                    vbCrLf & " ResidentialArea, NonResidentialArea, Tenaments, ProfOffices, Shops, " & _
                    vbCrLf & " Offices, Units, TotalArea,AutoDCRKey,NoOfSheet, AuthorityName "
            lsSQL = lsSQL & ")" & vbCrLf & "VALUES("
            ' ProposalID is the first value, matching its first place in the column list.
            lsSQL = lsSQL & mlProposalID & ", "
            ' Values are positional and must keep the order of the column list above: sixteen
            ' entries, ProposalID first and AuthorityName last. Adding a column means adding it in
            ' both places at the same position.
            lsSQL = lsSQL & GetQuote(msCCNo) & "," & GetQuote(mdtCCDate) & _
            vbCrLf & "," & mdCoverageArea & _
            "," & mdBuildingHeight & _
            "," & mdResidentialArea & "," & vbCrLf & mdNonResidentialArea & _
            "," & mdTenaments & "," & mdProfOffices & _
            "," & mdShops & "," & vbCrLf & mdOffices & _
            "," & mdUnits & "," & mdTotalArea & _
            "," & GetQuote(msAutoDCRKey) & "," & mlNoOfSheets & _
             "," & GetQuote(msAuthorityName)
            lsSQL = lsSQL & ")" & vbCrLf
            ' The table name is passed alongside the statement, and AddData's return value is not
            ' used here.
            AddData(lsSQL, "ELLANO_TemplateSanctions", cTCDataSource)
            CommitTrans(lbBeginTrans, cTCDataSource)
            Return mlProposalID
        Catch oExp As Exception
            RollBackTrans(lbBeginTrans, cTCDataSource)
            Return -1
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Chooses the write by ProposalID. With ProposalID 42 it updates the row keyed 42. With 0 (the
    ''' default, or after a failed load) or a negative value it inserts.
    ''' </summary>
    Public Function save()
        If mlProposalID > 0 Then
            Return UpdateSanctionDetails()
        Else
            Return CreateSanctionDetails()
        End If
    End Function
    ''' <summary>
    ''' Returns True when a row with this CCNo already exists and False when none does, so True
    ''' means the number is taken. On any error it also returns True, which makes callers treat the
    ''' number as unavailable.
    ''' </summary>
    Public Function CheckCCNoUnique(ByVal psCCNo As String) As Boolean
        Dim lsSQL As String
        Dim lyDataSet As DataSet
        Dim bStatus As Boolean = False
        Try
            ' Single quotes are doubled before the value goes into the literal, so A'1 becomes
            ' 'A''1'.
            lsSQL = "SELECT CCNo FROM ELLANO_TemplateSanctions WHERE CCNo='" & Replace(psCCNo, "'", "''") & "'"
            ' Queries the same "TCDataSource" connection that GetSanctionDetailsRecord reads from.
            lyDataSet = GetData(lsSQL, , , "TCDataSource")
            If lyDataSet.Tables(0).Rows.Count > 0 Then
                bStatus = True
            Else
                bStatus = False
            End If
            CheckCCNoUnique = bStatus
        Catch oExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctionDetails", "CheckCCNoUnique", oExp.Message)
            CheckCCNoUnique = True
        Finally
            If lyDataSet IsNot Nothing Then
                lyDataSet.Dispose()
            End If
            lyDataSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Hands the whole copy to the SaveSanctionDetails stored procedure, passing the old and new
    ''' proposal IDs in that order. Returns True once UpdateData completes. On an exception it logs
    ''' and falls off the end, so the Boolean result is False.
    ''' </summary>
    Public Function CopySanctionData(ByVal plOldProposalId As Long, ByVal plNewProposalId As Long) As Boolean
        Dim lsSQL As New StringBuilder
        Dim blnStatus As Boolean = False

        Try
            ' Both IDs are Longs appended as digits, so the EXEC text needs no quoting.
            lsSQL.Append(" EXEC SaveSanctionDetails ").Append(plOldProposalId).Append(",").Append(plNewProposalId)
            UpdateData(lsSQL.ToString, "TCDataSource")
            blnStatus = True
            Return blnStatus
        Catch oExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctionDetails", "CopySanctionData", oExp.Message)
            blnStatus = False
        End Try
    End Function
    ''' <summary>
    ''' Copies a proposal's sanction summary, its building floor and unit rows, and their flat rows
    ''' from the OldDBName database to newDBname, re-keying them for plNewProposalId. Both names are
    ''' used as prefixes in db..table references, and every statement goes through the TCDataSource
    ''' connection, so both databases must be reachable from it. Returns True only if at least one
    ''' unit row was copied.
    ''' </summary>
    Public Function CopySanctionDataFromDB(ByVal plOldProposalId As Long, ByVal plNewProposalId As Long, ByVal OldDBName As String, ByVal newDBname As String) As Boolean
        Dim lySanctionDataSet As DataSet
        Dim lsSQL As New StringBuilder
        Dim blnStatus As Boolean = False
        Dim llCopySanctonID As Integer
        Dim lsSQLSanctionDataInsert As String
        Dim lsSQLSanctionSelectUnitData As String
        Dim lsSQLSanctionUnitDataInsert As String
        Dim lsSQLSanctionFlatDataInsert As String
        Dim llPrevSanctionId As Integer
        Dim lUnitId As Integer
        Dim i, llFloorID, llNewParentFloorId As Integer
        ' Maps an old top-level UnitID to the key its copy received in the new database, so child
        ' rows can be pointed at the copied parent.
        Dim loParentFloorIds As New System.Collections.Generic.Dictionary(Of Integer, Integer)
        Try
            ' Copies the old proposal's ELLANO_PrevSanctionData rows, putting plNewProposalId in
            ' ProposalID and keeping every other listed column. The insert column list and the
            ' SELECT list are positional and must stay aligned.
            lsSQLSanctionDataInsert = "Insert Into " & newDBname & "..ELLANO_PrevSanctionData" & _
            "(ProposalID,CurrentActive,CreatedOn,LastModified,ConsideredMinAreaOfPlot,BuildingStructure,BuildingUseGroup,GrossPlotAreaMini,DeductionFromGrossPlotArea," & _
            "RoadAcquisitionArea,ExistingRoadArea,DPRoadArea,TransformerArea," & _
            "ReserveArea,NetGrossPlotArea,DeductionForNetGrossArea,ProposedIntRoadArea," & _
            "ProposedAccessRoadArea,AmenitySpace,OpenSpaceArea,NetPlotArea,AdditionToNetPlotArea," & _
            "RoadAcquisitionAreaNet,ExistingRoadAreaNet,DPRoadAreaNet,TransformerAreaNet,ReserveAreaNet," & _
            "ProposedIntRoadAreaNet,ProposedAccRoadAreaNet,AmenitySpaceNet,OpenSpaceAreaNet," & _
            "OtheLayoutIntArea,NetPAAdditions,PermissibleFSI,PermissibleFloorArea,ProposedFloorArea,TDRArea,TotalPermissibleFloorArea," & _
            "ExcessBalcony, ExistingFloorArea, SanctionArea, ConsumedFSI, " & _
            "ResidentailFSIArea, CommercialFSIArea, IndustrialFSIArea, " & _
            "SpecialUseFSIArea, ExistingFSIArea, ExcessBalconyFSIArea, PermissibleFSIArea, " & _
            "ProposedFSIArea, Status, ZoneName, TotalBuildUpArea, " & _
            "TOTALPARKING, RECHARGING_PIT, RoadWidth, AveragePlotWidth, " & _
            "AveragePlotDepth, Measuremap, FrontageArea, OpenParking, SetbackArea, " & _
            "PermCoverage, ExistingCoverage, PlotUseCode, PlotSubUseCode, " & _
            "PlotSubUse, TotalConstructedArea, LengthOfBuildWall,HeightOfBuildWall) " & _
            "Select " & plNewProposalId & ",CurrentActive,CreatedOn,LastModified,ConsideredMinAreaOfPlot,BuildingStructure,BuildingUseGroup,GrossPlotAreaMini,DeductionFromGrossPlotArea," & _
            "RoadAcquisitionArea,ExistingRoadArea,DPRoadArea,TransformerArea," & _
            "ReserveArea,NetGrossPlotArea,DeductionForNetGrossArea,ProposedIntRoadArea," & _
            "ProposedAccessRoadArea,AmenitySpace,OpenSpaceArea,NetPlotArea,AdditionToNetPlotArea," & _
            "RoadAcquisitionAreaNet,ExistingRoadAreaNet,DPRoadAreaNet,TransformerAreaNet,ReserveAreaNet," & _
            "ProposedIntRoadAreaNet,ProposedAccRoadAreaNet,AmenitySpaceNet,OpenSpaceAreaNet," & _
            "OtheLayoutIntArea,NetPAAdditions,PermissibleFSI,PermissibleFloorArea,ProposedFloorArea,TDRArea,TotalPermissibleFloorArea," & _
            "ExcessBalcony,ExistingFloorArea,SanctionArea,ConsumedFSI,ResidentailFSIArea,CommercialFSIArea,IndustrialFSIArea," & _
            "SpecialUseFSIArea,ExistingFSIArea,ExcessBalconyFSIArea,PermissibleFSIArea,ProposedFSIArea,Status,ZoneName," & _
            "TotalBuildUpArea,TOTALPARKING,RECHARGING_PIT,RoadWidth,AveragePlotWidth,AveragePlotDepth,Measuremap,FrontageArea,OpenParking," & _
            "SetbackArea,PermCoverage,ExistingCoverage,PlotUseCode,PlotSubUseCode,PlotSubUse,TotalConstructedArea,LengthOfBuildWall,HeightOfBuildWall " & _
            "From " & OldDBName & "..ELLANO_PrevSanctionData Where ProposalID=" & plOldProposalId

            ' The value AddData returns becomes the PrevSanctionID of every unit inserted below,
            ' so all copied units attach to this one summary row.
            llCopySanctonID = AddData(lsSQLSanctionDataInsert, "ELLANO_TemplateSanctions", "TCDataSource")

            ' Ordering by Isnull(ParentID,0) puts top-level units (ParentID null or 0) before any
            ' child. Each parent is therefore inserted and recorded in loParentFloorIds before its
            ' children look it up. Within a level, UnitID gives a stable order.
            lsSQLSanctionSelectUnitData = "Select UnitID, Isnull(ParentID,0) as ParentID, PS.PrevSanctionID " & _
                            "From " & OldDBName & "..ELLANO_SANCTIONBUILDINGFLR BL " & _
                            "Inner Join  " & OldDBName & "..ELLANO_PrevSanctionData PS On BL.PrevSanctionID=PS.PrevSanctionID " & _
                            "Where PS.ProposalId=" & plOldProposalId & " Order By Isnull(BL.ParentID,0), BL.UnitID"
            lySanctionDataSet = GetData(lsSQLSanctionSelectUnitData, , , "TCDataSource")
            ' With no unit rows nothing more is inserted and the method returns False, although
            ' the summary row above has already been added.
            If lySanctionDataSet.Tables(0).Rows.Count > 0 Then
                For i = 0 To lySanctionDataSet.Tables(0).Rows.Count - 1
                    llPrevSanctionId = lySanctionDataSet.Tables(0).Rows(i).Item("PrevSanctionID")
                    lUnitId = lySanctionDataSet.Tables(0).Rows(i).Item("UnitID")
                    ' Rows with a parent are children, whose new ParentID comes from the map. The
                    ' other rows are top-level units, and they fill the map.
                    If lySanctionDataSet.Tables(0).Rows(i).Item("ParentID") > 0 Then
                        ' If old parent unit 5 was copied as 91, a child with ParentID 5 is
                        ' inserted with ParentID 91. When the parent is not in the map,
                        ' TryGetValue sets llNewParentFloorId to 0 and that is written. Only
                        ' top-level units are added to the map, so a child whose parent is itself
                        ' a child also gets 0.
                        loParentFloorIds.TryGetValue(CInt(lySanctionDataSet.Tables(0).Rows(i).Item("ParentID")), llNewParentFloorId)
                        lsSQLSanctionUnitDataInsert = "Insert Into " & newDBname & "..ELLANO_SANCTIONBUILDINGFLR (PrevSanctionID,ParentID,UnitType,CreatedOn,LastModified,UnitName,NoOfPworks,Terrace,Staircase,Lift,Passage,Tenements,Coverage,BuildingHeight,ProposedCommercial,ProposedProfOffice,ProposedResi," & _
                   "ProposedIndustrial,ProposedSpecialUse,BalconyCommercial,BalconyResi,BalconyIndustrial,BalconySpecialUse,MarginFrontSide,MarginRearSide,MarginSide1,Marginside2,TotalPropArea," & _
                   "TotalCarpetArea,TotalBuildUpArea,TotalBalconyArea,UnitNo,BuildingUse,FloorNo,NameOfPWork,CertificateID,TotalTerraceArea,BuildingSubUse,TotalSlab,TotalStair,TotalLift,CoveredParkingArea,WcNo,SlabResi,SlabCommercial,SlabIndustrial,SlabSpecial,Proposed_Floors,Existing_Floors,WC_NO_Existing,ProposedUse,ExistingUse,PlinthId,CompletionId,OccupancyId,ExistingResi,ExistingCommercial,ExistingIndustrial,ExistingSpecialUse,ExistingProfOffice,BuildingUseCode,BuildingSubUseCode,ResiConstructArea,NonResiConstructArea )" & _
                   "Select " & llCopySanctonID & "," & llNewParentFloorId & _
                   ",UnitType,CreatedOn,LastModified,UnitName,NoOfPworks,Terrace,Staircase,Lift,Passage,Tenements,Coverage,BuildingHeight,ProposedCommercial,ProposedProfOffice,ProposedResi," & _
                   "ProposedIndustrial, ProposedSpecialUse, BalconyCommercial, BalconyResi, BalconyIndustrial, BalconySpecialUse, MarginFrontSide, MarginRearSide, MarginSide1, Marginside2, TotalPropArea, " & _
                   "TotalCarpetArea, TotalBuildUpArea, TotalBalconyArea, UnitNo, BuildingUse, " & _
                   "FloorNo, NameOfPWork, CertificateID, TotalTerraceArea, " & _
                   "BuildingSubUse, TotalSlab, TotalStair, TotalLift, CoveredParkingArea, WcNo, SlabResi, SlabCommercial, " & _
                   "SlabIndustrial, SlabSpecial, Proposed_Floors, Existing_Floors, WC_NO_Existing, " & _
                   "ProposedUse, ExistingUse, PlinthId, CompletionId, OccupancyId, ExistingResi, ExistingCommercial, ExistingIndustrial, ExistingSpecialUse, ExistingProfOffice, BuildingUseCode, BuildingSubUseCode,ResiConstructArea,NonResiConstructArea From " & OldDBName & "..ELLANO_SANCTIONBUILDINGFLR Where PrevSanctionID=" & llPrevSanctionId & " And UnitID=" & lUnitId
                        ' llFloorID now holds the copied unit's new key and is used straight away
                        ' as the UnitID of its flats.
                        llFloorID = AddData(lsSQLSanctionUnitDataInsert, "ELLANO_SANCTIONBUILDINGFLR", "TCDataSource")

                        lsSQLSanctionFlatDataInsert = ""
                        ' Insert BP Flats Data
                        lsSQLSanctionFlatDataInsert = "Insert Into " & newDBname & "..BP_FlatDetails (ProposalId,BuildingName,FloorName,FlatNo,ProposedArea,CarpetArea,BuildUpArea,BalconyArea,Flag,FlatType,CertificateID,TerraceArea,UnitID )" & _
                      "Select " & plNewProposalId & ",BuildingName,FloorName,FlatNo,ProposedArea,CarpetArea,BuildUpArea,BalconyArea,Flag,FlatType,CertificateID,TerraceArea," & llFloorID & _
                               " From " & OldDBName & "..BP_FlatDetails Where ProposalId=" & plOldProposalId & " And UnitID=" & lUnitId

                        ' Overwrites llFloorID with the flat insert's result. The next row sets it
                        ' again before using it, and llNewParentFloorId is unaffected.
                        llFloorID = AddData(lsSQLSanctionFlatDataInsert, "BP_FlatDetails", "TCDataSource")
                    Else
                        ' Top-level units keep ParentID as stored in the old row; only
                        ' PrevSanctionID is replaced.
                        lsSQLSanctionUnitDataInsert = "Insert Into " & newDBname & "..ELLANO_SANCTIONBUILDINGFLR (PrevSanctionID,ParentID,UnitType,CreatedOn,LastModified,UnitName,NoOfPworks,Terrace,Staircase,Lift,Passage,Tenements,Coverage,BuildingHeight,ProposedCommercial,ProposedProfOffice,ProposedResi," & _
                       "ProposedIndustrial,ProposedSpecialUse,BalconyCommercial,BalconyResi,BalconyIndustrial,BalconySpecialUse,MarginFrontSide,MarginRearSide,MarginSide1,Marginside2,TotalPropArea," & _
                       "TotalCarpetArea,TotalBuildUpArea,TotalBalconyArea,UnitNo,BuildingUse,FloorNo,NameOfPWork,CertificateID,TotalTerraceArea,BuildingSubUse,TotalSlab,TotalStair,TotalLift,CoveredParkingArea,WcNo,SlabResi,SlabCommercial,SlabIndustrial,SlabSpecial,Proposed_Floors,Existing_Floors,WC_NO_Existing,ProposedUse,ExistingUse,PlinthId,CompletionId,OccupancyId,ExistingResi,ExistingCommercial,ExistingIndustrial,ExistingSpecialUse,ExistingProfOffice,BuildingUseCode,BuildingSubUseCode,ResiConstructArea,NonResiConstructArea )" & _
                       "Select " & llCopySanctonID & _
                       ",ParentID,UnitType,CreatedOn,LastModified,UnitName,NoOfPworks,Terrace,Staircase,Lift,Passage,Tenements,Coverage,BuildingHeight,ProposedCommercial,ProposedProfOffice,ProposedResi," & _
                       "ProposedIndustrial, ProposedSpecialUse, BalconyCommercial, BalconyResi, BalconyIndustrial, BalconySpecialUse, MarginFrontSide, MarginRearSide, MarginSide1, Marginside2, TotalPropArea, " & _
                       "TotalCarpetArea, TotalBuildUpArea, TotalBalconyArea, UnitNo, BuildingUse, " & _
                       "FloorNo, NameOfPWork, CertificateID, TotalTerraceArea, " & _
                       "BuildingSubUse, TotalSlab, TotalStair, TotalLift, CoveredParkingArea, WcNo, SlabResi, SlabCommercial, " & _
                       "SlabIndustrial, SlabSpecial, Proposed_Floors, Existing_Floors, WC_NO_Existing, " & _
                       "ProposedUse, ExistingUse, PlinthId, CompletionId, OccupancyId, ExistingResi, ExistingCommercial, ExistingIndustrial, ExistingSpecialUse, ExistingProfOffice, BuildingUseCode, BuildingSubUseCode,ResiConstructArea,NonResiConstructArea From " & OldDBName & "..ELLANO_SANCTIONBUILDINGFLR Where PrevSanctionID=" & llPrevSanctionId & " And UnitID=" & lUnitId
                        'Store the upper parent id 
                        llFloorID = AddData(lsSQLSanctionUnitDataInsert, "ELLANO_SANCTIONBUILDINGFLR", "TCDataSource")
                        ' Both assignments must happen before the flat insert below reuses
                        ' llFloorID. The map entry is keyed by the old UnitID.
                        llNewParentFloorId = llFloorID
                        loParentFloorIds(lUnitId) = llFloorID

                        lsSQLSanctionFlatDataInsert = ""
                        ' Insert BP Flats Data
                        lsSQLSanctionFlatDataInsert = "Insert Into " & newDBname & "..BP_FlatDetails (ProposalId,BuildingName,FloorName,FlatNo,ProposedArea,CarpetArea,BuildUpArea,BalconyArea,Flag,FlatType,CertificateID,TerraceArea,UnitID )" & _
                      "Select " & plNewProposalId & ",BuildingName,FloorName,FlatNo,ProposedArea,CarpetArea,BuildUpArea,BalconyArea,Flag,FlatType,CertificateID,TerraceArea," & llFloorID & _
                               " From " & OldDBName & "..BP_FlatDetails Where ProposalId=" & plOldProposalId & " And UnitID=" & lUnitId

                        ' Flat rows are selected by the old proposal and old UnitID and written
                        ' with the new proposal ID and the unit's new key.
                        llFloorID = AddData(lsSQLSanctionFlatDataInsert, "BP_FlatDetails", "TCDataSource")
                    End If
                Next
                ' Reached only after every unit row and its flats were copied without an
                ' exception.
                blnStatus = True

            End If
            Return blnStatus

        Catch oExp As Exception
            ' Logged under the name CopySanctionData. After logging, the function ends and returns
            ' False.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORSanctionDetails", "CopySanctionData", oExp.Message)
            blnStatus = False
        End Try
    End Function
End Class
