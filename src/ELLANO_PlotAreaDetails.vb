Imports System
Imports System.Data
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions 

''' <summary>
''' Holds one plot area row of a proposal. Save, Update, GetPlotAreaByPropId and Delete all work
''' with the table ELLANO_PlotAreaDetails, and Update and Delete find rows by ProposalId, not by
''' Id.
''' </summary>
Public Class ELLANO_PlotAreaDetails
#Region "Variables"		

	''' <summary>
	''' Set by Save from the value AddData returns, by loading a row, or to 0 when no row is
	''' found for the proposal.
	''' </summary>
	Private miId As Integer
	''' <summary>
	''' Update uses this as the only filter of its WHERE clause, and Save writes it as the first
	''' inserted value. GetPlotAreaByPropId and Delete take their own proposal number as an argument
	''' and never read this field.
	''' </summary>
	Private miProposalId As Integer
	''' <summary>
	''' This and the other Double fields are appended to the SQL through StringBuilder.Append, so
	''' each goes in as its own ToString text with no quotes around it.
	''' </summary>
	Private mdExistingBuildingArea As Double
	Private mdExistingCoverageArea As Double
	''' <summary>
	''' Each Is* value is a Short and is written to the database as a plain number, next to its
	''' matching area.
	''' </summary>
	Private miIsRoadwidening As Short
	''' <summary>
	''' Save and Update write each flag and its area as two separate columns. Nothing here checks
	''' that an area is zero when its flag is 0, so a maintainer who needs that pairing must enforce
	''' it before saving.
	''' </summary>
	Private mdRoadWideningArea As Double
	Private miIsDPRoad As Short
	Private mdDPRoadArea As Double
	Private miIsExistingRoad As Short
	Private mdExistingRoadArea As Double
	Private miIsReservation As Short
	Private mdReservationArea As Double
	Private miIsTransformer As Short
	Private mdTransformerArea As Double
	Private miIsInternalRoad As Short
	Private mdInternalRoadArea As Double
	Private miIsProposedroad As Short
	Private mdProposedAccessRoad As Double
	Private miIsAmenitySpace As Short
	Private mdAmenitySpaceArea As Double
	Private miIsOpenSpace As Short
	Private mdOpenSpaceArea As Double
	Private miIsCommonAmenity As Short
	Private mdCommonAmenityArea As Double
	''' <summary>
	''' The five fields from here through COPArea have no matching Is* flag. They are stored and
	''' loaded exactly as they are.
	''' </summary>
	Private mdNDZArea As Double
	Private mdLayoutDPRoadArea As Double
	Private mdLayoutInternalRoadArea As Double
	Private mdCOPArea As Double
       ''' <summary>
       ''' These four strings are the only values passed through GetQuote before they go into the
       ''' SQL. All other fields are appended as numbers.
       ''' </summary>
       Private msRWrecieptNo As String
       Private msRESVRecieptNo As String
       Private msAddFSIFactor As String
       Private msAddFSIRemarks As String
       ''' <summary>
       ''' These two areas have their own columns, separate from ExistingBuildingArea and
       ''' ExistingCoverageArea. Setting one pair leaves the other pair as it was.
       ''' </summary>
       Private mdExtstructurearea As Double
       Private mdExtcoveragearea As Double
       ''' <summary>
       ''' Save appends this field directly, while Update and loading go through the ItoR property.
       ''' Because the property does nothing but read or write this field, both paths carry the same
       ''' value.
       ''' </summary>
       Private miItoR As Short
#End Region
#Region "Public Properties"

       ''' <summary>
       ''' Save overwrites this with the new key, and loading sets it from the row. Update and
       ''' Delete never read it, so changing it has no effect on which rows they touch.
       ''' </summary>
       Public Property Id() As Integer
           Get
               Id = miId
           End Get
           Set(ByVal Value As Integer)
               miId = Value
           End Set
       End Property
       ''' <summary>
       ''' Changing this after a load makes a later Update write to the rows of the new proposal,
       ''' not the one that was loaded.
       ''' </summary>
       Public Property ProposalId() As Integer
           Get
               ProposalId = miProposalId
           End Get
           Set(ByVal Value As Integer)
               miProposalId = Value
           End Set
       End Property
       Public Property ExistingBuildingArea() As Double
           Get
               ExistingBuildingArea = mdExistingBuildingArea
           End Get
           Set(ByVal Value As Double)
               mdExistingBuildingArea = Value
           End Set
       End Property
       Public Property ExistingCoverageArea() As Double
           Get
               ExistingCoverageArea = mdExistingCoverageArea
           End Get
           Set(ByVal Value As Double)
               mdExistingCoverageArea = Value
           End Set
       End Property
       Public Property IsRoadwidening() As Short
           Get
               IsRoadwidening = miIsRoadwidening
           End Get
           Set(ByVal Value As Short)
               miIsRoadwidening = Value
           End Set
       End Property
       Public Property RoadWideningArea() As Double
           Get
               RoadWideningArea = mdRoadWideningArea
           End Get
           Set(ByVal Value As Double)
               mdRoadWideningArea = Value
           End Set
       End Property
       Public Property IsDPRoad() As Short
           Get
               IsDPRoad = miIsDPRoad
           End Get
           Set(ByVal Value As Short)
               miIsDPRoad = Value
           End Set
       End Property
       Public Property DPRoadArea() As Double
           Get
               DPRoadArea = mdDPRoadArea
           End Get
           Set(ByVal Value As Double)
               mdDPRoadArea = Value
           End Set
       End Property
       Public Property IsExistingRoad() As Short
           Get
               IsExistingRoad = miIsExistingRoad
           End Get
           Set(ByVal Value As Short)
               miIsExistingRoad = Value
           End Set
       End Property
       Public Property ExistingRoadArea() As Double
           Get
               ExistingRoadArea = mdExistingRoadArea
           End Get
           Set(ByVal Value As Double)
               mdExistingRoadArea = Value
           End Set
       End Property
       Public Property IsReservation() As Short
           Get
               IsReservation = miIsReservation
           End Get
           Set(ByVal Value As Short)
               miIsReservation = Value
           End Set
       End Property
       Public Property ReservationArea() As Double
           Get
               ReservationArea = mdReservationArea
           End Get
           Set(ByVal Value As Double)
               mdReservationArea = Value
           End Set
       End Property
       Public Property IsTransformer() As Short
           Get
               IsTransformer = miIsTransformer
           End Get
           Set(ByVal Value As Short)
               miIsTransformer = Value
           End Set
       End Property
       Public Property TransformerArea() As Double
           Get
               TransformerArea = mdTransformerArea
           End Get
           Set(ByVal Value As Double)
               mdTransformerArea = Value
           End Set
       End Property
       Public Property IsInternalRoad() As Short
           Get
               IsInternalRoad = miIsInternalRoad
           End Get
           Set(ByVal Value As Short)
               miIsInternalRoad = Value
           End Set
       End Property
       Public Property InternalRoadArea() As Double
           Get
               InternalRoadArea = mdInternalRoadArea
           End Get
           Set(ByVal Value As Double)
               mdInternalRoadArea = Value
           End Set
       End Property
       Public Property IsProposedroad() As Short
           Get
               IsProposedroad = miIsProposedroad
           End Get
           Set(ByVal Value As Short)
               miIsProposedroad = Value
           End Set
       End Property
       Public Property ProposedAccessRoad() As Double
           Get
               ProposedAccessRoad = mdProposedAccessRoad
           End Get
           Set(ByVal Value As Double)
               mdProposedAccessRoad = Value
           End Set
       End Property
       Public Property IsAmenitySpace() As Short
           Get
               IsAmenitySpace = miIsAmenitySpace
           End Get
           Set(ByVal Value As Short)
               miIsAmenitySpace = Value
           End Set
       End Property
       Public Property AmenitySpaceArea() As Double
           Get
               AmenitySpaceArea = mdAmenitySpaceArea
           End Get
           Set(ByVal Value As Double)
               mdAmenitySpaceArea = Value
           End Set
       End Property
       Public Property IsOpenSpace() As Short
           Get
               IsOpenSpace = miIsOpenSpace
           End Get
           Set(ByVal Value As Short)
               miIsOpenSpace = Value
           End Set
       End Property
       Public Property OpenSpaceArea() As Double
           Get
               OpenSpaceArea = mdOpenSpaceArea
           End Get
           Set(ByVal Value As Double)
               mdOpenSpaceArea = Value
           End Set
       End Property

       Public Property IsCommonAmenity() As Short
           Get
               IsCommonAmenity = miIsCommonAmenity
           End Get
           Set(ByVal Value As Short)
               miIsCommonAmenity = Value
           End Set
       End Property

       Public Property CommonAmenityArea() As Double
           Get
               CommonAmenityArea = mdCommonAmenityArea
           End Get
           Set(ByVal Value As Double)
               mdCommonAmenityArea = Value
           End Set
       End Property

       Public Property NDZArea() As Double
           Get
               NDZArea = mdNDZArea
           End Get
           Set(ByVal Value As Double)
               mdNDZArea = Value
           End Set
       End Property


       Public Property LayoutDPRoadArea() As Double
           Get
               LayoutDPRoadArea = mdLayoutDPRoadArea
           End Get
           Set(ByVal Value As Double)
               mdLayoutDPRoadArea = Value
           End Set
       End Property
       Public Property LayoutInternalRoadArea() As Double
           Get
               LayoutInternalRoadArea = mdLayoutInternalRoadArea
           End Get
           Set(ByVal Value As Double)
               mdLayoutInternalRoadArea = Value
           End Set
       End Property
       Public Property COPArea() As Double
           Get
               COPArea = mdCOPArea
           End Get
           Set(ByVal Value As Double)
               mdCOPArea = Value
           End Set
       End Property
       Public Property RESVRecieptNo() As String
           Get
               RESVRecieptNo = msRESVRecieptNo
           End Get
           Set(ByVal Value As String)
               msRESVRecieptNo = Value
           End Set
       End Property
       Public Property RWrecieptNo() As String
           Get
               RWrecieptNo = msRWrecieptNo
           End Get
           Set(ByVal Value As String)
               msRWrecieptNo = Value
           End Set
       End Property
       Public Property AddFSIFactor() As String
           Get
               AddFSIFactor = msAddFSIFactor
           End Get
           Set(ByVal Value As String)
               msAddFSIFactor = Value
           End Set
       End Property
       Public Property AddFSIRemarks() As String
           Get
               AddFSIRemarks = msAddFSIRemarks
           End Get
           Set(ByVal Value As String)
               msAddFSIRemarks = Value
           End Set
       End Property
       Public Property Extstructurearea() As Double
           Get
               Extstructurearea = mdExtstructurearea
           End Get
           Set(ByVal Value As Double)
               mdExtstructurearea = Value
           End Set
       End Property
       Public Property Extcoveragearea() As Double
           Get
               Extcoveragearea = mdExtcoveragearea
           End Get
           Set(ByVal Value As Double)
               mdExtcoveragearea = Value
           End Set
       End Property
       ''' <summary>
       ''' Update reads ItoR through this property, and Ini_ELLANO_PlotAreaDetails sets it as its
       ''' last step.
       ''' </summary>
       Public Property ItoR() As Short
           Get
               ItoR = miItoR
           End Get
           Set(ByVal Value As Short)
               miItoR = Value
           End Set
       End Property
#End Region
#Region "Functions"
       ''' <summary>
       ''' Inserts a new row and returns its new Id, or -1 when anything fails. A call does not
       ''' look for an existing row for the same ProposalId, so calling it twice for one proposal
       ''' adds a second row.
       ''' </summary>
       Public Function Save() As Object
           ' The whole INSERT is built as one string, with no parameters.
           Dim lsSQL As New System.Text.StringBuilder
           ' This starts as False. If BeginTrans throws, it is still False when RollBackTrans
           ' receives it in the Catch block.
           Dim lboolTrans As Boolean
           Try
               ' The column list and the Values list must stay in the same order, 34 entries each.
               ' Id is not among them, so its value comes back from AddData. For example,
               ' ProposalId 42 with ExistingBuildingArea 120.5 begins the values as "Values
               ' (42,120.5,". The four string fields are the only ones passed through GetQuote.
               lsSQL.Append("Insert Into ELLANO_PlotAreaDetails ").Append(" (ProposalId, ExistingBuildingArea, ExistingCoverageArea, IsRoadwidening, RoadWideningArea, IsDPRoad, DPRoadArea, IsExistingRoad, ").Append(" ExistingRoadArea, IsReservation, ReservationArea, IsTransformer, TransformerArea, IsInternalRoad, ").Append(" InternalRoadArea, IsProposedroad, ProposedAccessRoad, IsAmenitySpace, AmenitySpaceArea, IsOpenSpace, ").Append(" OpenSpaceArea, NDZArea, LayoutDPRoadArea, LayoutInternalRoadArea, COPArea, IsCommonAmenity, CommonAmenityArea,RESVRecieptNo, RWrecieptNo, ").Append(" AddFSIFactor , AddFSIRemarks , Extstructurearea , Extcoveragearea, ItoR ) ").Append(" Values (").Append(ProposalId).Append(",").Append(ExistingBuildingArea).Append(",").Append(ExistingCoverageArea).Append(",").Append(IsRoadwidening).Append(",").Append(RoadWideningArea).Append(",").Append(IsDPRoad).Append(",").Append(DPRoadArea).Append(",").Append(IsExistingRoad).Append(",").Append(ExistingRoadArea).Append(",").Append(IsReservation).Append(",").Append(ReservationArea).Append(",").Append(IsTransformer).Append(",").Append(TransformerArea).Append(",").Append(IsInternalRoad).Append(",").Append(InternalRoadArea).Append(",").Append(IsProposedroad).Append(",").Append(ProposedAccessRoad).Append(",").Append(IsAmenitySpace).Append(",").Append(AmenitySpaceArea).Append(",").Append(IsOpenSpace).Append(",").Append(OpenSpaceArea).Append(",").Append(NDZArea).Append(",").Append(LayoutDPRoadArea).Append(",").Append(LayoutInternalRoadArea).Append(",").Append(COPArea).Append(",").Append(IsCommonAmenity).Append(",").Append(CommonAmenityArea).Append(",").Append(GetQuote(RESVRecieptNo)).Append(",").Append(GetQuote(RWrecieptNo)).Append(",").Append(GetQuote(AddFSIFactor)).Append(",").Append(GetQuote(AddFSIRemarks)).Append(",").Append(Extstructurearea).Append(",").Append(Extcoveragearea).Append(",").Append(miItoR).Append(")")
               ' The flag from BeginTrans is handed back to CommitTrans or RollBackTrans, so both
               ' calls see the same state the transaction began with.
               lbooltrans = BeginTrans()

               ' miId is set only if AddData returns. If it throws, miId keeps its earlier value,
               ' and the method returns -1.
               miId = AddData(lsSQL.ToString, "B_ProjectBuildingFloors")

               ' Commit is reached only after AddData returns without throwing. Any exception
               ' skips it and goes straight to the rollback.
               CommitTrans(lbooltrans)
               ' The new key is returned boxed in an Object, so callers must convert it before
               ' comparing it with -1.
               Save = miId
           Catch loError As Exception
               ' Only the exception message is logged. The stack trace and the SQL text are not
               ' kept.
               ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ELLANO_PlotAreaDetails", "Save", loError.Message)
               ' The flag passed here is whatever BeginTrans returned, or False if BeginTrans
               ' itself failed.
               RollBackTrans(lbooltrans)
               ' The exception is not raised again. A caller sees a failed Save only as the value
               ' -1.
               Save = -1
           Finally
               ' Setting the builder to Nothing only drops this local reference.
               lsSQL = Nothing
           End Try
       End Function
       ''' <summary>
       ''' Fills this instance from the row for the given proposal. Errors are logged here and not
       ''' raised.
       ''' </summary>
       Public Function GetPlotAreaByPropId(ByVal piProposalId As Integer) As Object
           ' There is no New here, so this stays Nothing if GetData throws. That is why Finally
           ' checks for Nothing before it calls Dispose.
           Dim loData As DataSet
           Dim lsSQL As New System.Text.StringBuilder
           Try
               ' piProposalId is an Integer, so it is appended as plain digits. For 42 the query
               ' ends "Where ProposalId = 42". There is no ORDER BY, so when several rows match,
               ' which one comes first is up to the database.
               lsSQL.Append("Select Id, ProposalId, ExistingBuildingArea, ExistingCoverageArea, IsRoadwidening, RoadWideningArea, IsDPRoad, DPRoadArea, IsExistingRoad, ").Append(" ExistingRoadArea, IsReservation, ReservationArea, IsTransformer, TransformerArea, IsInternalRoad, ").Append(" InternalRoadArea, IsProposedroad, ProposedAccessRoad, IsAmenitySpace, AmenitySpaceArea, IsOpenSpace, ").Append(" OpenSpaceArea, NDZArea, LayoutDPRoadArea, LayoutInternalRoadArea, COPArea, IsCommonAmenity, CommonAmenityArea, RESVRecieptNo, RWrecieptNo, ").Append(" AddFSIFactor , AddFSIRemarks , Extstructurearea , Extcoveragearea, ItoR From ELLANO_PlotAreaDetails Where ProposalId = ").Append(piProposalId)
               ' GetData returns a DataSet. Only its first table is read below.
               loData = GetData(lsSQL.ToString)
               ' Only the first row is loaded, even if more than one row has this ProposalId.
               If loData.Tables(0).Rows.Count <> 0 Then
                   ' The whole row is handed to Ini_ELLANO_PlotAreaDetails, which sets every
                   ' property, Id included.
                   Ini_ELLANO_PlotAreaDetails(loData.Tables(0).Rows(0))
               Else
                   ' When no row is found, only Id is reset. The other fields keep whatever
                   ' values they held before, so callers should check Id = 0 before using them.
                   miId = 0
               End If
           Catch loError As Exception
               ' A NULL column or a failed conversion inside Ini_ELLANO_PlotAreaDetails ends up
               ' here too. In that case some properties already hold values from the row.
               ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildingFloors", "GetPlotAreaByPropId", loError.Message)
               ' Id may already have been set from the row before the failure. Resetting it makes
               ' an error look the same as "not found", so a caller cannot tell the two apart.
               miId = 0
           Finally
               ' This runs on every exit, including after a logged error.
               If Not loData Is Nothing Then loData.Dispose()
               ' Once disposed, the local is cleared. The instance keeps no reference to the
               ' DataSet.
               loData = Nothing
               lsSQL = Nothing
           End Try
       End Function
       ''' <summary>
       ''' Copies the columns into the properties one at a time, in this order. Each value is
       ''' converted implicitly to the property's type. A NULL in a numeric column makes this
       ''' throw, and the properties set before that column keep their new values.
       ''' </summary>
       Friend Sub Ini_ELLANO_PlotAreaDetails(ByVal pyDataRow As DataRow)

           ' Id is set first. If a later column throws, Id already holds the row's key.
           ' GetPlotAreaByPropId then resets it to 0, but any other Friend caller in the assembly
           ' would see this partly filled state.
           Id = pyDataRow.Item("Id")
           ProposalId = pyDataRow.Item("ProposalId")
           ExistingBuildingArea = pyDataRow.Item("ExistingBuildingArea")
           ExistingCoverageArea = pyDataRow.Item("ExistingCoverageArea")
           ' Each Is* column is narrowed to Short. A stored value outside -32768 to 32767 would
           ' throw here and stop the copy.
           IsRoadwidening = pyDataRow.Item("IsRoadwidening")
           RoadWideningArea = pyDataRow.Item("RoadWideningArea")
           IsDPRoad = pyDataRow.Item("IsDPRoad")
           DPRoadArea = pyDataRow.Item("DPRoadArea")
           IsExistingRoad = pyDataRow.Item("IsExistingRoad")
           ExistingRoadArea = pyDataRow.Item("ExistingRoadArea")
           IsReservation = pyDataRow.Item("IsReservation")
           ReservationArea = pyDataRow.Item("ReservationArea")
           IsTransformer = pyDataRow.Item("IsTransformer")
           TransformerArea = pyDataRow.Item("TransformerArea")
           IsInternalRoad = pyDataRow.Item("IsInternalRoad")
           InternalRoadArea = pyDataRow.Item("InternalRoadArea")
           IsProposedroad = pyDataRow.Item("IsProposedroad")
           ProposedAccessRoad = pyDataRow.Item("ProposedAccessRoad")
           IsAmenitySpace = pyDataRow.Item("IsAmenitySpace")
           AmenitySpaceArea = pyDataRow.Item("AmenitySpaceArea")
           IsOpenSpace = pyDataRow.Item("IsOpenSpace")
           OpenSpaceArea = pyDataRow.Item("OpenSpaceArea")
           NDZArea = pyDataRow.Item("NDZArea")
           LayoutDPRoadArea = pyDataRow.Item("LayoutDPRoadArea")
           LayoutInternalRoadArea = pyDataRow.Item("LayoutInternalRoadArea")
           COPArea = pyDataRow.Item("COPArea")
           IsCommonAmenity = pyDataRow.Item("IsCommonAmenity")
           CommonAmenityArea = pyDataRow.Item("CommonAmenityArea")
           ' A NULL in any of these four string columns also stops the copy, because Visual Basic
           ' does not convert DBNull to String.
           RESVRecieptNo = pyDataRow.Item("RESVRecieptNo")
           RWrecieptNo = pyDataRow.Item("RWrecieptNo")
           AddFSIFactor = pyDataRow.Item("AddFSIFactor")
           AddFSIRemarks = pyDataRow.Item("AddFSIRemarks")
           Extstructurearea = pyDataRow.Item("Extstructurearea")
           Extcoveragearea = pyDataRow.Item("Extcoveragearea")
           ' ItoR is the last column copied, so it holds the row's value only if every column
           ' before it was converted.
           ItoR = pyDataRow.Item("ItoR")
       End Sub
       ''' <summary>
       ''' Overwrites every stored field except Id and ProposalId, for every row with this
       ''' ProposalId. It runs without BeginTrans, unlike Save and Delete.
       ''' </summary>
       Public Function Update() As Object
           ' Like Save, Update builds one SQL string with no parameters.
           Dim lsSQL As New System.Text.StringBuilder
           Try
               ' The SET list has 33 assignments and leaves out Id and ProposalId.
               ' CommonAmenityArea comes last, after ItoR. Order within SET does not matter to
               ' SQL, but a new column must be added with its own comma. In standard SQL an UPDATE
               ' that matches no row is not an error, so updating a proposal with no stored row
               ' changes nothing.
               lsSQL.Append(" UPDate ELLANO_PlotAreaDetails set  ").Append(" ExistingBuildingArea  = ").Append(ExistingBuildingArea).Append(",").Append(" ExistingCoverageArea   = ").Append(ExistingCoverageArea).Append(",").Append(" IsRoadwidening   = ").Append(IsRoadwidening).Append(",").Append(" RoadWideningArea    = ").Append(RoadWideningArea).Append(",").Append(" IsDPRoad    = ").Append(IsDPRoad).Append(",").Append(" DPRoadArea    = ").Append(DPRoadArea).Append(",").Append(" IsExistingRoad    = ").Append(IsExistingRoad).Append(",").Append(" ExistingRoadArea    = ").Append(ExistingRoadArea).Append(",").Append(" IsReservation    = ").Append(IsReservation).Append(",").Append(" ReservationArea    = ").Append(ReservationArea).Append(",").Append(" IsTransformer    = ").Append(IsTransformer).Append(",").Append(" TransformerArea    = ").Append(TransformerArea).Append(",").Append(" IsInternalRoad    = ").Append(IsInternalRoad).Append(",").Append(" InternalRoadArea    = ").Append(InternalRoadArea).Append(",").Append(" IsProposedroad    = ").Append(IsProposedroad).Append(",").Append(" ProposedAccessRoad    = ").Append(ProposedAccessRoad).Append(",").Append(" IsAmenitySpace    = ").Append(IsAmenitySpace).Append(",").Append(" AmenitySpaceArea    = ").Append(AmenitySpaceArea).Append(",").Append(" IsOpenSpace    = ").Append(IsOpenSpace).Append(",").Append(" OpenSpaceArea    = ").Append(OpenSpaceArea).Append(",").Append(" NDZArea    = ").Append(NDZArea).Append(",").Append(" LayoutDPRoadArea    = ").Append(LayoutDPRoadArea).Append(",").Append(" LayoutInternalRoadArea    = ").Append(LayoutInternalRoadArea).Append(",").Append(" COPArea    = ").Append(COPArea).Append(",").Append(" IsCommonAmenity    = ").Append(IsCommonAmenity).Append(",").Append(" RESVRecieptNo    = ").Append(GetQuote(RESVRecieptNo)).Append(",").Append(" RWrecieptNo    = ").Append(GetQuote(RWrecieptNo)).Append(",").Append(" AddFSIFactor    = ").Append(GetQuote(AddFSIFactor)).Append(",").Append(" AddFSIRemarks    = ").Append(GetQuote(AddFSIRemarks)).Append(",").Append(" Extstructurearea    = ").Append(Extstructurearea).Append(",").Append(" Extcoveragearea    = ").Append(Extcoveragearea).Append(",").Append(" ItoR    = ").Append(ItoR).Append(",").Append(" CommonAmenityArea     = ").Append(CommonAmenityArea)
               ' ProposalId picks the rows to change, so it must be set, either by loading or by
               ' hand, before this call.
               lsSQL.Append(" Where ProposalId   = ").Append(ProposalId)
               ' No transaction is opened around this call, so the statement runs under whatever
               ' transaction state the data access layer already holds.
               UPDateData(lsSQL.ToString)
           Catch loError As Exception
               ' The message is logged first, and then the same exception object is thrown again.
               ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ELLANO_PlotAreaDetails", "Update", loError.Message)
               ' Unlike Save and Delete, a failure here is logged and then raised to the caller.
               Throw (loError)
           Finally
               ' This runs after the rethrow as well, so the builder reference is dropped on both
               ' paths.
               lsSQL = Nothing
           End Try
       End Function
       ''' <summary>
       ''' Removes every row for the given proposal inside one transaction. No instance field is
       ''' used or reset, so Id still holds its old value afterwards.
       ''' </summary>
       Public Function Delete(ByVal piProposalId As Integer) As Object
           ' A plain String is used here because the statement is short and has one value in it.
           Dim lsSQL As String
           ' As in Save, this stays False if BeginTrans throws, and that False is what
           ' RollBackTrans receives.
           Dim lbooltrans As Boolean
           Try
               ' The transaction is opened before the SQL is built, so the rollback in Catch
               ' covers every step below.
               lbooltrans = BeginTrans()

               ' For piProposalId 42 the statement is "Delete From ELLANO_PlotAreaDetails Where
               ' ProposalId  = 42". This removes every row for that proposal, including any extra
               ' rows from repeated Save calls.
               lsSQL = " Delete From ELLANO_PlotAreaDetails Where ProposalId  = " & piProposalId

               ' ToString on a String returns the same text, so this passes the statement
               ' unchanged.
               DeleteData(lsSQL.ToString)

               ' Commit runs only if DeleteData returns without throwing.
               CommitTrans(lbooltrans)

           Catch loError As Exception
               ' Only the message is logged, and the function returns nothing to show success or
               ' failure.
               ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectBuildingFloors", "Delete", loError.Message)
               ' A failed delete is logged and rolled back, and the caller gets no sign of it.
               RollBackTrans(lbooltrans)
           Finally
               ' Clearing the local has no effect on the database or on any field of this
               ' instance.
               lsSQL = Nothing
           End Try
       End Function
#End Region
   End Class
