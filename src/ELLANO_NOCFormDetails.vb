Option Strict On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

''' <summary>
''' Holds the NOC form row for one proposal in private fields. GetNOCFormDetails loads it by
''' ProposalID, Create inserts the fields as a new row, and Update writes them back. Both Update and
''' the lookup key on ProposalId rather than Id.
''' </summary>
Public Class ELLANO_NOCFormDetails

#Region " Private Vars "
    
    ''' <summary>
    ''' Filled from the ID column by Ini_Process, or from the id AddData returns in Create. Neither
    ''' Update nor GetNOCFormDetails uses it to find a row.
    ''' </summary>
    Private miId As Integer = 0 'To Store Id
    ''' <summary>
    ''' This is the key that ties the object to its stored row: it is the first value of Create's
    ''' INSERT and the WHERE value of Update. It must be set before either call.
    ''' </summary>
    Private mlProposalID As Long = 0 'To Store ProposalID

    ''' <summary>
    ''' Most Integer fields from here on are written into the SQL as plain numbers and read back
    ''' with CInt, so they round-trip as whatever integer codes the caller stores.
    ''' </summary>
    Private miPlotStatus As Integer 'To Store PlotStatus
    Private mdBuildHeight As Double 'To Store BuildHeight
    Private miNoOfTreesAtSite  As Integer 'To Store NoOfTreesAtSite
    Private miNoOfTreePlanted  As Integer 'To Store NoOfTreePlanted
    Private miNoOfTreesCut As Integer  'To Store NoOfTreesCut
    Private miNoOfTreesKept  As Integer 'To Store NoOfTreesKept
    Private msReasonForTreeCutting  As String 'To Store ReasonForTreeCutting

    Private miWaterConnCategoty As Integer 'To Store WaterConnCategoty
    Private msWaterConn_HolderName As String 'To Store WaterConn_HolderName
    Private miWaterConnType As Integer 'To Store WaterConnType
    Private msWaterConnDetails As String 'To Store WaterConnDetails
    Private miWaterConnCondition As Integer 'To Store WaterConnCondition
    Private miIsCurrentBillPaid  As Integer 'To Store IsCurrentBillPaid
    ''' <summary>
    ''' BuildHeight and WaterCharges are Doubles. They are written into the SQL through VB string
    ''' conversion and read back with CDbl.
    ''' </summary>
    Private mdWaterCharges As Double     'To Store WaterCharges

    Private miIsConnectionClose As Integer      'To Store IsConnectionClose

    Private msPropertyTaxNo As String     'To Store PropertyTaxNo
    Private miIsPropTaxBillPaid As Integer  'To Store IsPropTaxBillPaid
    Private miIsAcquisitionOfLand As Integer 'To Store IsAcquisitionOfLand
    Private miIsRoadWidening As Integer 'To Store IsRoadWidening

    Private miIsDPReservation  As Integer 'To Store IsDPReservation
    Private msReservationType As String   'To Store ReservationType

    Private miDeptId As Integer 'To Store DeptId

    Private miLandAquisitionStatus As Integer 'To Store LandAquisitionStatus
    Private miLandPlanningType As Integer 'To Store LandPlanningType
    Private msReceiptNo As String 'To Store ReceiptNo 
    ''' <summary>
    ''' Ini_Process reads this with CDate, so a NULL ReceiptDate column makes the load throw. Create
    ''' and Update pass it through GetQuote like the text fields.
    ''' </summary>
    Private mdtReceiptDate As Date 'To Store ReceiptDate

#End Region

#Region " Public Properties "
    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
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
    Public Property PlotStatus() As Integer
        Get
            Return miPlotStatus
        End Get
        Set(ByVal Value As Integer)
            miPlotStatus = Value
        End Set
    End Property

    Public Property BuildHeight() As Double
        Get
            Return mdBuildHeight
        End Get
        Set(ByVal Value As Double)
            mdBuildHeight = Value
        End Set
    End Property

    Public Property NoOfTreesAtSite() As Integer
        Get
            Return miNoOfTreesAtSite
        End Get
        Set(ByVal Value As Integer)
            miNoOfTreesAtSite = Value
        End Set
    End Property

    Public Property NoOfTreePlanted() As Integer
        Get
            Return miNoOfTreePlanted
        End Get
        Set(ByVal Value As Integer)
            miNoOfTreePlanted = Value
        End Set
    End Property

    Public Property NoOfTreesCut() As Integer
        Get
            Return miNoOfTreesCut
        End Get
        Set(ByVal Value As Integer)
            miNoOfTreesCut = Value
        End Set
    End Property

    Public Property NoOfTreesKept() As Integer
        Get
            Return miNoOfTreesKept
        End Get
        Set(ByVal Value As Integer)
            miNoOfTreesKept = Value
        End Set
    End Property
    Public Property ReasonForTreeCutting() As String
        Get
            Return msReasonForTreeCutting
        End Get
        Set(ByVal Value As String)
            msReasonForTreeCutting = Value
        End Set
    End Property

    Public Property WaterConnCategoty() As Integer
        Get
            Return miWaterConnCategoty
        End Get
        Set(ByVal Value As Integer)
            miWaterConnCategoty = Value
        End Set
    End Property

    Public Property WaterConn_HolderName() As String
        Get
            Return msWaterConn_HolderName
        End Get
        Set(ByVal Value As String)
            msWaterConn_HolderName = Value
        End Set
    End Property

    Public Property WaterConnType() As Integer
        Get
            Return miWaterConnType
        End Get
        Set(ByVal Value As Integer)
            miWaterConnType = Value
        End Set
    End Property

    Public Property WaterConnDetails() As String
        Get
            Return msWaterConnDetails
        End Get
        Set(ByVal Value As String)
            msWaterConnDetails = Value
        End Set
    End Property

    Public Property WaterConnCondition() As Integer
        Get
            Return miWaterConnCondition
        End Get
        Set(ByVal Value As Integer)
            miWaterConnCondition = Value
        End Set
    End Property

    Public Property IsCurrentBillPaid() As Integer
        Get
            Return miIsCurrentBillPaid
        End Get
        Set(ByVal Value As Integer)
            miIsCurrentBillPaid = Value
        End Set
    End Property


    Public Property WaterCharges() As Double
        Get
            Return mdWaterCharges
        End Get
        Set(ByVal Value As Double)
            mdWaterCharges = Value
        End Set
    End Property

    Public Property IsConnectionClose() As Integer
        Get
            Return miIsConnectionClose
        End Get
        Set(ByVal Value As Integer)
            miIsConnectionClose = Value
        End Set
    End Property

    Public Property PropertyTaxNo() As String
        Get
            Return msPropertyTaxNo
        End Get
        Set(ByVal Value As String)
            msPropertyTaxNo = Value
        End Set
    End Property


    Public Property IsPropTaxBillPaid() As Integer
        Get
            Return miIsPropTaxBillPaid
        End Get
        Set(ByVal Value As Integer)
            miIsPropTaxBillPaid = Value
        End Set
    End Property

    Public Property IsAcquisitionOfLand() As Integer
        Get
            Return miIsAcquisitionOfLand
        End Get
        Set(ByVal Value As Integer)
            miIsAcquisitionOfLand = Value
        End Set
    End Property

    Public Property IsRoadWidening() As Integer
        Get
            Return miIsRoadWidening
        End Get
        Set(ByVal Value As Integer)
            miIsRoadWidening = Value
        End Set
    End Property

    Public Property IsDPReservation() As Integer
        Get
            Return miIsDPReservation
        End Get
        Set(ByVal Value As Integer)
            miIsDPReservation = Value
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

    Public Property DeptId() As Integer
        Get
            Return miDeptId
        End Get
        Set(ByVal Value As Integer)
            miDeptId = Value
        End Set
    End Property

    Public Property LandAquisitionStatus() As Integer
        Get
            Return miLandAquisitionStatus
        End Get
        Set(ByVal Value As Integer)
            miLandAquisitionStatus = Value
        End Set
    End Property


    Public Property LandPlanningType() As Integer
        Get
            Return miLandPlanningType
        End Get
        Set(ByVal Value As Integer)
            miLandPlanningType = Value
        End Set
    End Property

    Public Property ReceiptNo() As String
        Get
            Return msReceiptNo
        End Get
        Set(ByVal Value As String)
            msReceiptNo = Value
        End Set
    End Property

    Public Property ReceiptDate() As Date
        Get
            Return mdtReceiptDate
        End Get
        Set(ByVal Value As Date)
            mdtReceiptDate = Value
        End Set
    End Property
#End Region

#Region "Public Function"

    'Name of Function    :   Create
    'Parameters          :   None
    'Return              :   New Id, or 0 on failure
    'Date                :   13/01/2016
    'Purpose             :   Insert record in table "ELLANO_NOCFormDetails"
    Public Function Create() As Object
        Dim lsSQL As String
        Dim llngError As Boolean

        Dim lblnIsSucesfullyExecuted As Boolean
        Try

            ' The value returned by BeginTrans is stored but not read again; commit and rollback
            ' are called by connection name.
            llngError = BeginTrans("DataSource")
            ' The INSERT names 26 columns and the VALUES list supplies 26 values in the same
            ' order; Id is not listed. Adding or moving a column means changing both lists at the
            ' same position. Text and date values go through GetQuote, while numbers are
            ' concatenated directly. Example: ProposalID 101 and PlotStatus 2 start the list as
            ' "VALUES(101,2,".
            lsSQL = "INSERT INTO ELLANO_NOCFormDetails" & _
                "(ProposalId, PlotStatus, BuildHeight, NoOfTreesAtSite, NoOfTreePlanted, NoOfTreesCut, NoOfTreesKept, ReasonForTreeCutting," & _
                " WaterConnCategoty,WaterConn_HolderName, WaterConnType, WaterConnDetails, WaterConnCondition," & _
                " IsCurrentBillPaid, WaterCharges, IsConnectionClose,PropertyTaxNo, IsPropTaxBillPaid," & _
                " IsAcquisitionOfLand, IsRoadWidening, IsDPReservation, ReservationType, LandAquisitionStatus," & _
                " LandPlanningType, ReceiptNo, ReceiptDate )" & _
                " VALUES(" & mlProposalID & "," & PlotStatus & "," & BuildHeight & "," & NoOfTreesAtSite & "," & NoOfTreePlanted & _
                "," & NoOfTreesCut & "," & NoOfTreesKept & "," & GetQuote(ReasonForTreeCutting, False) & "," & _
                WaterConnCategoty & "," & GetQuote(WaterConn_HolderName, False) & "," & WaterConnType & "," & GetQuote(WaterConnDetails, False) & "," & WaterConnCondition & "," & _
                IsCurrentBillPaid & "," & WaterCharges & "," & IsConnectionClose & "," & GetQuote(PropertyTaxNo, False) & "," & IsPropTaxBillPaid & "," & _
                IsAcquisitionOfLand & "," & IsRoadWidening & "," & IsDPReservation & "," & GetQuote(ReservationType, False) & "," & LandAquisitionStatus & "," & _
                LandPlanningType & "," & GetQuote(ReceiptNo, False) & "," & GetQuote(ReceiptDate, False) & ")"
            'to execute query
            miId = CInt(AddData(lsSQL, "ELLANO_NOCFormDetails", "TCDataSource", Nothing))
            ' Reached only if AddData returned and CInt converted its result. An id too large for
            ' Integer makes CInt throw, and the Catch below rolls back and returns 0.
            lblnIsSucesfullyExecuted = True
            CommitTrans(lblnIsSucesfullyExecuted, "DataSource")
            ' The new id is both returned and kept in miId, so Id on this object matches the
            ' inserted row.
            Return miId
        Catch ex As Exception
            lblnIsSucesfullyExecuted = True
            RollBackTrans(lblnIsSucesfullyExecuted, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "ELLANO_NOCFormDetails", "Create", ex.Message)
            ' 0 is the failure value. miId keeps its earlier value when the exception came from
            ' AddData or the conversion.
            Return 0
        Finally
        End Try
    End Function

    'Name of Function    :   Update
    'Parameters          :   None
    'Return              :   True on success, False on failure
    'Date                :   13/01/2016
    'Purpose             :   To update records in  table "ELLANO_NOCFormDetails"
    Public Function Update() As Object
        Dim lblnIsSucesfullyExecuted As Boolean
        Dim lsSQL As String
        Dim llngError As Boolean
        Try

            ' Returned value is kept but not used afterwards; commit and rollback are called by
            ' the connection name.
            llngError = BeginTrans("DataSource")
            ' Every data column except Id and ProposalId is overwritten from the current
            ' properties. Unset properties therefore write their defaults: 0 for numbers, and
            ' whatever GetQuote produces for Nothing strings and the default date.
            lsSQL = "UPDATE ELLANO_NOCFormDetails SET "
            ' Each assignment is separated by a comma and a line break. The SET list must not end
            ' in a comma before the WHERE clause added below, so a new column goes before
            ' ReservationType or takes over the trailing position.
            lsSQL = lsSQL & " PlotStatus = " & PlotStatus & "," & vbCrLf & " BuildHeight = " & BuildHeight & "," & vbCrLf & " NoOfTreesAtSite = " & NoOfTreesAtSite & "," & vbCrLf & " NoOfTreePlanted = " & NoOfTreePlanted & _
                                "," & vbCrLf & " NoOfTreesCut = " & NoOfTreesCut & "," & vbCrLf & " NoOfTreesKept = " & NoOfTreesKept & "," & vbCrLf & " ReasonForTreeCutting = " & GetQuote(ReasonForTreeCutting, False) & _
                                "," & vbCrLf & " WaterConnCategoty = " & WaterConnCategoty & "," & vbCrLf & " WaterConn_HolderName = " & GetQuote(WaterConn_HolderName, False) & "," & vbCrLf & " WaterConnType = " & WaterConnType & "," & vbCrLf & " WaterConnDetails = " & GetQuote(WaterConnDetails, False) & _
                                "," & vbCrLf & " WaterConnCondition = " & WaterConnCondition & "," & vbCrLf & " IsCurrentBillPaid = " & IsCurrentBillPaid & "," & vbCrLf & " WaterCharges = " & WaterCharges & "," & vbCrLf & " IsConnectionClose = " & IsConnectionClose & "," & vbCrLf & " PropertyTaxNo = " & GetQuote(PropertyTaxNo, False) & _
                                "," & vbCrLf & " IsPropTaxBillPaid = " & IsPropTaxBillPaid & "," & vbCrLf & " IsAcquisitionOfLand = " & IsAcquisitionOfLand & "," & vbCrLf & " IsRoadWidening = " & IsRoadWidening & "," & vbCrLf & " IsDPReservation = " & IsDPReservation & "," & vbCrLf & " LandAquisitionStatus = " & LandAquisitionStatus & "," & vbCrLf & " LandPlanningType = " & LandPlanningType & _
                                "," & vbCrLf & " ReceiptNo = " & GetQuote(ReceiptNo, False) & "," & vbCrLf & " ReceiptDate = " & GetQuote(ReceiptDate, False) & "," & vbCrLf & " ReservationType = " & GetQuote(ReservationType, False)
            ' Matching on ProposalId updates every row stored for that proposal, not just the one
            ' whose Id is held in miId.
            lsSQL = lsSQL & " WHERE ProposalId = " & mlProposalID
            'To Execute Query 
            UpdateData(lsSQL, "TCDataSource", Nothing)
            lblnIsSucesfullyExecuted = True
            CommitTrans(lblnIsSucesfullyExecuted, "DataSource")
            ' Unlike Create, success and failure are reported as boxed True and False, not as an
            ' id or 0.
            Return True
        Catch ex As Exception
            lblnIsSucesfullyExecuted = True
            RollBackTrans(lblnIsSucesfullyExecuted, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "ELLANO_NOCFormDetails", "Update", ex.Message)
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Fills the properties from the first row stored for the given proposal. The function sets no
    ''' return value, so callers receive Nothing and read the properties instead.
    ''' </summary>
    Public Function GetNOCFormDetails(ByVal plProposalID As Long) As Object
        Dim lsSql As String
        Dim loDt As DataTable
        Try
            ' The select list names every column that Ini_Process reads. A column added to
            ' Ini_Process must also be added here, or the DataRow lookup throws.
            lsSql = "Select Id, ProposalId, PlotStatus, BuildHeight, NoOfTreesAtSite," & _
                    " NoOfTreePlanted, NoOfTreesCut, NoOfTreesKept, ReasonForTreeCutting," & _
                    " WaterConnCategoty, WaterConn_HolderName, WaterConnType, WaterConnDetails, WaterConnCondition, IsCurrentBillPaid," & _
                    " WaterCharges, IsConnectionClose,PropertyTaxNo, IsPropTaxBillPaid, IsAcquisitionOfLand, IsRoadWidening," & _
                    " IsDPReservation, ReservationType, " & _
                    " LandAquisitionStatus, LandPlanningType, ReceiptNo, ReceiptDate" & _
                    " From ELLANO_NOCFormDetails Where ProposalID = " & plProposalID
            loDt = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' When the proposal has no row, Ini_Process is skipped and all properties keep their
            ' earlier values. The caller gets no signal telling this apart from a load.
            If loDt.Rows.Count > 0 Then
                Ini_Process(loDt.Rows(0))
            End If
        Catch ex As Exception
            ' Errors, including NULL numeric or date columns raised inside Ini_Process, are only
            ' logged. Properties set before the failing column keep their new values.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "ELLANO_NOCFormDetails", "GetNOCFormDetails", ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies one row into the properties in column order. Looking up "ID" finds the selected Id
    ''' column because DataRow column lookup falls back to a case-insensitive match.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = CInt(pyDataRow("ID"))
        ProposalID = CLng(pyDataRow("ProposalID"))
        PlotStatus = CInt(pyDataRow("PlotStatus"))
        BuildHeight = CDbl(pyDataRow("BuildHeight"))
        NoOfTreesAtSite = CInt(pyDataRow("NoOfTreesAtSite"))
        NoOfTreePlanted = CInt(pyDataRow("NoOfTreePlanted"))
        NoOfTreesCut = CInt(pyDataRow("NoOfTreesCut"))
        NoOfTreesKept = CInt(pyDataRow("NoOfTreesKept"))
        ' ToString turns a NULL text column into an empty string instead of throwing, so only the
        ' numeric and date conversions can fail on NULL.
        ReasonForTreeCutting = pyDataRow("ReasonForTreeCutting").ToString()

        WaterConnCategoty = CInt(pyDataRow("WaterConnCategoty"))
        WaterConn_HolderName = pyDataRow("WaterConn_HolderName").ToString()
        WaterConnType = CInt(pyDataRow("WaterConnType"))
        WaterConnDetails = pyDataRow("WaterConnDetails").ToString()
        WaterConnCondition = CInt(pyDataRow("WaterConnCondition"))
        IsCurrentBillPaid = CInt(pyDataRow("IsCurrentBillPaid"))
        WaterCharges = CDbl(pyDataRow("WaterCharges"))
        IsConnectionClose = CInt(pyDataRow("IsConnectionClose"))
        PropertyTaxNo = pyDataRow("PropertyTaxNo").ToString()
        IsPropTaxBillPaid = CInt(pyDataRow("IsPropTaxBillPaid"))
        IsAcquisitionOfLand = CInt(pyDataRow("IsAcquisitionOfLand"))
        IsRoadWidening = CInt(pyDataRow("IsRoadWidening"))

        IsDPReservation = CInt(pyDataRow("IsDPReservation"))
        ReservationType = pyDataRow("ReservationType").ToString()

        LandAquisitionStatus = CInt(pyDataRow("LandAquisitionStatus"))
        LandPlanningType = CInt(pyDataRow("LandPlanningType"))
        ReceiptNo = pyDataRow("ReceiptNo").ToString()
        ' CDate throws on a NULL ReceiptDate. Because this is the last assignment, every other
        ' property has already been loaded when that happens.
        ReceiptDate = CDate(pyDataRow("ReceiptDate"))

    End Sub
#End Region


End Class
