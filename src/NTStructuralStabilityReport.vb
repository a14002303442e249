Option Explicit On

Imports System.Text
Imports RALNETEC.DataAccess

''' <summary>
''' Holds one row of NT_StructuralStability. Save writes the fields back with an INSERT or an
''' UPDATE, and GetNTStructuralStabilityReportByID reads a row into a new instance.
''' </summary>
Public Class NTStructuralStabilityReport

    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Maps to the StructStabilityID column, not to a column named ReportID. 0 means the report has
    ''' not been stored, and Save inserts in that case.
    ''' </summary>
    Private mlReportID As Long = 0
    ''' <summary>
    ''' Stored in and read from the SEID column.
    ''' </summary>
    Private mlSiteEngrID As Long = 0
    ''' <summary>
    ''' This field and mbExistingFloorUnstable go into the SQL as bare numbers. They are read back
    ''' with CByte, which throws an OverflowException for stored values outside 0 to 255.
    ''' </summary>
    Private mbExistingFloorGiven As Byte = 0
    Private mbExistingFloorUnstable As Byte = 0
    Private msReportSignBy As String = ""
    Private msReportRemarks As String = ""
    ''' <summary>
    ''' #1/1/1900# stays in place until a report date is set or loaded, and it is written as-is
    ''' otherwise.
    ''' </summary>
    Private mdReportDate As Date = #1/1/1900#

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

    Public Property SiteEngineerID() As Long
        Get
            Return mlSiteEngrID
        End Get
        Set(ByVal Value As Long)
            mlSiteEngrID = Value
        End Set
    End Property

    Public Property ExistingFloorGiven() As Byte
        Get
            Return mbExistingFloorGiven
        End Get
        Set(ByVal Value As Byte)
            mbExistingFloorGiven = Value
        End Set
    End Property

    Public Property ExistingFloorUnstable() As Byte
        Get
            Return mbExistingFloorUnstable
        End Get
        Set(ByVal Value As Byte)
            mbExistingFloorUnstable = Value
        End Set
    End Property

    Public Property ReportSignBy() As String
        Get
            Return msReportSignBy
        End Get
        Set(ByVal Value As String)
            msReportSignBy = Value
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

    ''' <summary>
    ''' Builds an INSERT whose column list and VALUES list share one order: proposal, engineer,
    ''' date, signer, the two floor flags, remarks. Only the date and the text fields pass through
    ''' clsFunctions.GetQuote. The result is an Object holding the new ID, or 0 on failure.
    ''' </summary>
    Private Function CreateNTStructuralStabilityReport()
        Dim lsSQL As New StringBuilder, lbBeginSQL As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_StructuralStability").Append("(ProposalID, SEID,").Append("ReportDate, ReportSignBy,").Append("ExistingFloorGiven, ExistingFloorUnstable,").Append("ReportRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(mlSiteEngrID & ", ").Append(clsFunctions.GetQuote(mdReportDate, False) & ", ").Append(clsFunctions.GetQuote(msReportSignBy, False) & ", ").Append(mbExistingFloorGiven & ", ").Append(mbExistingFloorUnstable & ", ").Append(clsFunctions.GetQuote(msReportRemarks, False) & ")")

            ' The flag from BeginTrans is passed back unchanged to CommitTrans or RollBackTrans so
            ' that both calls act on the same transaction.
            lbBeginSQL = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The returned ID becomes mlReportID, which makes the next Save on this instance an
            ' update.
            mlReportID = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_StructuralStability", "TCDataSource", Nothing)
            CreateNTStructuralStabilityReport = mlReportID
            clsDataAccessFunctions.CommitTrans(lbBeginSQL, "TCDataSource")
        Catch ex As Exception
            ' If the exception came before BeginTrans returned, lbBeginSQL is still False when it
            ' is passed to RollBackTrans.
            clsDataAccessFunctions.RollBackTrans(lbBeginSQL, "TCDataSource")
            CreateNTStructuralStabilityReport = 0
            ' Resetting the ID keeps Save on the insert path for a retry.
            mlReportID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
            "NTStructuralStructuralStabilityReport", "CreateNTStructuralStabilityReport", _
             ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This instance method returns a new NTStructuralStabilityReport rather than filling Me. It
    ''' filters by proposal, and by StructStabilityID only when plReportID is not 0. For example,
    ''' (12, 3) matches only report 3 of proposal 12. On an exception it logs the error and returns
    ''' Nothing.
    ''' </summary>
    Public Function GetNTStructuralStabilityReportByID(ByVal plProposalID As Long, Optional ByVal plReportID As Long = 0)
        Dim lobjNTStabilityReport As NTStructuralStabilityReport
        Dim ldtNTStabilityReport As DataTable
        Dim lsbSQL As New StringBuilder
        Try
            lsbSQL.Append("SELECT StructStabilityID, ProposalID,").Append("SEID, ReportDate,").Append("ReportSignBy, ExistingFloorGiven,").Append("ExistingFloorUnstable, ReportRemarks").Append(" FROM NT_StructuralStability").Append(" WHERE ProposalID = " & plProposalID)

            If plReportID <> 0 Then lsbSQL.Append(" AND StructStabilityID = ").Append(plReportID)

            ldtNTStabilityReport = clsDataAccessFunctions.GetData _
            (lsbSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' ProposalID is set before the rows are checked. When nothing matches, the caller gets
            ' a report with ID 0 for that proposal, and saving it inserts a new row.
            lobjNTStabilityReport = New NTStructuralStabilityReport
            lobjNTStabilityReport.ProposalID = plProposalID

            ' A nonzero Rows.Count counts as True. Only the first row returned is loaded.
            If ldtNTStabilityReport.Rows.Count Then _
                Initialise_NTStabilityReport(lobjNTStabilityReport, ldtNTStabilityReport.Rows(0))

            GetNTStructuralStabilityReportByID = lobjNTStabilityReport

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
             "NTStructuralStabilityReport", "GetNTStructuralStabilityReportByID", _
             ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maps StructStabilityID to ReportID and SEID to SiteEngineerID, and converts each column to
    ''' its property's type.
    ''' </summary>
    Private Sub Initialise_NTStabilityReport(ByRef pyNTStabilityReport As NTStructuralStabilityReport, ByVal pdtNTStabilityReport As DataRow)
        With pyNTStabilityReport
            .ReportID = CLng(pdtNTStabilityReport("StructStabilityID"))
            .ProposalID = CLng(pdtNTStabilityReport("ProposalID"))
            .SiteEngineerID = CLng(pdtNTStabilityReport("SEID"))
            .ReportDate = CDate(pdtNTStabilityReport("ReportDate"))
            .ReportSignBy = CStr(pdtNTStabilityReport("ReportSignBy"))
            .ExistingFloorGiven = CByte(pdtNTStabilityReport("ExistingFloorGiven"))
            .ExistingFloorUnstable = CByte(pdtNTStabilityReport("ExistingFloorUnstable"))
            .ReportRemarks = CStr(pdtNTStabilityReport("ReportRemarks"))
        End With
    End Sub

    ''' <summary>
    ''' Rewrites every data column of the row whose StructStabilityID equals mlReportID, so all
    ''' fields must already hold their intended values. The method returns whatever UpdateData
    ''' returns; on an exception it rolls back, logs, and returns Nothing.
    ''' </summary>
    Private Function UpdateNTStructuralStabilityReport()
        Dim lsSQL As New StringBuilder
        Dim lbBeginSQL As Boolean
        Try
            lsSQL.Append("UPDATE NT_StructuralStability ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("SEID = ").Append(mlSiteEngrID & ", ").Append("ReportDate = ").Append(clsFunctions.GetQuote(mdReportDate, False) & ", ").Append("ReportSignBy = ").Append(clsFunctions.GetQuote(msReportSignBy, False) & ", ").Append("ExistingFloorGiven = ").Append(mbExistingFloorGiven & ", ").Append("ExistingFloorUnstable = ").Append(mbExistingFloorUnstable & ", ").Append("ReportRemarks = ").Append(clsFunctions.GetQuote(msReportRemarks, False)).Append(" WHERE StructStabilityID  = ").Append(mlReportID)

            lbBeginSQL = clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTStructuralStabilityReport = clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbBeginSQL, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbBeginSQL, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
             "NTStructuralStabilityReport", "UpdateNTStructuralStabilityReport", _
             ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A report ID greater than 0 selects the update; for example, ID 9 runs UPDATE ... WHERE
    ''' StructStabilityID = 9. Otherwise the method inserts and keeps the new ID.
    ''' </summary>
    Public Function Save()
        If mlReportID > 0 Then
            Save = UpdateNTStructuralStabilityReport()
        Else
            Save = CreateNTStructuralStabilityReport()
        End If
    End Function

End Class
