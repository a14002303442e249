Imports System.Text
Imports RALNETEC.DataAccess
Public Class NTLandAquisition

#Region "Variables"
    ''' <summary>
    ''' Written to the ProposalID column by both the insert and the update. The read methods filter
    ''' on their own parameter instead, and then load this field from the row they find.
    ''' </summary>
    Dim mlProposalID As Int64 = 0
    ''' <summary>
    ''' Key of the current record. Save compares it with zero to choose between update and insert.
    ''' It is set from AddData's result after an insert, reset to 0 when the insert fails, used as
    ''' the LandAcqID filter of the update, and loaded from the LandAcqID column by the loaders.
    ''' </summary>
    Dim mlAquisitionID As Int64 = 0
    ''' <summary>
    ''' The Byte flags and map markers are appended to the SQL unquoted, as their numeric text. For
    ''' example, a value of 1 becomes the literal 1 in both the VALUES list and the SET clause.
    ''' </summary>
    Dim mbIsAffectedRoadWidening As Byte = 0
    Dim mbRoadWideningMap As Byte = 0
    Dim mbIsAffectedResrv As Byte = 0
    Dim mbReservationMap As Byte = 0
    Dim mbIsAcqInitiated As Byte = 0
    Dim mbIsLORRETORNameAdded As Byte = 0
    ''' <summary>
    ''' Appended unquoted as numeric text in the AcqArea column. It is reached through the
    ''' AquiredArea property.
    ''' </summary>
    Dim mdAcquiredArea As Double = 0
    Dim msRoadWideningOutwardNo As String = ""
    Dim msReservationOutwardNo As String = ""
    Dim msOutwardNo As String = ""
    Dim msPurposeAcqProceed As String = ""
    Dim msPresentStage As String = ""
    Dim msAwardNo As String = ""
    Dim msLandAcqRemarks As String = ""
    Dim msCompensationGiven As String = ""
    Dim msGBStandingResolutionNo As String = ""
    Dim msPossesionOfLand As String = ""
    ''' <summary>
    ''' These six dates start at #1/1/1900#. A record saved without setting them writes that date
    ''' through clsFunctions.GetQuote.
    ''' </summary>
    Dim mdAquisitionDate As Date = #1/1/1900#
    Dim mdResolutionDate As Date = #1/1/1900#
    Dim mdRoadWideningOutwardDate As Date = #1/1/1900#
    Dim mdReservationOutwardDate As Date = #1/1/1900#
    Dim mdAquisitionProcedureDate As Date = #1/1/1900#
    Dim mdAwardDate As Date = #1/1/1900#
    ''' <summary>
    ''' None of the fields declared from here down has an initializer. Doubles and the Integer start
    ''' at 0, Strings at Nothing, and Dates at #1/1/0001#. An insert made before they are set sends
    ''' those values.
    ''' </summary>
    Private mdMonumentDistance As Double
    Private mdbounderyWall As Double
    Private mdMaxHieght As Double
    Private msMonumentLimit As String
    Private msStateName As String
    Private msProximityStatus As String
    Private msStatus As String
    ''' <summary>
    ''' Unlike the dates above, this Date and mdtCommencementDate start at the type default of
    ''' #1/1/0001#, not #1/1/1900#.
    ''' </summary>
    Private mdtResponseTime As Date
    Private msRemarks As String
    Private msNocFileUrl As String
    Private miNodeId As Integer
    Private msBuildingActivity As String
    Private msNoOfStory As String
    Private mdtCommencementDate As Date
    Private msDuration As String
    Private mdBuildingHtWithWST As Double
    Private mdBuildingHtWithoutWST As Double
    Private msBasementDetails As String
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Does no work. A new instance takes all its state from the field initializers until
    ''' properties are set or a loader fills it.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

#Region "Properties"
    Public Property AwardDate() As Date
        Get
            Return mdAwardDate
        End Get
        Set(ByVal Value As Date)
            mdAwardDate = Value
        End Set
    End Property
    ''' <summary>
    ''' The loaders set this from LandAcqID. Any caller that sets it above zero makes the next Save
    ''' update the row with that LandAcqID instead of inserting a new one.
    ''' </summary>
    Public Property AquisitionID() As Int64
        Get
            Return mlAquisitionID
        End Get
        Set(ByVal Value As Int64)
            mlAquisitionID = Value
        End Set
    End Property

    Public Property ProposalID() As Int64
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Int64)
            mlProposalID = Value
        End Set
    End Property

    Public Property RoadWideningOutwardDate() As Date
        Get
            Return mdRoadWideningOutwardDate
        End Get
        Set(ByVal Value As Date)
            mdRoadWideningOutwardDate = Value
        End Set
    End Property

    Public Property ReservationOutwardDate() As Date
        Get
            Return mdReservationOutwardDate
        End Get
        Set(ByVal Value As Date)
            mdReservationOutwardDate = Value
        End Set
    End Property

    Public Property AquisitionDate() As Date
        Get
            Return mdAquisitionDate
        End Get
        Set(ByVal Value As Date)
            mdAquisitionDate = Value
        End Set
    End Property

    Public Property ResolutionDate() As Date
        Get
            Return mdResolutionDate
        End Get
        Set(ByVal Value As Date)
            mdResolutionDate = Value
        End Set
    End Property

    Public Property AquisitionProcedureDate() As Date
        Get
            Return mdAquisitionProcedureDate
        End Get
        Set(ByVal Value As Date)
            mdAquisitionProcedureDate = Value
        End Set
    End Property

    Public Property IsAffectedRoadWidening() As Byte
        Get
            Return mbIsAffectedRoadWidening
        End Get
        Set(ByVal Value As Byte)
            mbIsAffectedRoadWidening = Value
        End Set
    End Property

    Public Property IsAffectedResrv() As Byte
        Get
            Return mbIsAffectedResrv
        End Get
        Set(ByVal Value As Byte)
            mbIsAffectedResrv = Value
        End Set
    End Property

    Public Property RoadWideningMap() As Byte
        Get
            Return mbRoadWideningMap
        End Get
        Set(ByVal Value As Byte)
            mbRoadWideningMap = Value
        End Set
    End Property

    Public Property ReservationMap() As Byte
        Get
            Return mbReservationMap
        End Get
        Set(ByVal Value As Byte)
            mbReservationMap = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mbIsAcqInitiated and stored in the IsAcqInitiated column.
    ''' </summary>
    Public Property IsAcquisitionInitiated() As Byte
        Get
            Return mbIsAcqInitiated
        End Get
        Set(ByVal Value As Byte)
            mbIsAcqInitiated = Value
        End Set
    End Property

    Public Property IsLORRETORNameAdded() As Byte
        Get
            Return mbIsLORRETORNameAdded
        End Get
        Set(ByVal Value As Byte)
            mbIsLORRETORNameAdded = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mdAcquiredArea and stored in the AcqArea column.
    ''' </summary>
    Public Property AquiredArea() As Double
        Get
            Return mdAcquiredArea
        End Get
        Set(ByVal Value As Double)
            mdAcquiredArea = Value
        End Set
    End Property

    Public Property GBStandingResolutionNo() As String
        Get
            Return msGBStandingResolutionNo
        End Get
        Set(ByVal Value As String)
            msGBStandingResolutionNo = Value
        End Set
    End Property

    Public Property CompensationGiven() As String
        Get
            Return msCompensationGiven
        End Get
        Set(ByVal Value As String)
            msCompensationGiven = Value
        End Set
    End Property

    Public Property PossesionOfLand() As String
        Get
            Return msPossesionOfLand
        End Get
        Set(ByVal Value As String)
            msPossesionOfLand = Value
        End Set
    End Property

    Public Property LandAcqRemarks() As String
        Get
            Return msLandAcqRemarks
        End Get
        Set(ByVal Value As String)
            msLandAcqRemarks = Value
        End Set
    End Property

    Public Property OutwardNo() As String
        Get
            Return msOutwardNo
        End Get
        Set(ByVal Value As String)
            msOutwardNo = Value
        End Set
    End Property

    Public Property RoadWideningOutwardNo() As String
        Get
            Return msRoadWideningOutwardNo
        End Get
        Set(ByVal Value As String)
            msRoadWideningOutwardNo = Value
        End Set
    End Property

    Public Property ReservationOutwardNo() As String
        Get
            Return msReservationOutwardNo
        End Get
        Set(ByVal Value As String)
            msReservationOutwardNo = Value
        End Set
    End Property

    Public Property PresentStage() As String
        Get
            Return msPresentStage
        End Get
        Set(ByVal Value As String)
            msPresentStage = Value
        End Set
    End Property

    Public Property AwardNo() As String
        Get
            Return msAwardNo
        End Get
        Set(ByVal Value As String)
            msAwardNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by msPurposeAcqProceed and stored in the PurposeAcqProceed column.
    ''' </summary>
    Public Property PurposeOfAquisition() As String
        Get
            Return msPurposeAcqProceed
        End Get
        Set(ByVal Value As String)
            msPurposeAcqProceed = Value
        End Set
    End Property

    Public Property MonumentDistance() As Double
        Get
            Return mdMonumentDistance
        End Get
        Set(ByVal value As Double)
            mdMonumentDistance = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mdbounderyWall and stored in the column with the same spelling, bounderyWall, on
    ''' insert, update and load.
    ''' </summary>
    Public Property bounderyWall() As Double
        Get
            Return mdbounderyWall
        End Get
        Set(ByVal value As Double)
            mdbounderyWall = value
        End Set
    End Property

    Public Property MaxHieght() As Double
        Get
            Return mdMaxHieght
        End Get
        Set(ByVal value As Double)
            mdMaxHieght = value
        End Set
    End Property
    Public Property MonumentLimit() As String
        Get
            Return msMonumentLimit
        End Get
        Set(ByVal value As String)
            msMonumentLimit = value
        End Set
    End Property
    Public Property StateName() As String
        Get
            Return msStateName
        End Get
        Set(ByVal value As String)
            msStateName = value
        End Set
    End Property

    Public Property ProximityStatus() As String
        Get
            Return msProximityStatus
        End Get
        Set(ByVal value As String)
            msProximityStatus = value
        End Set
    End Property
    Public Property Status() As String
        Get
            Return msStatus
        End Get
        Set(ByVal value As String)
            msStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mdtResponseTime and sent through clsFunctions.GetQuote like the other dates.
    ''' </summary>
    Public Property ResponseTime() As Date
        Get
            Return mdtResponseTime
        End Get
        Set(ByVal value As Date)
            mdtResponseTime = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal value As String)
            msRemarks = value
        End Set
    End Property
    Public Property NocFileUrl() As String
        Get
            Return msNocFileUrl
        End Get
        Set(ByVal value As String)
            msNocFileUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Stored in the NodeId column. GetNTLandAquisitionByPropNodeID looks records up by this
    ''' column.
    ''' </summary>
    Public Property NodeId() As Integer
        Get
            Return miNodeId
        End Get
        Set(ByVal value As Integer)
            miNodeId = value
        End Set
    End Property
    Public Property BuildingActivity() As String
        Get
            Return msBuildingActivity
        End Get
        Set(ByVal value As String)
            msBuildingActivity = value
        End Set
    End Property
    Public Property NoOfStory() As String
        Get
            Return msNoOfStory
        End Get
        Set(ByVal value As String)
            msNoOfStory = value
        End Set
    End Property
    Public Property CommencementDate() As Date
        Get
            Return mdtCommencementDate
        End Get
        Set(ByVal value As Date)
            mdtCommencementDate = value
        End Set
    End Property
    Public Property Duration() As String
        Get
            Return msDuration
        End Get
        Set(ByVal value As String)
            msDuration = value
        End Set
    End Property

    Public Property BuildingHtWithWST() As Double
        Get
            Return mdBuildingHtWithWST
        End Get
        Set(ByVal value As Double)
            mdBuildingHtWithWST = value
        End Set
    End Property
    Public Property BuildingHtWithoutWST() As Double
        Get
            Return mdBuildingHtWithoutWST
        End Get
        Set(ByVal value As Double)
            mdBuildingHtWithoutWST = value
        End Set
    End Property
    Public Property BasementDetails() As String
        Get
            Return msBasementDetails
        End Get
        Set(ByVal value As String)
            msBasementDetails = value
        End Set
    End Property
#End Region

#Region "Private Function"
    ''' <summary>
    ''' Inserts the current field values as a new NT_LandAquisition row inside a transaction on the
    ''' "TCDataSource" connection. It stores the ID returned by AddData in mlAquisitionID and
    ''' returns it. Having no As clause, it returns Object. On any exception it rolls back, returns
    ''' 0, resets mlAquisitionID to 0 and logs the message, so a later Save tries the insert again.
    ''' </summary>
    Private Function CreateNTLandAquisition()

        Dim lsSQL As New StringBuilder
        Dim lbTrans As Boolean

        ' The column list names 42 columns and leaves out LandAcqID. The VALUES list must name the
        ' same columns in the same order, so any column added or moved has to change both lists
        ' together. Text and date values pass through clsFunctions.GetQuote with False. Numbers
        ' and Byte flags are appended as their plain string form.
        Try

            'Insert

            lsSQL.Append("INSERT INTO NT_LandAquisition").Append("(ProposalID, OutwardNo,").Append("AcqDate, IsAffectedRoadWidening,").Append("RoadWideningMap, RoadWdnOutwardNo,").Append("RoadWdnOutwardDate, IsAffectedResrv,").Append("ReservationMap, ResrvOutwardNo,").Append("ResrvOutwardDate, IsAcqInitiated,").Append("AcqArea, PurposeAcqProceed,").Append("AcqProceedDate, GBStandingResoNo,").Append("ResolutionDate, PresentStage,").Append("AwardNo, CompensationGiven,").Append("PossesionOfLand, IsLORRETORNameAdded,").Append("LandAcqRemarks,AwardDate, ").Append("MonumentDistance, bounderyWall, ").Append("MaxHieght, MonumentLimit, ").Append("StateName, ProximityStatus, ").Append("Status,ResponseTime, ").Append("Remarks, NocFileUrl, ").Append("NodeId, BuildingActivity , ").Append("NoOfStory , CommencementDate , ").Append("Duration , BuildingHtWithWST , ").Append("BuildingHtWithoutWST , BasementDetails ) ").Append("VALUES (").Append(mlProposalID & ", ").Append(clsFunctions.GetQuote(msOutwardNo, False) & ", ").Append(clsFunctions.GetQuote(mdAquisitionDate, False) & ", ").Append(mbIsAffectedRoadWidening & ", ").Append(mbRoadWideningMap & ", ").Append(clsFunctions.GetQuote(msRoadWideningOutwardNo, False) & ", ").Append(clsFunctions.GetQuote(mdRoadWideningOutwardDate, False) & ", ").Append(mbIsAffectedResrv & ", ").Append(mbReservationMap & ", ").Append(clsFunctions.GetQuote(msReservationOutwardNo, False) & ", ").Append(clsFunctions.GetQuote(mdReservationOutwardDate, False) & ", ").Append(mbIsAcqInitiated & ", ").Append(mdAcquiredArea & ", ").Append(clsFunctions.GetQuote(msPurposeAcqProceed, False) & ", ").Append(clsFunctions.GetQuote(mdAquisitionProcedureDate, False) & ", ").Append(clsFunctions.GetQuote(msGBStandingResolutionNo, False) & ", ").Append(clsFunctions.GetQuote(mdResolutionDate, False) & ", ").Append(clsFunctions.GetQuote(msPresentStage, False) & ", ").Append(clsFunctions.GetQuote(msAwardNo, False) & ", ").Append(clsFunctions.GetQuote(msCompensationGiven, False) & ", ").Append(clsFunctions.GetQuote(msPossesionOfLand, False) & ", ").Append(mbIsLORRETORNameAdded & ", ").Append(clsFunctions.GetQuote(msLandAcqRemarks, False) & "," & clsFunctions.GetQuote(mdAwardDate, False) & ",").Append(MonumentDistance & "," & bounderyWall & ",").Append(MaxHieght & "," & clsFunctions.GetQuote(MonumentLimit, False) & ",").Append(clsFunctions.GetQuote(StateName, False) & "," & clsFunctions.GetQuote(ProximityStatus, False) & ",").Append(clsFunctions.GetQuote(Status, False) & "," & clsFunctions.GetQuote(ResponseTime, False) & ",").Append(clsFunctions.GetQuote(Remarks, False) & "," & clsFunctions.GetQuote(NocFileUrl, False) & ",").Append(NodeId & "," & clsFunctions.GetQuote(msBuildingActivity, False) & ",").Append(clsFunctions.GetQuote(NoOfStory, False) & "," & clsFunctions.GetQuote(CommencementDate, False) & ",").Append(clsFunctions.GetQuote(Duration, False) & "," & BuildingHtWithWST & ",").Append(BuildingHtWithoutWST & "," & clsFunctions.GetQuote(BasementDetails, False) & ")")


            ' The Boolean returned by BeginTrans is kept in lbTrans and passed back to CommitTrans
            ' or RollBackTrans. If BeginTrans itself throws, lbTrans is still False when
            ' RollBackTrans runs.
            lbTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The value AddData returns is taken as the new record's LandAcqID. Assigning it to
            ' mlAquisitionID here means the next Save on this instance updates the row instead of
            ' inserting a duplicate.
            mlAquisitionID = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_LandAquisition", "TCDataSource", Nothing)
            ' The return value is set before the commit. If CommitTrans throws, the Catch block
            ' overwrites it with 0.
            CreateNTLandAquisition = mlAquisitionID
            ' The commit runs only after AddData has returned without error.
            clsDataAccessFunctions.CommitTrans(lbTrans, "TCDataSource")

        Catch ex As Exception
            ' Every exception in the Try block lands here, whether it came from building the SQL,
            ' beginning the transaction, the insert or the commit.
            clsDataAccessFunctions.RollBackTrans(lbTrans, "TCDataSource")
            CreateNTLandAquisition = 0
            ' Putting mlAquisitionID back to 0 keeps Save on the insert branch after a failed
            ' insert.
            mlAquisitionID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLandAquisition", "CreateNTLandAquisition", ex.Message)
        End Try
    End Function
#End Region

#Region "Procedures"

    ''' <summary>
    ''' Returns a new NTLandAquisition for the given proposal, optionally narrowed to one LandAcqID;
    ''' the instance this is called on is left unchanged. If no row matches, the result still
    ''' carries the requested ProposalID with every other field at its default, including
    ''' AquisitionID 0, so calling Save on it inserts a new row. On an exception the function
    ''' returns Nothing, because the Catch block has no Return.
    ''' </summary>
    Public Function GetNTLandAquisitionByID(ByVal plProposalID As Int64, Optional ByVal plAquisitionID As Int64 = 0) As Object

        Dim lsSQL As New StringBuilder
        Dim lclsNTLandAquisition As NTLandAquisition
        Dim ldtTable As DataTable

        Try
            ' The proposal ID is a numeric parameter appended unquoted. For example, 15 gives
            ' "SELECT * FROM NT_LandAquisition WHERE ProposalID = 15".
            lsSQL.Append("SELECT * FROM NT_LandAquisition").Append(" WHERE ProposalID = ").Append(plProposalID)

            ' Zero, the default, means "any acquisition of this proposal". Any other value adds
            ' the LandAcqID filter, for example " AND LandAcqID = 7".
            If plAquisitionID <> 0 Then
                lsSQL.Append(" AND LandAcqID = ").Append(plAquisitionID)
            End If

            ' Only the first table of the DataSet returned by GetData is read.
            ldtTable = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' A fresh instance is used so that values already held by the caller's object cannot
            ' leak into the result.
            lclsNTLandAquisition = New NTLandAquisition

            ' ProposalID is set before the row check, so the requested proposal is kept even when
            ' no row is found.
            lclsNTLandAquisition.ProposalID = plProposalID

            ' When several rows match, which happens when plAquisitionID is 0 and a proposal has
            ' more than one acquisition, only Rows(0) is loaded. The query has no ORDER BY, so
            ' which of them comes first is left to the database.
            If ldtTable.Rows.Count <> 0 Then
                Initialize_NTLandAquisition(lclsNTLandAquisition, ldtTable.Rows(0))
            End If
            ' The declared return type is Object, so callers must cast the result to
            ' NTLandAquisition.
            Return lclsNTLandAquisition

        Catch ex As Exception
            ' Logs the exception message with today's date, then falls out of the function, which
            ' returns Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLandAquisition", "GetNTLandAquisitionByID", ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Runs the same query as GetNTLandAquisitionByID, but loads the first matching row into this
    ''' instance through InitializeL and returns Me. With no matching row, this instance keeps
    ''' whatever values it already had, including any earlier AquisitionID, so a later Save could
    ''' update that earlier record. On an exception it returns Nothing.
    ''' </summary>
    Public Function GetNTLandAquisitionByPropID(ByVal plProposalID As Int64, Optional ByVal plAquisitionID As Int64 = 0) As Object

        Dim lsSQL As New StringBuilder
        Dim lclsNTLandAquisition As NTLandAquisition
        Dim ldtTable As DataTable

        Try
            lsSQL.Append("SELECT * FROM NT_LandAquisition").Append(" WHERE ProposalID = ").Append(plProposalID)

            If plAquisitionID <> 0 Then
                lsSQL.Append(" AND LandAcqID = ").Append(plAquisitionID)
            End If

            ldtTable = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' Only Rows(0) is loaded. Every property is overwritten from that row, including
            ' ProposalID and AquisitionID.
            If ldtTable.Rows.Count <> 0 Then
                InitializeL(ldtTable.Rows(0))
            End If
            ' Returns the same object the method was called on, not a copy.
            Return Me

        Catch ex As Exception
            ' The log entry carries the method name "GetNTLandAquisitionByID", so log lines from
            ' all three readers share that label.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLandAquisition", "GetNTLandAquisitionByID", ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Loads the first NT_LandAquisition row whose NodeId matches into this instance and returns
    ''' Me. The node ID arrives as a string and is converted with CLng before it is appended. A
    ''' value that CLng cannot convert raises an exception before any query runs, which is logged,
    ''' and the function then returns Nothing.
    ''' </summary>
    Public Function GetNTLandAquisitionByPropNodeID(ByVal plNodeID As String) As Object
        Dim lsSQL As New StringBuilder
        Dim lclsNTLandAquisition As NTLandAquisition
        Dim ldtTable As DataTable
        Try
            ' CLng rounds fractional text, so "42" and "42.4" both give "WHERE NodeId = 42". The
            ' result is appended unquoted.
            lsSQL.Append("SELECT * FROM NT_LandAquisition").Append(" WHERE NodeId = ").Append(CLng(plNodeID))
            ldtTable = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' With no match, the object keeps its earlier values. With several matches, only
            ' Rows(0) is used.
            If ldtTable.Rows.Count <> 0 Then
                InitializeL(ldtTable.Rows(0))
            End If
            ' The caller gets this same instance back, now filled from the row when one was found.
            Return Me
        Catch ex As Exception
            ' Failures here are also logged under the method name "GetNTLandAquisitionByID".
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLandAquisition", "GetNTLandAquisitionByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies one NT_LandAquisition row into the instance passed in, assigning through each public
    ''' property. The column-to-property mapping here must stay in step with InitializeL and with
    ''' the column lists of the insert and the update. Each Item value is an Object converted
    ''' implicitly to the property's type; a conversion error propagates to the calling Get method,
    ''' which catches and logs it.
    ''' </summary>
    Private Sub Initialize_NTLandAquisition(ByRef pyNTLandAquisition As NTLandAquisition, ByVal pdtNTLandAquisition As DataRow)

        With pyNTLandAquisition

            ' LandAcqID is read here even though the insert never writes it. It becomes
            ' AquisitionID, which steers Save on the loaded object toward an update.
            .AquisitionID = pdtNTLandAquisition.Item("LandAcqID")
            .ProposalID = pdtNTLandAquisition.Item("ProposalID")
            .OutwardNo = pdtNTLandAquisition.Item("OutwardNo")
            .AquisitionDate = pdtNTLandAquisition.Item("AcqDate")
            .IsAffectedRoadWidening = pdtNTLandAquisition.Item("IsAffectedRoadWidening")
            .RoadWideningMap = pdtNTLandAquisition.Item("RoadWideningMap")
            .RoadWideningOutwardNo = pdtNTLandAquisition.Item("RoadWdnOutwardNo")
            .RoadWideningOutwardDate = pdtNTLandAquisition.Item("RoadWdnOutwardDate")
            .IsAffectedResrv = pdtNTLandAquisition.Item("IsAffectedResrv")
            .ReservationMap = pdtNTLandAquisition.Item("ReservationMap")
            .ReservationOutwardNo = pdtNTLandAquisition.Item("ResrvOutwardNo")
            .ReservationOutwardDate = pdtNTLandAquisition.Item("ResrvOutwardDate")
            .IsAcquisitionInitiated = pdtNTLandAquisition.Item("IsAcqInitiated")
            ' Column AcqArea feeds the AquiredArea property.
            .AquiredArea = pdtNTLandAquisition.Item("AcqArea")
            ' Column PurposeAcqProceed feeds the PurposeOfAquisition property.
            .PurposeOfAquisition = pdtNTLandAquisition.Item("PurposeAcqProceed")
            ' Column AcqProceedDate feeds AquisitionProcedureDate.
            .AquisitionProcedureDate = pdtNTLandAquisition.Item("AcqProceedDate")
            ' Column GBStandingResoNo feeds GBStandingResolutionNo.
            .GBStandingResolutionNo = pdtNTLandAquisition.Item("GBStandingResoNo")
            .ResolutionDate = pdtNTLandAquisition.Item("ResolutionDate")
            .PresentStage = pdtNTLandAquisition.Item("PresentStage")
            .AwardNo = pdtNTLandAquisition.Item("AwardNo")
            .CompensationGiven = pdtNTLandAquisition.Item("CompensationGiven")
            .PossesionOfLand = pdtNTLandAquisition.Item("PossesionOfLand")
            .IsLORRETORNameAdded = pdtNTLandAquisition.Item("IsLORRETORNameAdded")
            .LandAcqRemarks = pdtNTLandAquisition.Item("LandAcqRemarks")
            .AwardDate = pdtNTLandAquisition.Item("AwardDate")
            .MonumentDistance = pdtNTLandAquisition.Item("MonumentDistance")
            .bounderyWall = pdtNTLandAquisition.Item("bounderyWall")
            .MaxHieght = pdtNTLandAquisition.Item("MaxHieght")
            .MonumentLimit = pdtNTLandAquisition.Item("MonumentLimit")
            .StateName = pdtNTLandAquisition.Item("StateName")
            .ProximityStatus = pdtNTLandAquisition.Item("ProximityStatus")
            .Status = pdtNTLandAquisition.Item("Status")
            .ResponseTime = pdtNTLandAquisition.Item("ResponseTime")
            .Remarks = pdtNTLandAquisition.Item("Remarks")
            .NocFileUrl = pdtNTLandAquisition.Item("NocFileUrl")
            .NodeId = pdtNTLandAquisition.Item("NodeId")
            .BuildingActivity = pdtNTLandAquisition.Item("BuildingActivity")
            .NoOfStory = pdtNTLandAquisition.Item("NoOfStory")
            .CommencementDate = pdtNTLandAquisition.Item("CommencementDate")
            .Duration = pdtNTLandAquisition.Item("Duration")
            .BuildingHtWithWST = pdtNTLandAquisition.Item("BuildingHtWithWST")
            .BuildingHtWithoutWST = pdtNTLandAquisition.Item("BuildingHtWithoutWST")
            .BasementDetails = pdtNTLandAquisition.Item("BasementDetails")
        End With

    End Sub

    ''' <summary>
    ''' Performs the same row-to-property copy as Initialize_NTLandAquisition, but writes into this
    ''' instance. Both GetNTLandAquisitionByPropID and GetNTLandAquisitionByPropNodeID use it. Any
    ''' column added to the table needs a matching line here, in Initialize_NTLandAquisition, and in
    ''' both SQL builders.
    ''' </summary>
    Private Sub InitializeL(ByVal pdtNTLandAquisition As DataRow)
        ' Loading LandAcqID into AquisitionID is what makes a later Save on this object update the
        ' loaded row.
        AquisitionID = pdtNTLandAquisition.Item("LandAcqID")
        ProposalID = pdtNTLandAquisition.Item("ProposalID")
        OutwardNo = pdtNTLandAquisition.Item("OutwardNo")
        AquisitionDate = pdtNTLandAquisition.Item("AcqDate")
        IsAffectedRoadWidening = pdtNTLandAquisition.Item("IsAffectedRoadWidening")
        RoadWideningMap = pdtNTLandAquisition.Item("RoadWideningMap")
        RoadWideningOutwardNo = pdtNTLandAquisition.Item("RoadWdnOutwardNo")
        RoadWideningOutwardDate = pdtNTLandAquisition.Item("RoadWdnOutwardDate")
        IsAffectedResrv = pdtNTLandAquisition.Item("IsAffectedResrv")
        ReservationMap = pdtNTLandAquisition.Item("ReservationMap")
        ReservationOutwardNo = pdtNTLandAquisition.Item("ResrvOutwardNo")
        ReservationOutwardDate = pdtNTLandAquisition.Item("ResrvOutwardDate")
        IsAcquisitionInitiated = pdtNTLandAquisition.Item("IsAcqInitiated")
        AquiredArea = pdtNTLandAquisition.Item("AcqArea")
        PurposeOfAquisition = pdtNTLandAquisition.Item("PurposeAcqProceed")
        AquisitionProcedureDate = pdtNTLandAquisition.Item("AcqProceedDate")
        GBStandingResolutionNo = pdtNTLandAquisition.Item("GBStandingResoNo")
        ResolutionDate = pdtNTLandAquisition.Item("ResolutionDate")
        PresentStage = pdtNTLandAquisition.Item("PresentStage")
        AwardNo = pdtNTLandAquisition.Item("AwardNo")
        CompensationGiven = pdtNTLandAquisition.Item("CompensationGiven")
        PossesionOfLand = pdtNTLandAquisition.Item("PossesionOfLand")
        IsLORRETORNameAdded = pdtNTLandAquisition.Item("IsLORRETORNameAdded")
        LandAcqRemarks = pdtNTLandAquisition.Item("LandAcqRemarks")
        AwardDate = pdtNTLandAquisition.Item("AwardDate")
        MonumentDistance = pdtNTLandAquisition.Item("MonumentDistance")
        bounderyWall = pdtNTLandAquisition.Item("bounderyWall")
        MaxHieght = pdtNTLandAquisition.Item("MaxHieght")
        MonumentLimit = pdtNTLandAquisition.Item("MonumentLimit")
        StateName = pdtNTLandAquisition.Item("StateName")
        ProximityStatus = pdtNTLandAquisition.Item("ProximityStatus")
        Status = pdtNTLandAquisition.Item("Status")
        ResponseTime = pdtNTLandAquisition.Item("ResponseTime")
        Remarks = pdtNTLandAquisition.Item("Remarks")
        NocFileUrl = pdtNTLandAquisition.Item("NocFileUrl")
        ' NodeId is converted to Integer, while GetNTLandAquisitionByPropNodeID compares the
        ' column against a Long built with CLng.
        NodeId = pdtNTLandAquisition.Item("NodeId")
        BuildingActivity = pdtNTLandAquisition.Item("BuildingActivity")
        NoOfStory = pdtNTLandAquisition.Item("NoOfStory")
        CommencementDate = pdtNTLandAquisition.Item("CommencementDate")
        Duration = pdtNTLandAquisition.Item("Duration")
        BuildingHtWithWST = pdtNTLandAquisition.Item("BuildingHtWithWST")
        BuildingHtWithoutWST = pdtNTLandAquisition.Item("BuildingHtWithoutWST")
        BasementDetails = pdtNTLandAquisition.Item("BasementDetails")
    End Sub

    ''' <summary>
    ''' Writes every field back to the NT_LandAquisition row whose LandAcqID equals mlAquisitionID,
    ''' inside a transaction on "TCDataSource". It returns whatever UpdateData returns. On an
    ''' exception it rolls back, logs the message and returns Nothing, because no value is assigned
    ''' in the Catch block. ProposalID is rewritten too, so changing it here moves the record to
    ''' another proposal.
    ''' </summary>
    Private Function UpdateNTLandAquisition()

        Dim lsSQL As New StringBuilder
        Dim lbTrans As Boolean

        ' AwardDate is placed last in the SET list, after BasementDetails, so the clause has no
        ' trailing comma before " WHERE LandAcqID  = ". The WHERE key is mlAquisitionID, so Save
        ' only reaches this method when that value is above zero.
        Try
            'Update

            lsSQL.Append("UPDATE NT_LandAquisition ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("OutwardNo = ").Append(clsFunctions.GetQuote(msOutwardNo, False) & ", ").Append("AcqDate = ").Append(clsFunctions.GetQuote(mdAquisitionDate, False) & ", ").Append("IsAffectedRoadWidening = ").Append(mbIsAffectedRoadWidening & ", ").Append("RoadWideningMap = ").Append(mbRoadWideningMap & ", ").Append("RoadWdnOutwardNo = ").Append(clsFunctions.GetQuote(msRoadWideningOutwardNo, False) & ", ").Append("RoadWdnOutwardDate = ").Append(clsFunctions.GetQuote(mdRoadWideningOutwardDate, False) & ", ").Append("IsAffectedResrv = ").Append(mbIsAffectedResrv & ", ").Append("ReservationMap = ").Append(mbReservationMap & ", ").Append("ResrvOutwardNo = ").Append(clsFunctions.GetQuote(msReservationOutwardNo, False) & ", ").Append("ResrvOutwardDate = ").Append(clsFunctions.GetQuote(mdReservationOutwardDate, False) & ", ").Append("IsAcqInitiated = ").Append(mbIsAcqInitiated & ", ").Append("AcqArea = ").Append(mdAcquiredArea & ", ").Append("PurposeAcqProceed = ").Append(clsFunctions.GetQuote(msPurposeAcqProceed, False) & ", ").Append("AcqProceedDate = ").Append(clsFunctions.GetQuote(mdAquisitionProcedureDate, False) & ", ").Append("GBStandingResoNo = ").Append(clsFunctions.GetQuote(msGBStandingResolutionNo, False) & ", ").Append("ResolutionDate = ").Append(clsFunctions.GetQuote(mdResolutionDate, False) & ", ").Append("PresentStage = ").Append(clsFunctions.GetQuote(msPresentStage, False) & ", ").Append("AwardNo = ").Append(clsFunctions.GetQuote(msAwardNo, False) & ", ").Append("CompensationGiven = ").Append(clsFunctions.GetQuote(msCompensationGiven, False) & ", ").Append("PossesionOfLand = ").Append(clsFunctions.GetQuote(msPossesionOfLand, False) & ", ").Append("IsLORRETORNameAdded = ").Append(mbIsLORRETORNameAdded & ", ").Append("LandAcqRemarks = ").Append(clsFunctions.GetQuote(msLandAcqRemarks, False) & ", ").Append("MonumentDistance = ").Append(MonumentDistance & ", ").Append("bounderyWall = ").Append(bounderyWall & ", ").Append("MaxHieght = ").Append(MaxHieght & ", ").Append("MonumentLimit = ").Append(clsFunctions.GetQuote(MonumentLimit, False) & ", ").Append("StateName = ").Append(clsFunctions.GetQuote(StateName, False) & ", ").Append("ProximityStatus = ").Append(clsFunctions.GetQuote(ProximityStatus, False) & ", ").Append("Status = ").Append(clsFunctions.GetQuote(Status, False) & ", ").Append("ResponseTime = ").Append(clsFunctions.GetQuote(ResponseTime, False) & ", ").Append("Remarks = ").Append(clsFunctions.GetQuote(Remarks, False) & ", ").Append("NocFileUrl = ").Append(clsFunctions.GetQuote(NocFileUrl, False) & ", ").Append("NodeId = ").Append(NodeId & ", ").Append("BuildingActivity = ").Append(clsFunctions.GetQuote(BuildingActivity, False) & ", ").Append("NoOfStory = ").Append(clsFunctions.GetQuote(NoOfStory, False) & ", ").Append("CommencementDate  = ").Append(clsFunctions.GetQuote(CommencementDate, False) & ", ").Append("Duration  = ").Append(clsFunctions.GetQuote(Duration, False) & ", ").Append("BuildingHtWithWST  = ").Append(BuildingHtWithWST & ", ").Append("BuildingHtWithoutWST   = ").Append(BuildingHtWithoutWST & ", ").Append("BasementDetails   = ").Append(clsFunctions.GetQuote(BasementDetails, False) & ", ").Append("AwardDate = ").Append(clsFunctions.GetQuote(mdAwardDate, False)).Append(" WHERE LandAcqID  = ").Append(mlAquisitionID)

            ' As in the insert, the Boolean from BeginTrans is handed back to CommitTrans or
            ' RollBackTrans.
            lbTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The return value is set before the commit and is left as it was if CommitTrans then
            ' throws.
            UpdateNTLandAquisition = clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbTrans, "TCDataSource")

        Catch ex As Exception
            ' Rolls back with the same lbTrans flag. If BeginTrans never ran successfully, that
            ' flag is still False.
            clsDataAccessFunctions.RollBackTrans(lbTrans, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLandAquisition", "UpdateNTLandAquisition", ex.Message)
        End Try
    End Function

#End Region

#Region "Function"
    ''' <summary>
    ''' Chooses the write path from mlAquisitionID and passes on that path's result as Object.
    ''' Calling Save twice on a new instance makes one insert followed by one update, because the
    ''' insert stores the new ID. If the insert fails, the ID stays 0 and the next call inserts
    ''' again.
    ''' </summary>
    Public Function Save()

        ' Any positive ID, whether loaded from a row or set through AquisitionID, leads to an
        ' update. Zero or a negative value leads to an insert.
        If mlAquisitionID > 0 Then
            Return UpdateNTLandAquisition()
        Else
            ' Returns the new ID, or 0 when the insert failed.
            Return CreateNTLandAquisition()
        End If
    End Function
#End Region

End Class
