Option Strict Off
Option Explicit On
Imports RALNETEC.DataAccess
Imports System.Text

''' <summary>
''' Holds one objection checklist record for a proposal and moves it to and from the
''' PELNETIX_OBJECTIONCHECKLIST table through clsDataAccessFunctions using the TCDataSource
''' connection name; getObjectionDetails fills the fields from a row, Create inserts them, and
''' Update writes them back to the row keyed by ProposalID and ObjectionType.
''' </summary>
Public Class PELNETIX_ObjectionCheckList

    ''' <summary>
    ''' Each private field backs exactly one public property, and Create and Update read these
    ''' fields directly rather than going through the properties.
    ''' </summary>
    Private miObjectionID As Long
    Private miProposalID As Long
    ''' <summary>
    ''' Together with miProposalID this value forms the key that getObjectionDetails selects by and
    ''' Update filters on, so both must be set before Update is called.
    ''' </summary>
    Private miObjectionType As Short
    ''' <summary>
    ''' The Short fields are stored and written as plain numbers; no code here limits them to
    ''' particular values.
    ''' </summary>
    Private miIsOwnerShipDocument As Short
    Private miIsAreaAsPerDocument As Short
    Private miIsEvidence As Short
    Private miIsBuildingPlan As Short
    Private miIsWidthOfLand As Short
    ''' <summary>
    ''' The two Double widths are concatenated into the SQL text as their default string form,
    ''' unquoted.
    ''' </summary>
    Private mdLandWidth As Double
    Private mdApproachRoadWidth As Double
    Private miisApproveBuildingPlan As Short
    Private miIsPlotAffectedBy As Short
    ''' <summary>
    ''' The String fields start as empty strings, so a fresh instance inserts empty text rather than
    ''' passing Nothing to the quoting call.
    ''' </summary>
    Private msPlotAffectedBy As String = ""
    Private miIsCopyofSubDivision As Short
    Private miIsNOCOfFire As Short
    Private miConstructionOfSite As Short
    Private miIsLegelCertificate As Short
    Private miIsNOCFromSides As Short
    Private miIsNecessaryClerance As Short
    Private miIsRecordForOwner As Short
    Private msRecordOwnerValue As String = ""
    Private miIsDimension As Short
    Private miIsDemarcation As Short
    Private miIsPlotLocated As Short
    Private msPlotLocatedValue As String = ""
    Private miIsConstRegularized As Short
    Private miIsNoApproachRoad As Short


    ''' <summary>
    ''' ObjectionID is only written by Ini_Objection and Create; Update neither sets it nor uses it
    ''' in its filter.
    ''' </summary>
    Public Property ObjectionID() As Long
        Get
            ObjectionID = miObjectionID
        End Get

        Set(ByVal Value As Long)
            miObjectionID = Value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            ProposalID = miProposalID
        End Get

        Set(ByVal Value As Long)
            miProposalID = Value
        End Set
    End Property

    Public Property ObjectionType() As Short
        Get
            ObjectionType = miObjectionType
        End Get

        Set(ByVal Value As Short)
            miObjectionType = Value
        End Set
    End Property

    Public Property IsOwnerShipDocument() As Short
        Get
            IsOwnerShipDocument = miIsOwnerShipDocument
        End Get

        Set(ByVal Value As Short)
            miIsOwnerShipDocument = Value
        End Set
    End Property

    Public Property IsAreaAsPerDocument() As Short
        Get
            IsAreaAsPerDocument = miIsAreaAsPerDocument
        End Get

        Set(ByVal Value As Short)
            miIsAreaAsPerDocument = Value
        End Set
    End Property

    Public Property IsEvidence() As Short
        Get
            IsEvidence = miIsEvidence
        End Get

        Set(ByVal Value As Short)
            miIsEvidence = Value
        End Set
    End Property
    Public Property IsBuildingPlan() As Short
        Get
            IsBuildingPlan = miIsBuildingPlan
        End Get

        Set(ByVal Value As Short)
            miIsBuildingPlan = Value
        End Set
    End Property
    Public Property IsWidthOfLand() As Short
        Get
            IsWidthOfLand = miIsWidthOfLand
        End Get

        Set(ByVal Value As Short)
            miIsWidthOfLand = Value
        End Set
    End Property
    Public Property LandWidth() As Double
        Get
            LandWidth = mdLandWidth
        End Get

        Set(ByVal Value As Double)
            mdLandWidth = Value
        End Set
    End Property
    Public Property ApproachRoadWidth() As Double
        Get
            ApproachRoadWidth = mdApproachRoadWidth
        End Get

        Set(ByVal Value As Double)
            mdApproachRoadWidth = Value
        End Set
    End Property
    Public Property IsApproveBuildingPlan() As Short
        Get
            IsApproveBuildingPlan = miisApproveBuildingPlan
        End Get

        Set(ByVal Value As Short)
            miisApproveBuildingPlan = Value
        End Set
    End Property
    Public Property IsPlotAffectedBy() As Short
        Get
            IsPlotAffectedBy = miIsPlotAffectedBy
        End Get

        Set(ByVal Value As Short)
            miIsPlotAffectedBy = Value
        End Set
    End Property
    ''' <summary>
    ''' PlotAffectedValue is the property name for the msPlotAffectedBy field, which maps to the
    ''' PLOTAFFECTEDVALUE column.
    ''' </summary>
    Public Property PlotAffectedValue() As String
        Get
            PlotAffectedValue = msPlotAffectedBy
        End Get

        Set(ByVal Value As String)
            msPlotAffectedBy = Value
        End Set
    End Property
    Public Property IsCopyOfSubDivision() As Short
        Get
            IsCopyOfSubDivision = miIsCopyofSubDivision
        End Get

        Set(ByVal Value As Short)
            miIsCopyofSubDivision = Value
        End Set
    End Property
    Public Property IsNOCOfFire() As Short
        Get
            IsNOCOfFire = miIsNOCOfFire
        End Get

        Set(ByVal Value As Short)
            miIsNOCOfFire = Value
        End Set
    End Property
    ''' <summary>
    ''' This property reads and writes miConstructionOfSite, which maps to the ISCONSTRUCTIONOFSITE
    ''' column.
    ''' </summary>
    Public Property IsConstructionOfSite() As Short
        Get
            IsConstructionOfSite = miConstructionOfSite
        End Get

        Set(ByVal Value As Short)
            miConstructionOfSite = Value
        End Set
    End Property
    ''' <summary>
    ''' The spelling "Legel" is used for the property and field, but the column read and written is
    ''' ISLEGALCERTIFICATE.
    ''' </summary>
    Public Property IsLegelCertificate() As Short
        Get
            IsLegelCertificate = miIsLegelCertificate
        End Get

        Set(ByVal Value As Short)
            miIsLegelCertificate = Value
        End Set
    End Property
    Public Property IsNOCFromSides() As Short
        Get
            IsNOCFromSides = miIsNOCFromSides
        End Get

        Set(ByVal Value As Short)
            miIsNOCFromSides = Value
        End Set
    End Property
    Public Property IsNecessaryClerance() As Short
        Get
            IsNecessaryClerance = miIsNecessaryClerance
        End Get

        Set(ByVal Value As Short)
            miIsNecessaryClerance = Value
        End Set
    End Property
    Public Property IsRecordForOwner() As Short
        Get
            IsRecordForOwner = miIsRecordForOwner
        End Get

        Set(ByVal Value As Short)
            miIsRecordForOwner = Value
        End Set
    End Property
    Public Property RecordOwnerValue() As String
        Get
            RecordOwnerValue = msRecordOwnerValue
        End Get

        Set(ByVal Value As String)
            msRecordOwnerValue = Value
        End Set
    End Property
    Public Property IsDimension() As Short
        Get
            IsDimension = miIsDimension
        End Get

        Set(ByVal Value As Short)
            miIsDimension = Value
        End Set
    End Property
    Public Property IsDemarcation() As Short
        Get
            IsDemarcation = miIsDemarcation
        End Get

        Set(ByVal Value As Short)
            miIsDemarcation = Value
        End Set
    End Property
    Public Property IsPlotLocated() As Short
        Get
            IsPlotLocated = miIsPlotLocated
        End Get

        Set(ByVal Value As Short)
            miIsPlotLocated = Value
        End Set
    End Property
    Public Property PlotLocatedValue() As String
        Get
            PlotLocatedValue = msPlotLocatedValue
        End Get

        Set(ByVal Value As String)
            msPlotLocatedValue = Value
        End Set
    End Property
    ''' <summary>
    ''' The property name is spelled out, while the field and column use the shorter
    ''' ISCONSTREGULARIZED form.
    ''' </summary>
    Public Property IsConstructionRegularized() As Short
        Get
            IsConstructionRegularized = miIsConstRegularized
        End Get

        Set(ByVal Value As Short)
            miIsConstRegularized = Value
        End Set
    End Property
    Public Property IsNoApproachRoad() As Short
        Get
            IsNoApproachRoad = miIsNoApproachRoad
        End Get

        Set(ByVal Value As Short)
            miIsNoApproachRoad = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies every column of the given row into the properties. With Option Strict Off, each
    ''' Object returned by Item is converted implicitly to the property's type, so a DBNull or
    ''' non-numeric value in any column makes that conversion throw, leaving the fields set up to
    ''' that column already changed.
    ''' </summary>
    Friend Sub Ini_Objection(ByVal pyDataRow As DataRow)
        ObjectionID = pyDataRow.Item("OBJECTIONID")
        ProposalID = pyDataRow.Item("PROPOSALID")
        ObjectionType = pyDataRow.Item("OBJECTIONTYPE")
        IsOwnerShipDocument = pyDataRow.Item("ISOWNERSHIPDOCUMENT")
        IsAreaAsPerDocument = pyDataRow.Item("ISAREAASPERDOCUMENT")
        IsEvidence = pyDataRow.Item("ISEVIDENCE")
        IsBuildingPlan = pyDataRow.Item("ISBUILDINGPLAN")
        IsWidthOfLand = pyDataRow.Item("ISWIDTHOFLAND")
        LandWidth = pyDataRow.Item("LANDWIDTH")
        ApproachRoadWidth = pyDataRow.Item("APPROACHROADWIDTH")
        IsApproveBuildingPlan = pyDataRow.Item("ISAPPROVEBUILDINGPLAN")
        IsPlotAffectedBy = pyDataRow.Item("ISPLOTAFFECTEDBY")
        ' This string column is assigned to PlotAffectedValue, so it fills msPlotAffectedBy.
        PlotAffectedValue = pyDataRow.Item("PLOTAFFECTEDVALUE")
        IsCopyOfSubDivision = pyDataRow.Item("ISCOPYOFSUBDIVISION")
        IsNOCOfFire = pyDataRow.Item("ISNOCOFFIRE")
        IsConstructionOfSite = pyDataRow.Item("ISCONSTRUCTIONOFSITE")
        IsLegelCertificate = pyDataRow.Item("ISLEGALCERTIFICATE")
        IsNOCFromSides = pyDataRow.Item("ISNOCFROMSIDES")
        IsNecessaryClerance = pyDataRow.Item("ISNECESSARYCLERANCE")
        IsRecordForOwner = pyDataRow.Item("ISRECORDFOROWNER")
        RecordOwnerValue = pyDataRow.Item("RECORDOWNERVALUE")
        IsDimension = pyDataRow.Item("ISDIMENSION")
        IsDemarcation = pyDataRow.Item("ISDEMARCATION")
        IsPlotLocated = pyDataRow.Item("ISPLOTLOCATED")
        PlotLocatedValue = pyDataRow.Item("PLOTLOCATEDVALUE")
        ' The ISCONSTREGULARIZED column feeds IsConstructionRegularized, matching the column name
        ' Create and Update write.
        IsConstructionRegularized = pyDataRow.Item("ISCONSTREGULARIZED")
        IsNoApproachRoad = pyDataRow.Item("ISNOAPPROACHROAD")
    End Sub


    ''' <summary>
    ''' Loads the checklist for one proposal and objection type into this instance. No value is
    ''' assigned to the function name, so callers get Nothing back and must read the properties
    ''' instead. If no row matches, every field keeps its previous value.
    ''' </summary>
    Public Function getObjectionDetails(ByVal plProposalID As Integer, ByVal piObjectionType As Short)
        Dim lsSQL As New StringBuilder
        Dim lDataset As New DataSet
        Try
            ' Both values are numeric and are appended straight into the SQL text; for example
            ' ProposalID 42 and type 1 give "WHERE ProposalID = 42 AND ObjectionType =1".
            lsSQL.Append(" select * From PELNETIX_OBJECTIONCHECKLIST WHERE ProposalID = ").Append(plProposalID).Append(" AND ObjectionType =").Append(piObjectionType)
            ' The empty string and Nothing arguments are passed through to GetData as they stand,
            ' and the query runs against TCDataSource.
            lDataset = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            ' If more than one row shares the proposal and type, only the first row returned is
            ' used and any others are ignored.
            If lDataset.Tables(0).Rows.Count > 0 Then
                Ini_Objection(lDataset.Tables(0).Rows(0))
            End If
        Catch lExcep As Exception
            ' The failure is logged with today's date and the method name, then Throw rethrows the
            ' same exception so the caller still sees it with its original stack trace.
            clsFunctions.ErrorLog(Today, "GETOBJECTIONDETAILS", "PELNETIX_OBJECTIONCHECKLIST ", "GETOBJECTIONDETAILS", lExcep.Message)
            Throw

        Finally
            ' Clearing these locals in Finally happens on both the success path and the failure
            ' path.
            lsSQL = Nothing
            lDataset = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Inserts the current field values as a new row. OBJECTIONID is left out of the column list,
    ''' and the value returned by AddData is stored in miObjectionID and also returned, so after
    ''' this call ObjectionID holds that returned value.
    ''' </summary>
    Public Function Create()
        Dim lsSQL As New StringBuilder
        Try
            ' The column list and the values list must stay in the same order, with 26 entries
            ' each; adding or moving a column means changing both lists. Numeric fields are
            ' concatenated bare, while each of the three String fields goes through
            ' clsFunctions.GetQuote with False before it is placed in the values list.
            lsSQL.Append(" Insert Into PELNETIX_OBJECTIONCHECKLIST ").Append(" (PROPOSALID,OBJECTIONTYPE,ISOWNERSHIPDOCUMENT,ISAREAASPERDOCUMENT,").Append(" ISEVIDENCE,ISBUILDINGPLAN,ISWIDTHOFLAND,LANDWIDTH,APPROACHROADWIDTH,ISAPPROVEBUILDINGPLAN,").Append(" ISPLOTAFFECTEDBY,PLOTAFFECTEDVALUE,ISCOPYOFSUBDIVISION,ISNOCOFFIRE,ISCONSTRUCTIONOFSITE,").Append(" ISLEGALCERTIFICATE,ISNOCFROMSIDES,ISNECESSARYCLERANCE,ISRECORDFOROWNER,RECORDOWNERVALUE,").Append(" ISDIMENSION,ISDEMARCATION,ISPLOTLOCATED,PLOTLOCATEDVALUE,ISCONSTREGULARIZED,ISNOAPPROACHROAD ) ").Append(" Values (").Append(ProposalID & "," & miObjectionType & "," & miIsOwnerShipDocument & "," & miIsAreaAsPerDocument & ",").Append(miIsEvidence & "," & miIsBuildingPlan & "," & miIsWidthOfLand & "," & mdLandWidth & "," & mdApproachRoadWidth & "," & miisApproveBuildingPlan & ",").Append(miIsPlotAffectedBy & "," & clsFunctions.GetQuote(msPlotAffectedBy, False) & "," & miIsCopyofSubDivision & "," & miIsNOCOfFire & "," & miConstructionOfSite & ",").Append(miIsLegelCertificate & "," & miIsNOCFromSides & "," & miIsNecessaryClerance & "," & miIsRecordForOwner & "," & clsFunctions.GetQuote(msRecordOwnerValue, False) & ",").Append(miIsDimension & "," & miIsDemarcation & "," & miIsPlotLocated & "," & clsFunctions.GetQuote(msPlotLocatedValue, False) & "," & miIsConstRegularized & "," & miIsNoApproachRoad).Append(")")

            ' AddData receives the table name as well as the statement and connection name, and
            ' its result becomes the object's ObjectionID.
            miObjectionID = clsDataAccessFunctions.AddData(lsSQL.ToString, "PELNETIX_OBJECTIONCHECKLIST", "TCDataSource", Nothing)
            Create = miObjectionID
        Catch lExcep As Exception
            clsFunctions.ErrorLog(Today, "Create", "PELNETIX_OBJECTIONCHECKLIST ", "Create", lExcep.Message)
            Throw

        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every checklist column except ProposalID, ObjectionType and ObjectionID. It relies
    ''' on miProposalID and miObjectionType already holding the target key, which is usually the
    ''' case after getObjectionDetails or Create.
    ''' </summary>
    Public Sub Update()
        Try
            Dim lsSQL As String
            ' A plain String is built here, not a StringBuilder as in the other methods, but the
            ' result is the same single statement.
            lsSQL = "UPDATE PELNETIX_OBJECTIONCHECKLIST SET "
            ' The vbNewLine breaks only separate the SET assignments as whitespace in the SQL
            ' text. The three text columns use the same GetQuote call with False as in Create, so
            ' both methods write strings in the same form.
            lsSQL = lsSQL & " ISOWNERSHIPDOCUMENT = " & miIsOwnerShipDocument & "," & vbNewLine & " ISAREAASPERDOCUMENT = " & miIsAreaAsPerDocument & "," & vbNewLine & " ISEVIDENCE = " & miIsEvidence & "," & vbNewLine & " ISBUILDINGPLAN = " & miIsBuildingPlan & "," & vbNewLine & " ISWIDTHOFLAND = " & miIsWidthOfLand & "," & vbNewLine & " LANDWIDTH = " & mdLandWidth & "," & vbNewLine & " APPROACHROADWIDTH = " & mdApproachRoadWidth & "," & vbNewLine & " ISAPPROVEBUILDINGPLAN = " & miisApproveBuildingPlan & "," & vbNewLine & " ISPLOTAFFECTEDBY = " & miIsPlotAffectedBy & "," & vbNewLine & " PLOTAFFECTEDVALUE = " & clsFunctions.GetQuote(msPlotAffectedBy, False) & "," & vbNewLine & " ISCOPYOFSUBDIVISION = " & miIsCopyofSubDivision & "," & vbNewLine & " ISNOCOFFIRE = " & miIsNOCOfFire & "," & vbNewLine & " ISCONSTRUCTIONOFSITE = " & miConstructionOfSite & "," & vbNewLine & " ISLEGALCERTIFICATE = " & miIsLegelCertificate & "," & vbNewLine & " ISNOCFROMSIDES = " & miIsNOCFromSides & "," & vbNewLine & " ISNECESSARYCLERANCE = " & miIsNecessaryClerance & "," & vbNewLine & " ISRECORDFOROWNER = " & miIsRecordForOwner & "," & vbNewLine & " RECORDOWNERVALUE = " & clsFunctions.GetQuote(msRecordOwnerValue, False) & "," & vbNewLine & " ISDIMENSION = " & miIsDimension & "," & vbNewLine & " ISDEMARCATION = " & miIsDemarcation & "," & vbNewLine & " ISPLOTLOCATED = " & miIsPlotLocated & "," & vbNewLine & " PLOTLOCATEDVALUE = " & clsFunctions.GetQuote(msPlotLocatedValue, False) & "," & vbNewLine & " ISCONSTREGULARIZED = " & miIsConstRegularized & "," & vbNewLine & " ISNOAPPROACHROAD = " & miIsNoApproachRoad
            ' The filter is on ProposalID and ObjectionType rather than ObjectionID, so every row
            ' with that pair is overwritten with the same values.
            lsSQL = lsSQL & " WHERE ProposalID = " & miProposalID & " And ObjectionType = " & miObjectionType

            ' The statement is run against TCDataSource, and nothing is returned to the caller.
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)

        Catch lExcep As Exception
            ' Logs with a fully qualified source name, unlike the other two methods, then rethrows
            ' the original exception.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.PELNETIX_OBJECTIONCHECKLIST", "PELNETIX_OBJECTIONCHECKLIST", "Update", lExcep.Message)
            Throw
        Finally
        End Try
    End Sub


End Class
