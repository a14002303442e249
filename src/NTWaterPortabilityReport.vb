Option Strict Off
Option Explicit On

Imports System.Text
Imports RALNETEC.DataAccess
''' <summary>
''' Maps one row of NT_WaterPortabilityReport onto properties. GetNTWaterPortabilityReportByID loads
''' a row into a new instance, and Save inserts or updates it depending on ReportID. Each database
''' path uses the "TCDataSource" connection name and wraps writes in a transaction.
''' </summary>
Public Class NTWaterPortabilityReport

    Private mlProposalID As Long
    ''' <summary>
    ''' Above 0 means the row exists and Save updates it. The insert path sets it from AddData and
    ''' resets it to 0 on failure.
    ''' </summary>
    Private mlReportID As Long
    ''' <summary>
    ''' Held as a Double and written to SQL unquoted as a number, unlike the text and date fields.
    ''' </summary>
    Private mbIsPortable As Double
    Private msLabName As String
    Private msReportRemarks As String
    Private msSpecialCondition As String
    Private mdReportDate As Date

#Region "Public Properties"

    ''' <summary>
    ''' IDs and IsPortable start at 0, strings empty, and the date at a fixed default. A fresh
    ''' instance therefore inserts on its first Save.
    ''' </summary>
    Public Sub New()

        mlProposalID = 0
        mlReportID = 0
        mbIsPortable = 0
        msLabName = ""
        msReportRemarks = ""
        msSpecialCondition = ""
        mdReportDate = CDate("01-Jan-1900")

    End Sub

    Public Property ReportID() As Long
        Get
            Return mlReportID
        End Get
        Set(ByVal Value As Long)
            mlReportID = Value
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

    Public Property IsPortable() As Double
        Get
            Return mbIsPortable
        End Get
        Set(ByVal Value As Double)
            mbIsPortable = Value
        End Set
    End Property
    Public Property LabName() As String
        Get
            Return msLabName
        End Get
        Set(ByVal Value As String)
            msLabName = Value
        End Set
    End Property

    Public Property ReportDate() As Date
        Get
            Return mdReportDate
        End Get
        Set(ByVal Value As Date)
            mdReportDate = Value
        End Set

    End Property

    Public Property ReportRemarks() As String
        Get
            Return msReportRemarks
        End Get
        Set(ByVal Value As String)
            msReportRemarks = Value

        End Set

    End Property
    Public Property SpecialCondition() As String
        Get
            Return msSpecialCondition
        End Get
        Set(ByVal Value As String)
            msSpecialCondition = Value
        End Set

    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Builds an INSERT where ProposalID and IsPortable are unquoted, and lab name, date, special
    ''' condition and remarks go through GetQuote. AddData's return becomes ReportID and the result.
    ''' On an exception it rolls back, returns 0, resets ReportID and logs under the class label
    ''' NTStructuralWaterPortabilityReport, which differs from the class name.
    ''' </summary>
    Private Function CreateNTWaterPortabilityReport()

        Dim sSQL As New System.Text.StringBuilder
        Dim ltran As Boolean

        Try

            sSQL.Append("INSERT INTO NT_WaterPortabilityReport").Append("(ProposalID, LabName,").Append("ReportDate, IsPortable,").Append("SpecialCondition, ReportRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(clsFunctions.GetQuote(msLabName, False) & ", ").Append(clsFunctions.GetQuote(mdReportDate, False) & ", ").Append(mbIsPortable & ", ").Append(clsFunctions.GetQuote(msSpecialCondition, False) & ", ").Append(clsFunctions.GetQuote(msReportRemarks, False) & ")")

            ' ltran carries BeginTrans's result to CommitTrans or RollBackTrans. It stays False if
            ' BeginTrans itself throws.
            ltran = BeginTrans("TCDataSource")
            mlReportID = AddData(sSQL.ToString(), "NT_WaterPortabilityReport", "TCDataSource", Nothing)
            CreateNTWaterPortabilityReport = mlReportID
            CommitTrans(ltran, "TCDataSource")

        Catch ex As Exception

            RollBackTrans(ltran, "TCDataSource")
            CreateNTWaterPortabilityReport = 0
            mlReportID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTStructuralWaterPortabilityReport", "CreateNTWaterPortabilityReport", ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Selects by proposal and, when plReportID is nonzero, also by ReportID. The returned instance
    ''' always has ProposalID set. Its ReportID stays 0 when no row matched, so Save on it inserts.
    ''' An exception is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetNTWaterPortabilityReportByID(ByVal plProposalID As Long, Optional ByVal plReportID As Long = 0)

        Dim sSQL As New StringBuilder
        Dim ayRptDataTable As DataTable
        Dim ayNTWaterPortabilityReport As NTWaterPortabilityReport
        Try
            sSQL.Append("SELECT ReportID, ProposalID,")
            sSQL.Append("LabName, ReportDate,")
            sSQL.Append("IsPortable, SpecialCondition,")
            sSQL.Append("ReportRemarks")
            sSQL.Append(" FROM NT_WaterPortabilityReport")
            sSQL.Append(" WHERE ProposalID = ").Append(plProposalID)
            If plReportID <> 0 Then
                sSQL.Append(" AND ReportID = ").Append(plReportID)
            End If

            ayRptDataTable = GetData(sSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ayNTWaterPortabilityReport = New NTWaterPortabilityReport
            ayNTWaterPortabilityReport.ProposalID = plProposalID

            ' With several matching rows, only the first row of the result is copied.
            If ayRptDataTable.Rows.Count <> 0 Then
                Call Initialise_NTWaterPortabilityReport(ayNTWaterPortabilityReport, ayRptDataTable.Rows(0))
            End If

            Return ayNTWaterPortabilityReport
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterPortabilityReport", "GetNTWaterPortabilityReportByID", ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Each column value is converted implicitly to its property type under Option Strict Off. A
    ''' conversion failure throws into the caller's Catch.
    ''' </summary>
    Private Sub Initialise_NTWaterPortabilityReport(ByRef pyNTWaterPortabilityReport As NTWaterPortabilityReport, ByVal pdtNTWaterPortabilityReport As DataRow)

        With pyNTWaterPortabilityReport

            .ReportID = pdtNTWaterPortabilityReport("ReportID")
            .ProposalID = pdtNTWaterPortabilityReport("ProposalID")
            .ReportDate = pdtNTWaterPortabilityReport("ReportDate")
            .IsPortable = pdtNTWaterPortabilityReport("IsPortable")
            .LabName = pdtNTWaterPortabilityReport("LabName")
            .SpecialCondition = pdtNTWaterPortabilityReport("SpecialCondition")
            .ReportRemarks = pdtNTWaterPortabilityReport("ReportRemarks")

        End With

    End Sub

    ''' <summary>
    ''' Rewrites every column, ProposalID included, for the row whose ReportID equals the current
    ''' field, and returns UpdateData's result. On an exception it rolls back and logs, returns
    ''' Nothing, and leaves ReportID unchanged.
    ''' </summary>
    Private Function UpdateNTWaterPortabilityReport()

        Dim sSQL As New System.Text.StringBuilder
        Dim ltran As Boolean

        Try

            sSQL.Append("UPDATE NT_WaterPortabilityReport ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("LabName = ").Append(clsFunctions.GetQuote(msLabName, False) & ", ").Append("ReportDate = ").Append(clsFunctions.GetQuote(mdReportDate, False) & ", ").Append("IsPortable = ").Append(mbIsPortable & ", ").Append("SpecialCondition = ").Append(clsFunctions.GetQuote(msSpecialCondition, False) & ", ").Append("ReportRemarks = ").Append(clsFunctions.GetQuote(msReportRemarks, False)).Append(" WHERE ReportID = " & mlReportID)

            ltran = BeginTrans("TCDataSource")
            UpdateNTWaterPortabilityReport = UpdateData(sSQL.ToString(), "TCDataSource", Nothing)
            CommitTrans(ltran, "TCDataSource")

        Catch ex As Exception

            RollBackTrans(ltran, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterPortabilityReport", "UpdateNTWaterPortabilityReport", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Example: after a load that found ReportID 12, Save runs UPDATE ... WHERE ReportID = 12. With
    ''' ReportID 0 it inserts and stores the new ID, so a later Save updates that row.
    ''' </summary>
    Public Function Save()

        If mlReportID > 0 Then
            Return UpdateNTWaterPortabilityReport()

        Else
            Return CreateNTWaterPortabilityReport()

        End If

    End Function

#End Region

End Class
