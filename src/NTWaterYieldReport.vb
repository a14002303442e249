Option Strict Off
Option Explicit On

Imports System.Text
Imports RALNETEC.DataAccess
''' <summary>
''' Maps one row of NT_WaterYieldReport onto properties. GetNTWaterYieldReportByID reads a row into
''' a new instance, and Save inserts or updates it depending on ReportID. Each of the three database
''' paths uses the "TCDataSource" connection name, and writes run inside a transaction.
''' </summary>
Public Class NTWaterYieldReport

    Private mlProposalID As Long
    ''' <summary>
    ''' Save updates when this is above 0 and inserts otherwise. The insert path fills it from
    ''' AddData and sets it back to 0 on failure.
    ''' </summary>
    Private mlReportID As Long
    ''' <summary>
    ''' Holds the quantity as text. Both write paths pass it through GetQuote, so it is stored
    ''' quoted like the other text fields.
    ''' </summary>
    Private mdQuantity As String
    Private msCompanyName As String
    Private msReportRemarks As String
    Private msMethod As String
    Private mdReportDate As Date

#Region "Public Properties"

    ''' <summary>
    ''' Quantity is not set here, so it starts as Nothing until assigned or loaded. IDs start at 0,
    ''' so a fresh instance inserts on its first Save.
    ''' </summary>
    Public Sub New()

        mlProposalID = 0
        mlReportID = 0
        msCompanyName = ""
        msReportRemarks = ""
        msMethod = ""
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

    Public Property Quantity() As String
        Get
            Return mdQuantity
        End Get
        Set(ByVal Value As String)
            mdQuantity = Value
        End Set
    End Property

    Public Property CompanyName() As String
        Get
            Return msCompanyName
        End Get
        Set(ByVal Value As String)
            msCompanyName = Value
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


    Public Property Method() As String
        Get
            Return msMethod
        End Get
        Set(ByVal Value As String)
            msMethod = Value
        End Set

    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Only ProposalID is written unquoted; company name, date, quantity, method and remarks go
    ''' through GetQuote. AddData's return becomes ReportID and the result. On an exception it rolls
    ''' back, returns 0, resets ReportID and logs under the label NTStructuralWaterYieldReport.
    ''' </summary>
    Private Function CreateNTWaterYieldReport()

        Dim sSQL As New System.Text.StringBuilder
        Dim ltran As Boolean
        Try

            sSQL.Append("INSERT INTO NT_WaterYieldReport").Append("(ProposalID, CompanyName,").Append("ReportDate, Quantity,").Append("Method, ReportRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(clsFunctions.GetQuote(msCompanyName, False) & ", ").Append(clsFunctions.GetQuote(mdReportDate, False) & ", ").Append(clsFunctions.GetQuote(mdQuantity, False) & ", ").Append(clsFunctions.GetQuote(msMethod, False) & ", ").Append(clsFunctions.GetQuote(msReportRemarks, False) & ")")


            ' ltran passes BeginTrans's result to CommitTrans or RollBackTrans. It is still False
            ' if BeginTrans throws.
            ltran = BeginTrans("TCDataSource")
            mlReportID = AddData(sSQL.ToString(), "NT_WaterYieldReport", "TCDataSource", Nothing)
            CreateNTWaterYieldReport = mlReportID
            CommitTrans(ltran, "TCDataSource")

        Catch ex As Exception

            RollBackTrans(ltran, "TCDataSource")
            CreateNTWaterYieldReport = 0
            mlReportID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTStructuralWaterYieldReport", "CreateNTWaterYieldReport", ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Filters by proposal and, for a nonzero plReportID, by ReportID as well. It always returns a
    ''' new instance carrying plProposalID. A ReportID still at 0 means no match, and Save will then
    ''' insert. An exception is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetNTWaterYieldReportByID(ByVal plProposalID As Long, Optional ByVal plReportID As Long = 0)

        Dim sSQL As New StringBuilder
        Dim ayRptDataTable As DataTable
        Dim ayNTWaterYieldReport As NTWaterYieldReport
        Try
            sSQL.Append("SELECT ReportID, ProposalID,")
            sSQL.Append("CompanyName, ReportDate,")
            sSQL.Append("Quantity, Method,")
            sSQL.Append("ReportRemarks")
            sSQL.Append(" FROM NT_WaterYieldReport")
            sSQL.Append(" WHERE ProposalID = " & plProposalID)
            If plReportID <> 0 Then
                sSQL.Append(" AND ReportID = ").Append(plReportID)
            End If

            ayRptDataTable = GetData(sSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ayNTWaterYieldReport = New NTWaterYieldReport
            ayNTWaterYieldReport.ProposalID = plProposalID

            ' Only the first row of the result is copied when more than one matches.
            If ayRptDataTable.Rows.Count <> 0 Then
                Call Initialise_NTWaterYieldReport(ayNTWaterYieldReport, ayRptDataTable.Rows(0))
            End If

            Return ayNTWaterYieldReport
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterYieldReport", "GetNTWaterYieldReportByID", ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Values are converted implicitly to the property types under Option Strict Off. A failing
    ''' conversion throws into GetNTWaterYieldReportByID's Catch.
    ''' </summary>
    Private Sub Initialise_NTWaterYieldReport(ByRef pyNTWaterYieldReport As NTWaterYieldReport, ByVal pdtNTWaterYieldReport As DataRow)

        With pyNTWaterYieldReport

            .ReportID = pdtNTWaterYieldReport("ReportID")
            .ProposalID = pdtNTWaterYieldReport("ProposalID")
            .ReportDate = pdtNTWaterYieldReport("ReportDate")
            .Quantity = pdtNTWaterYieldReport("Quantity")
            .CompanyName = pdtNTWaterYieldReport("CompanyName")
            .Method = pdtNTWaterYieldReport("Method")
            .ReportRemarks = pdtNTWaterYieldReport("ReportRemarks")

        End With

    End Sub

    ''' <summary>
    ''' Rewrites all columns, ProposalID included, for the row whose ReportID matches the current
    ''' field, and returns UpdateData's result. On an exception it rolls back and logs, the result
    ''' is Nothing, and ReportID stays as it was.
    ''' </summary>
    Private Function UpdateNTWaterYieldReport()

        Dim sSQL As New System.Text.StringBuilder
        Dim ltran As Boolean

        Try

            sSQL.Append("UPDATE NT_WaterYieldReport ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("CompanyName = ").Append(clsFunctions.GetQuote(msCompanyName, False) & ", ").Append("ReportDate = ").Append(clsFunctions.GetQuote(mdReportDate, False) & ", ").Append("Quantity = ").Append(clsFunctions.GetQuote(mdQuantity, False) & ", ").Append("Method = ").Append(clsFunctions.GetQuote(msMethod, False) & ", ").Append("ReportRemarks = ").Append(clsFunctions.GetQuote(msReportRemarks, False)).Append(" WHERE ReportID = ").Append(mlReportID)

            ltran = BeginTrans("TCDataSource")
            UpdateNTWaterYieldReport = UpdateData(sSQL.ToString(), "TCDataSource", Nothing)
            CommitTrans(ltran, "TCDataSource")

        Catch ex As Exception

            RollBackTrans(ltran, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterYieldReport", "UpdateNTWaterYieldReport", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Example: an instance loaded with ReportID 5 runs UPDATE ... WHERE ReportID = 5. One with
    ''' ReportID 0 inserts and takes the new ID, so its next Save updates.
    ''' </summary>
    Public Function Save()

        If mlReportID > 0 Then
            Return UpdateNTWaterYieldReport()

        Else
            Return CreateNTWaterYieldReport()

        End If

    End Function

#End Region

End Class
