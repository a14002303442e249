Option Explicit On
Imports System.Data.OracleClient
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions

Public Class BP_TDRSurveyReport

#Region "Enumeration for Stage"
    ''' <summary>
    ''' Stage numbering for survey reports. None is 0 and the four stages run from 1 to 4. The stage
    ''' arguments of GetSurveyDetails and GetDRCSurveyDetails are Shorts compared directly against
    ''' the StageID column, so a caller passing a member hands over its integer value, for example
    ''' StageIII as 3. Those methods treat -1, not None, as "no stage filter".
    ''' </summary>
    Public Enum StageType
        None = 0
        StageI = 1
        StageII = 2
        StageIII = 3
        StageIV = 4
    End Enum

#End Region

#Region "Private Variables"
    ''' <summary>
    ''' Backing fields mirror one row of BP_TDRSurveyReport. Initialize_Data fills them through the
    ''' properties, but Create and Update read the fields directly when building SQL. mlSurveyID is
    ''' the row key: Create sets it from the insert result, and Update uses it as its only WHERE
    ''' condition.
    ''' </summary>
    Private mlSurveyID As Long
    Private mlStageID As Long
    ''' <summary>
    ''' The four attachment fields hold numeric identifiers and are written into the SQL as bare
    ''' numbers, so 0 is stored for any that were never set.
    ''' </summary>
    Private mlRecordRightAttachID As Long
    Private mlPossessionReceiptAttachID As Long
    Private mlTILRJMPlanAttachID As Long
    Private mlPhotographAttachID As Long
    Private msOwnerName As String
    Private msApplicantName As String
    Private msAppReservation As String
    Private mdAreaTransfer As Double
    ''' <summary>
    ''' Stored in column ZoneType and exposed as the Zone property; the three names differ, so all
    ''' three must be kept in step when renaming.
    ''' </summary>
    Private mlZoneType As Long
    Private msDetailsofLand As String
    Private msPossesionReceiptNo As String
    Private mdFSICredit As Double
    Private msULCOrderNo As String
    ''' <summary>
    ''' Yes/no flags are kept as Short rather than Boolean and are concatenated into the SQL as
    ''' plain numbers, so whatever Short value the caller sets is stored unchanged.
    ''' </summary>
    Private miIsCompoundWallGate As Short
    Private msCompoundWallRemarks As String
    Private miIsInfoBoardDispaly As Short
    Private miIsPlotLevel As Short
    Private msIsPlotLevelRemarks As String
    ''' <summary>
    ''' All date fields start at 1 January 1900, the same date GetDRCSurveyDetails treats as "no
    ''' date". A date that is never set is therefore inserted or updated as that value rather than
    ''' left out.
    ''' </summary>
    Private mdtJointMeasureDate As Date = New Date(1900, 1, 1)
    Private mdtPublicDate As Date = New Date(1900, 1, 1)
    Private mdtClearanceDate As Date = New Date(1900, 1, 1)
    Private mlCreatedByPostID As Long
    Private mdtCreatedOn As Date = New Date(1900, 1, 1)
    ''' <summary>
    ''' Links the survey to a proposal. GetSurveyDetails filters on it and GetDRCSurveyDetails joins
    ''' other tables on it. Create inserts it, but Update does not rewrite it, so changing it after
    ''' the row exists has no effect in the database.
    ''' </summary>
    Private mlProposalID As Long
    Private msGovernmentNoAndDate As String
#End Region

#Region "Properties"
    ''' <summary>
    ''' To Get and Set SurveyID
    ''' </summary>
    Public Property SurveyID() As Long
        Get
            Return mlSurveyID
        End Get
        Set(ByVal value As Long)
            mlSurveyID = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set StageID
    ''' </summary>
    Public Property StageID() As Long
        Get
            Return mlStageID
        End Get
        Set(ByVal value As Long)
            mlStageID = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set RecordRightAttachID
    ''' </summary>
    Public Property RecordOfRightAttach() As Long
        Get
            ' Backed by mlRecordRightAttachID and stored in column RecordRightAttachID; the
            ' property name matches neither of them.
            Return mlRecordRightAttachID
        End Get
        Set(ByVal value As Long)
            mlRecordRightAttachID = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set PossessionReceiptAttachID
    ''' </summary>
    Public Property PossessionReceiptAttach() As Long
        Get
            Return mlPossessionReceiptAttachID
        End Get
        Set(ByVal value As Long)
            mlPossessionReceiptAttachID = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set TILRJMPlanAttach
    ''' </summary>
    Public Property TILRJMPlanAttach() As Long
        Get
            Return mlTILRJMPlanAttachID
        End Get
        Set(ByVal value As Long)
            mlTILRJMPlanAttachID = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set PhotographAttach
    ''' </summary>
    Public Property PhotographAttach() As Long
        Get
            Return mlPhotographAttachID
        End Get
        Set(ByVal value As Long)
            mlPhotographAttachID = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set OwnerName
    ''' </summary>
    Public Property OwnerName() As String
        Get
            Return msOwnerName
        End Get
        Set(ByVal value As String)
            msOwnerName = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set ApplicantName
    ''' </summary>
    Public Property ApplicantName() As String
        Get
            Return msApplicantName
        End Get
        Set(ByVal value As String)
            msApplicantName = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set ApplicantionReservation
    ''' </summary>
    Public Property ApplicantionReservation() As String
        Get
            Return msAppReservation
        End Get
        Set(ByVal value As String)
            msAppReservation = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set AreaTransfer
    ''' </summary>
    Public Property AreaTransfer() As Double
        Get
            Return mdAreaTransfer
        End Get
        Set(ByVal value As Double)
            mdAreaTransfer = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set Zone
    ''' </summary>
    Public Property Zone() As Long
        Get
            Return mlZoneType
        End Get
        Set(ByVal value As Long)
            mlZoneType = value
        End Set
    End Property


    ''' <summary>
    ''' To Get and Set DetailsofLand
    ''' </summary>
    Public Property DetailsofLand() As String
        Get
            Return msDetailsofLand
        End Get
        Set(ByVal value As String)
            msDetailsofLand = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set PossesionReceiptNo
    ''' </summary>
    Public Property PossesionReceiptNo() As String
        Get
            Return msPossesionReceiptNo
        End Get
        Set(ByVal value As String)
            msPossesionReceiptNo = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set FSICreditOfBUA
    ''' </summary>
    Public Property FSICreditOfBUA() As Double
        Get
            Return mdFSICredit
        End Get
        Set(ByVal value As Double)
            mdFSICredit = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set ULCOrderNo
    ''' </summary>
    Public Property ULCOrderNo() As String
        Get
            Return msULCOrderNo
        End Get
        Set(ByVal value As String)
            msULCOrderNo = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set IsCompoundWallGate
    ''' </summary>
    Public Property IsCompoundWallGate() As Short
        Get
            Return miIsCompoundWallGate
        End Get
        Set(ByVal value As Short)
            miIsCompoundWallGate = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set CompoundWallRemarks
    ''' </summary>
    Public Property CompoundWallRemarks() As String
        Get
            Return msCompoundWallRemarks
        End Get
        Set(ByVal value As String)
            msCompoundWallRemarks = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set IsInformBoardDisplay
    ''' </summary>
    Public Property IsInformBoardDisplay() As Short
        Get
            ' Stored in column IsInfoBoardDispaly. Initialize_Data, Create and Update must all use
            ' that exact spelling of the column.
            Return miIsInfoBoardDispaly
        End Get
        Set(ByVal value As Short)
            miIsInfoBoardDispaly = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set IsIsPlotLevelAsPerRequirement
    ''' </summary>
    Public Property IsIsPlotLevelAsPerRequirement() As Short
        Get
            ' Stored in column IsPlotLevel, whose name differs from the property.
            Return miIsPlotLevel
        End Get
        Set(ByVal value As Short)
            miIsPlotLevel = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set IsPlotLevelRemarks
    ''' </summary>
    Public Property IsPlotLevelRemarks() As String
        Get
            Return msIsPlotLevelRemarks
        End Get
        Set(ByVal value As String)
            msIsPlotLevelRemarks = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set JointMeasurePlanDate
    ''' </summary>
    Public Property JointMeasurementPlanDate() As Date
        Get
            Return mdtJointMeasureDate
        End Get
        Set(ByVal value As Date)
            mdtJointMeasureDate = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set PublicNoticeDate
    ''' </summary>
    Public Property PublicNoticeDate() As Date
        Get
            Return mdtPublicDate
        End Get
        Set(ByVal value As Date)
            mdtPublicDate = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set TitleClearanceDate
    ''' </summary>
    Public Property TitleClearanceDate() As Date
        Get
            Return mdtClearanceDate
        End Get
        Set(ByVal value As Date)
            mdtClearanceDate = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set CreatedByPostID
    ''' </summary>
    Public Property CreatedByPostID() As Long
        Get
            Return mlCreatedByPostID
        End Get
        Set(ByVal value As Long)
            mlCreatedByPostID = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set CreatedOn
    ''' </summary>
    Public Property CreatedOn() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal value As Date)
            mdtCreatedOn = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set ProposalID
    ''' </summary>
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal value As Long)
            mlProposalID = value
        End Set
    End Property

    ''' <summary>
    ''' To Get and Set GovernmentNoAndDateIssue
    ''' </summary>
    Public Property GovernmentNoAndDateIssue() As String
        Get
            Return msGovernmentNoAndDate
        End Get
        Set(ByVal value As String)
            msGovernmentNoAndDate = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Get TDR Survey Details
    ''' </summary>
    Public Function GetSurveyDetails(ByVal plProposalID As Long, ByVal piStageType As Short, _
                        Optional ByVal plTDRSurveyID As Long = -1)

        ' Loads one survey into this instance's properties rather than returning it. Any argument
        ' passed as -1 drops its filter, and the remaining filters stack with And. For example,
        ' plProposalID 15 and piStageType 2 give "Select * From BP_TDRSurveyReport where 1=1  And
        ' ProposalID = 15 And StageID = 2". The caller learns the outcome through SurveyID.
        Dim lsSQL As String
        Dim ldtbList As DataTable

        Try

            ' "where 1=1" is always true, so each optional filter below can begin with And whether
            ' or not an earlier one was added.
            lsSQL = " Select * From BP_TDRSurveyReport where 1=1 "

            If Not plProposalID = -1 Then
                lsSQL = lsSQL & " And ProposalID = " & CStr(plProposalID)
            End If

            If piStageType <> -1 Then
                lsSQL = lsSQL & " And StageID = " & piStageType
            End If
            If plTDRSurveyID <> -1 Then
                lsSQL = lsSQL & " And SurveyID = " & CStr(plTDRSurveyID)
            End If

            ' Only the first table of the returned DataSet is used; the query produces a single
            ' result set.
            ldtbList = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' When several rows match, only the first row as returned is loaded, and the query
            ' sets no order. With no match, SurveyID becomes 0 and every other property keeps its
            ' previous value, so callers should test SurveyID before reading the rest.
            If ldtbList.Rows.Count > 0 Then
                Initialize_Data(ldtbList.Rows(0))
            Else
                SurveyID = 0
            End If

        Catch ex As Exception
            ' Exceptions end up here and are logged, not rethrown, and SurveyID is forced to 0 as
            ' "not found". This includes a failed column conversion inside Initialize_Data.
            ' Properties assigned before such a failure keep their new values.
            SurveyID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_TDRSurveyReport", "GetSurveyDetails", ex.Message)
        Finally
            ldtbList = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Initialize the properties from a data row
    ''' </summary>
    Friend Sub Initialize_Data(ByVal pyDataRow As DataRow)

        ' Copies one row into the properties by column name. Several columns are named differently
        ' from their properties: ZoneType feeds Zone, FSICredit feeds FSICreditOfBUA,
        ' AppReservation feeds ApplicantionReservation and GovernmentIssueNo feeds
        ' GovernmentNoAndDateIssue. Each assignment relies on implicit conversion from the row's
        ' Object value. A missing column, or a value that cannot convert, throws and stops the
        ' copy at that point.
        SurveyID = pyDataRow("SurveyID")
        StageID = pyDataRow("StageID")
        RecordOfRightAttach = pyDataRow("RecordRightAttachID")
        PossessionReceiptAttach = pyDataRow("PossessionReceiptAttachID")
        TILRJMPlanAttach = pyDataRow("TILRJMPlanAttachID")
        PhotographAttach = pyDataRow("PhotographAttachID")
        OwnerName = pyDataRow("OwnerName")
        ApplicantName = pyDataRow("ApplicantName")
        ApplicantionReservation = pyDataRow("AppReservation")
        AreaTransfer = pyDataRow("AreaTransfer")
        Zone = pyDataRow("ZoneType")
        DetailsofLand = pyDataRow("DetailsofLand")
        PossesionReceiptNo = pyDataRow("PossesionReceiptNo")
        FSICreditOfBUA = pyDataRow("FSICredit")
        ULCOrderNo = pyDataRow("ULCOrderNo")
        IsCompoundWallGate = pyDataRow("IsCompoundWallGate")
        CompoundWallRemarks = pyDataRow("CompoundWallRemarks")
        IsInformBoardDisplay = pyDataRow("IsInfoBoardDispaly")
        IsIsPlotLevelAsPerRequirement = pyDataRow("IsPlotLevel")
        IsPlotLevelRemarks = pyDataRow("IsPlotLevelRemarks")
        JointMeasurementPlanDate = pyDataRow("JointMeasureDate")
        PublicNoticeDate = pyDataRow("PublicDate")
        TitleClearanceDate = pyDataRow("ClearanceDate")
        CreatedByPostID = pyDataRow("CreatedByPostID")
        CreatedOn = pyDataRow("CreatedOn")
        ProposalID = pyDataRow("ProposalID")
        GovernmentNoAndDateIssue = pyDataRow("GovernmentIssueNo")

    End Sub

    ''' <summary>
    ''' To Create Record in database
    ''' Returns 0 if insert fails, >0 if insert succeeds 
    ''' </summary>
    Public Function Create()

        ' Inserts every field except SurveyID, whose value comes back from AddData. The column
        ' list and the VALUES list must stay in the same order, 26 items each, so a new column has
        ' to be added at the matching position in both. Text and date fields go through GetQuote,
        ' while numeric ones are concatenated bare.
        Dim lbFlag As Boolean
        Dim lsSQL As String
        Dim lbTransFlag As Boolean


        Try
            ' The transaction is opened before the statement is built, so an exception anywhere
            ' below reaches the rollback in the handler.
            lbFlag = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")

            lsSQL = "INSERT INTO BP_TDRSurveyReport(StageID,RecordRightAttachID,PossessionReceiptAttachID,TILRJMPlanAttachID,PhotographAttachID, "
            lsSQL = lsSQL & " OwnerName,ApplicantName,AppReservation,AreaTransfer,ZoneType,DetailsofLand,PossesionReceiptNo,FSICredit, "
            lsSQL = lsSQL & " ULCOrderNo,IsCompoundWallGate,CompoundWallRemarks,IsInfoBoardDispaly,IsPlotLevel,IsPlotLevelRemarks, "
            lsSQL = lsSQL & " JointMeasureDate,PublicDate,ClearanceDate,CreatedByPostID,CreatedOn, ProposalID,GovernmentIssueNo )" & vbCrLf & _
            "VALUES(" & mlStageID & "," & mlRecordRightAttachID & "," & mlPossessionReceiptAttachID & "," & mlTILRJMPlanAttachID & "," & mlPhotographAttachID & ","
            lsSQL = lsSQL & GetQuote(msOwnerName, False) & "," & GetQuote(msApplicantName, False) & "," & GetQuote(msAppReservation, False) & "," & mdAreaTransfer & "," _
            & mlZoneType & "," & GetQuote(msDetailsofLand, False) & "," & GetQuote(msPossesionReceiptNo, False) & "," & mdFSICredit & ","
            lsSQL = lsSQL & GetQuote(msULCOrderNo, False) & "," & miIsCompoundWallGate & "," & GetQuote(msCompoundWallRemarks, False) & "," & miIsInfoBoardDispaly & "," & miIsPlotLevel & "," & GetQuote(msIsPlotLevelRemarks, False) & ","
            lsSQL = lsSQL & GetQuote(mdtJointMeasureDate, False) & "," & GetQuote(mdtPublicDate, False) & "," & GetQuote(mdtClearanceDate, False) & "," & mlCreatedByPostID & "," & GetQuote(mdtCreatedOn, False) & ","
            lsSQL = lsSQL & mlProposalID & " , " & GetQuote(msGovernmentNoAndDate, False) & " ) " & vbCrLf

            ' The value returned by AddData becomes both mlSurveyID and the function's result, so
            ' a later Update on this instance targets the new row.
            mlSurveyID = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsSQL, "BP_TDRSurveyReport", "TCDataSource", Nothing)

            lbTransFlag = True
            ' The commit is reached only when building the statement and running AddData both
            ' finished without throwing.
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbTransFlag, "DataSource")
            Return mlSurveyID

        Catch ex As Exception
            ' On any failure the transaction is rolled back, the message is logged and 0 is
            ' returned. mlSurveyID keeps whatever it held before, because the assignment above
            ' completes only if AddData returns.
            lbTransFlag = True
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbTransFlag, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_TDRSurveyReport", "Create", ex.Message)
            Return 0
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Update Values into the database
    ''' </summary>
    Public Function Update()

        ' Rewrites every column of the row identified by mlSurveyID from the current fields, so
        ' SurveyID must be set first, for example by GetSurveyDetails or Create. Fields that were
        ' never loaded are written with their current values, such as 0, Nothing or the 1900 date.
        ' SurveyID and ProposalID are not in the SET list. Returns True after commit and False
        ' after rollback.
        Dim lbFlag As Boolean

        Dim lsSQL As String
        Dim lbTransFlag As Boolean

        Try
            lbFlag = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSQL = "UPDATE BP_TDRSurveyReport SET "
            ' Each assignment is followed by a comma and a line break, except the last one,
            ' CreatedOn. A column added at the end needs a comma inserted after CreatedOn, or the
            ' statement will not parse.
            lsSQL = lsSQL & " StageID = " & mlStageID & "," & vbCrLf & " RecordRightAttachID = " & mlRecordRightAttachID & "," & vbCrLf & _
            " PossessionReceiptAttachID = " & mlPossessionReceiptAttachID & "," & vbCrLf & " TILRJMPlanAttachID = " & mlTILRJMPlanAttachID & "," & vbCrLf & _
            " PhotographAttachID = " & mlPhotographAttachID & "," & vbCrLf & " OwnerName = " & GetQuote(msOwnerName, False) & "," & vbCrLf & _
            " ApplicantName = " & GetQuote(msApplicantName, False) & "," & vbCrLf & " AppReservation = " & GetQuote(msAppReservation, False) & "," & vbCrLf & _
            " AreaTransfer = " & mdAreaTransfer & "," & vbCrLf & " ZoneType = " & mlZoneType & "," & vbCrLf & _
            " DetailsofLand = " & GetQuote(msDetailsofLand, False) & "," & vbCrLf & " PossesionReceiptNo = " & GetQuote(msPossesionReceiptNo, False) & "," & vbCrLf & _
            " FSICredit = " & mdFSICredit & "," & vbCrLf & " ULCOrderNo = " & GetQuote(msULCOrderNo, False) & "," & vbCrLf & _
            " IsCompoundWallGate = " & miIsCompoundWallGate & "," & vbCrLf & " CompoundWallRemarks = " & GetQuote(msCompoundWallRemarks, False) & "," & vbCrLf & _
            " IsInfoBoardDispaly = " & miIsInfoBoardDispaly & "," & vbCrLf & " IsPlotLevel = " & miIsPlotLevel & "," & vbCrLf & _
            " IsPlotLevelRemarks = " & GetQuote(msIsPlotLevelRemarks, False) & "," & vbCrLf & " JointMeasureDate = " & GetQuote(mdtJointMeasureDate, False) & "," & vbCrLf & _
            " PublicDate = " & GetQuote(mdtPublicDate, False) & "," & vbCrLf & " ClearanceDate = " & GetQuote(mdtClearanceDate, False) & "," & vbCrLf & _
            " CreatedByPostID = " & GetQuote(CStr(mlCreatedByPostID), False) & "," & vbCrLf & " GovernmentIssueNo = " & GetQuote(msGovernmentNoAndDate, False) & "," & vbCrLf & _
            " CreatedOn = " & GetQuote(mdtCreatedOn, False)

            ' The WHERE clause is the only thing limiting the update, so it touches every row
            ' whose SurveyID equals mlSurveyID.
            lsSQL = lsSQL & " WHERE SurveyID = " & mlSurveyID
            RALNETEC.DataAccess.clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)

            lbTransFlag = True
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lbTransFlag, "TCDataSource")
            Return True

        Catch ex As Exception
            ' On failure the transaction is rolled back, the message is logged and False is
            ' returned. Nothing from the failed attempt is kept in the fields.
            lbTransFlag = True
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lbTransFlag, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_TDRSurveyReport", "Update", ex.Message)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Get List of DRC Survey Details
    ''' from database
    ''' </summary>
    Public Function GetDRCSurveyDetails(Optional ByVal piStageType As Short = -1, _
                                            Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                                            Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                            Optional ByVal psDRCNO As String = "", _
                                            Optional ByVal piSector As Long = -1, _
                                            Optional ByVal piReservationID As Integer = -1, _
                                            Optional ByVal piDRCType As Integer = -1) As DataSet

        ' Returns a DataSet for a certificate list, without touching this instance's properties.
        ' Each survey row is joined to BP_SanctionDetails and ELLANO_TemplateProposals on
        ' ProposalID. Because the joins are inner joins, a survey appears only when both other
        ' tables have a row for its proposal, and it appears once per matching combination. Each
        ' filter is skipped at its default: -1, an empty or blank string, or 1 January 1900.
        Dim lstrSQL As New StringBuilder
        Try

            lstrSQL.Append(" Select CCNO as DRCNO,CCDate as DRCDate,DetailsOfLand as Location,AreaTransfer,ZoneType,CertificateType, ").Append(" OwnerName,FSICredit,BCPNO ,ReservationID ,PossesionReceiptNo,BPTDR.ApplicantName as ApplName, ").Append(" PROP.PlotNo as PlotNo, PROP.FinalPlotNo as FinalPlotNo, PROP.HissaNo as HissaNo,").Append("  PROP.CTSNo as CTSNo, PROP.TikaNo as TikaNo, PROP.GutNo as GutNo, PROP.ProposalID as ProposalID ").Append(" FROM BP_TDRSurveyReport as BPTDR  ").Append(" INNER JOIN BP_SanctionDetails as Sanc ON Sanc.ProposalID = BPTDR.ProposalID ").Append(" INNER JOIN ELLANO_TemplateProposals as PROP ON PROP.ProposalID = BPTDR.ProposalID ").Append(" where 1 = 1 ")

            ' Unqualified column names such as StageID, ReservationID, AreaCode and
            ' CertificateType are resolved by the database across the three joined tables.
            If piStageType <> -1 Then
                lstrSQL.Append(" AND StageID = " & piStageType)
            End If

            If piReservationID <> -1 Then
                lstrSQL.Append(" AND ReservationID = " & piReservationID)
            End If

            If piSector <> -1 Then
                lstrSQL.Append(" AND AreaCode = " & piSector)
            End If

            ' Prefix match: the trimmed number has its single quotes doubled and % appended. For
            ' example, "AB'1" becomes CCNO like 'AB''1%', matching any number that starts with
            ' AB'1. A value of only spaces adds no filter.
            If Not Trim(psDRCNO) = "" Then
                lstrSQL.Append(" AND CCNO like '").Append(psDRCNO.Trim.Replace("'", "''")).Append("%'")
            End If

            If piDRCType <> -1 Then
                lstrSQL.Append(" AND CertificateType = " & piDRCType)
            End If

            ' Both date bounds are inclusive and independent. Supplying only pdtFromDate gives an
            ' open-ended "on or after" range, and supplying both with the same date keeps only
            ' certificates dated exactly that day.
            If pdtFromDate <> #1/1/1900# Then
                lstrSQL.Append(" AND CCDate >= ").Append(GetQuote(pdtFromDate, False))
            End If

            If pdtToDate <> #1/1/1900# Then
                lstrSQL.Append(" AND CCDate <= ").Append(GetQuote(pdtToDate, False))
            End If

            Return RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lstrSQL.ToString(), "", Nothing, "TCDataSource", Nothing)

        Catch ex As Exception
            ' The failure is logged and the function ends without a Return, so the caller receives
            ' Nothing and must check for it before using the DataSet.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getProposalMessages", ex.Message)
        Finally
            ' Finally runs after the Return expression above has already been evaluated, so
            ' clearing the builder here does not affect the DataSet handed back.
            lstrSQL = Nothing
        End Try

    End Function

End Class
