' Represents one row of NT_TitleSearchReport for a proposal, keyed by ReportID, and reads and
' writes it in "TCDataSource". Save picks update or insert from ReportID. GetNTReportByID builds a
' fresh object and fills it from the first matching row through Initialise_NTReport. The fields
' are the only state, and both SQL builders append them directly into the statement. Each write
' runs in a transaction that is rolled back on error and logged under the NTTitleSearch name.
Imports System
Imports System.Text
Imports System.Data.OleDb
Imports Microsoft.VisualBasic

Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class NTTitleSearch

#Region "Data Structure"

    Private mlReportID As Int64 = 0
    Private mlProposalID As Int64 = 0
    ''' <summary>
    ''' The three name parts are stored, written and read as separate columns.
    ''' </summary>
    Private msAdvFirstname As String = ""
    Private msAdvMiddlename As String = ""
    Private msAdvLastname As String = ""
    Private msSearchReceiptNo As String = ""
    Private msReportRemarks As String = ""
    ''' <summary>
    ''' This default is written unless ReportDate is set or a row has been loaded.
    ''' </summary>
    Private mdReportDate As Date = #1/1/1900#

#End Region

#Region " Attributes "
    Public Property ReportID() As Int64
        Get
            Return mlReportID
        End Get
        Set(ByVal Value As Int64)
            mlReportID = Value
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

    Public Property AdvFirstName() As String
        Get
            Return msAdvFirstname
        End Get
        Set(ByVal Value As String)
            msAdvFirstname = Value
        End Set
    End Property

    Public Property AdvMiddleName() As String
        Get
            Return msAdvMiddlename
        End Get
        Set(ByVal Value As String)
            msAdvMiddlename = Value
        End Set
    End Property

    Public Property AdvLastName() As String
        Get
            Return msAdvLastname
        End Get
        Set(ByVal Value As String)
            msAdvLastname = Value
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

    Public Property SearchReceiptNo() As String
        Get
            Return msSearchReceiptNo
        End Get
        Set(ByVal Value As String)
            msSearchReceiptNo = Value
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


#End Region

#Region " Insert Function for NTTitleSearch "
    ''' <summary>
    ''' Inserts the current fields in a transaction and keeps the ID returned by AddData as
    ''' ReportID. That ID is also the return value, so callers can read the new key from Save.
    ''' </summary>
    Private Function CreateNTReport() As Object

        Dim sSQL As New StringBuilder
        Dim bIsComTran As Boolean

        Try
            ' The column names and the appended values must stay in the same order. Text fields
            ' and the date pass through GetQuote; ProposalID is appended bare.
            sSQL.Append("INSERT INTO NT_TitleSearchReport ").Append("(ProposalID, AdvFirstName,").Append("AdvMiddleName, AdvLastName,").Append("ReportDate, SearchReceiptNo,").Append("ReportRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(GetQuote(msAdvFirstname, False) & ", ").Append(GetQuote(msAdvMiddlename, False) & ", ").Append(GetQuote(msAdvLastname, False) & ", ").Append(GetQuote(mdReportDate, False) & ", ").Append(GetQuote(msSearchReceiptNo, False) & ", ").Append(GetQuote(msReportRemarks, False) & ")")

            bIsComTran = BeginTrans("TCDataSource")
            ' The flag from BeginTrans goes to both CommitTrans and RollBackTrans, so both act on
            ' the same transaction state.
            mlReportID = AddData(sSQL.ToString, "NT_TitleSearchReport", "TCDataSource", Nothing)

            CreateNTReport = mlReportID

            CommitTrans(bIsComTran, "TCDataSource")

        Catch ex As Exception

            RollBackTrans(bIsComTran, "TCDataSource")
            CreateNTReport = 0
            ' With ReportID back at 0, the object is treated as new and the next Save inserts
            ' again.
            mlReportID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
            "NTTitleSearch", "CreateNTReport", ex.Message)
        End Try

    End Function
#End Region

#Region "Get Function for NTTitleSearch"
    'This function returns an NTTitleSearch object
    'filling the data according to the filter options specified
    Public Function GetNTReportByID(ByVal plProposalID As Int64, Optional ByVal plReportID As Int64 = 0) As Object
        Dim pyNTReport As NTTitleSearch
        Dim sSQL As New StringBuilder
        Dim pdtNTReport As DataTable

        Try
            'Generate the SQL string
            'Column List
            sSQL.Append("SELECT ReportID, ProposalID,").Append("AdvFirstName, AdvMiddleName,").Append("AdvLastName, ReportDate,").Append("SearchReceiptNo, ReportRemarks").Append(" FROM NT_TitleSearchReport")
            'Filter conditions
            sSQL.Append(" WHERE ProposalID = ").Append(plProposalID)

            ' A zero ReportID leaves only the ProposalID filter, and just Rows(0) is used, with no
            ' ORDER BY to fix which row that is.
            If plReportID <> 0 Then
                sSQL.Append(" AND ReportID = ").Append(plReportID)
            End If

            pdtNTReport = GetData(sSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' A caller always gets an object when the query succeeds. For example,
            ' GetNTReportByID(9, 3) with no match gives ProposalID 9 and ReportID 0, not 3, so
            ' Save on it inserts rather than updating report 3.
            pyNTReport = New NTTitleSearch
            pyNTReport.ProposalID = plProposalID
            If pdtNTReport.Rows.Count <> 0 Then
                Initialise_NTReport(pyNTReport, pdtNTReport.Rows(0))
            End If
            Return pyNTReport


        Catch ex As Exception

            ' Falling out of the Catch returns Nothing to the caller.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
            "NTTitleSearch", "GetNTReportByID", ex.Message)
        End Try
    End Function

    'This function initialises data from the data row on to
    'the object passed by ref
    Private Sub Initialise_NTReport(ByRef pyNTReport As NTTitleSearch, ByVal pdtNTReport As DataRow)

        ' Every column must hold a value, since a DBNull cannot be converted to these property
        ' types. The resulting exception is logged by GetNTReportByID, which then returns Nothing.
        With pyNTReport
            .ReportID = pdtNTReport("ReportID")
            .ProposalID = pdtNTReport("ProposalID")
            .ReportDate = pdtNTReport("ReportDate")
            .AdvFirstName = pdtNTReport("AdvFirstName")
            .AdvMiddleName = pdtNTReport("AdvMiddleName")
            .AdvLastName = pdtNTReport("AdvLastName")
            .SearchReceiptNo = pdtNTReport("SearchReceiptNo")
            .ReportRemarks = pdtNTReport("ReportRemarks")
        End With

    End Sub
#End Region

#Region "Update Function for NTTitleSearch"
    ''' <summary>
    ''' Rewrites every column of the row whose ReportID equals the field and returns whatever
    ''' UpdateData returns. After an exception it returns Nothing, and ReportID keeps its value.
    ''' </summary>
    Private Function UpdateNTReport() As Object

        Dim sSQL As New StringBuilder
        Dim bIsComTran As Boolean

        Try
            'build the update sql string
            sSQL.Append("UPDATE NT_TitleSearchReport ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("AdvFirstName = ").Append(GetQuote(msAdvFirstname, False) & ", ").Append("AdvMiddleName = ").Append(GetQuote(msAdvMiddlename, False) & ", ").Append("AdvLastName = ").Append(GetQuote(msAdvLastname, False) & ", ").Append("ReportDate = ").Append(GetQuote(mdReportDate, False) & ", ").Append("SearchReceiptNo = ").Append(GetQuote(msSearchReceiptNo, False) & ", ").Append("ReportRemarks = ").Append(GetQuote(msReportRemarks, False)).Append(" WHERE ReportID = ").Append(mlReportID)

            bIsComTran = BeginTrans("TCDataSource")

            UpdateNTReport = UpdateData(sSQL.ToString, "TCDataSource", Nothing)

            CommitTrans(bIsComTran, "TCDataSource")
        Catch ex As Exception

            RollBackTrans(bIsComTran, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
            "NTTitleSearch", "UpdateNTReport", ex.Message)
        End Try

    End Function
#End Region

#Region "Save Function for NTTitleSearch"
    ''' <summary>
    ''' ReportID decides the path. A value of 5 updates report 5, while 0 or a negative value
    ''' inserts a new report and sets ReportID from the result.
    ''' </summary>
    Public Function Save() As Object

        If mlReportID > 0 Then
            Save = UpdateNTReport()
        Else
            Save = CreateNTReport()
        End If

    End Function
#End Region

End Class
