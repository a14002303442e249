' B_TitleSurveyDetails holds one document line that belongs to a B_TitleSurvey header, with
' ParentId carrying the header's Id, and stores it in the B_TitleSurveyDetails table through
' concatenated SQL. Save, Update, GetDetailById, DeleteByID and Ini_Process work like their
' counterparts on the header. GetTitleSurveyByParentId and DeleteByParentID act on all lines of
' one header. GetTitleSurveyDetails joins headers to lines, and its Flag filter passes through
' GetFlagList, which accepts only integers. Area is always written with the invariant culture, so
' its decimal separator is a point.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports RALNETEC.DataAccess
Imports System.text.stringBuilder


Public Class B_TitleSurveyDetails
    Private miId As Integer
    ''' <summary>
    ''' Id of the owning header row. It matches TS.Id in the join in GetTitleSurveyDetails.
    ''' </summary>
    Private miParentId As Integer
    Private miDocumentType As Integer
    Private mdArea As Double
    Private msDocumentNumber As String
    ''' <summary>
    ''' A Date never set holds the type default of 1 January year 1, and Save and Update would pass
    ''' that value to GetQuote.
    ''' </summary>
    Private mdtDocumentDate As Date

    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(pivalue As Integer)
            miId = pivalue
        End Set
    End Property

    Public Property ParentId() As Integer
        Get
            Return miParentId
        End Get
        Set(pivalue As Integer)
            miParentId = pivalue
        End Set
    End Property

    Public Property DocumentType() As Integer
        Get
            Return miDocumentType
        End Get
        Set(pivalue As Integer)
            miDocumentType = pivalue
        End Set
    End Property

    Public Property Area() As Double
        Get
            Return mdArea
        End Get
        Set(pivalue As Double)
            mdArea = pivalue
        End Set
    End Property
    Public Property DocumentNumber() As String
        Get
            Return msDocumentNumber
        End Get
        Set(pivalue As String)
            msDocumentNumber = pivalue
        End Set
    End Property
    Public Property DocumentDate() As Date
        Get
            Return mdtDocumentDate
        End Get
        Set(pivalue As Date)
            mdtDocumentDate = pivalue
        End Set
    End Property
    ''' <summary>
    ''' Inserts this line and stores the new key in Id. Errors are logged and rethrown. The function
    ''' returns Nothing.
    ''' </summary>
    Public Function Save()
        Try
            Dim lsSql As String

            lsSql = "INSERT INTO B_TitleSurveyDetails( ParentId, DocumentType, Area, DocumentNumber, DocumentDate "
            lsSql = lsSql & ")" & vbCrLf & "VALUES ("
            ' With InvariantCulture, an Area of 12.5 is written as "12.5" even under a culture
            ' that uses a comma. A comma would split it into two entries in the VALUES list.
            lsSql = lsSql & miParentId & "," & miDocumentType & "," & mdArea.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & clsFunctions.GetQuote(msDocumentNumber, False) & "," & clsFunctions.GetQuote(mdtDocumentDate, False) & ")"
            miId = clsDataAccessFunctions.AddData(lsSql, "B_TitleSurveyDetails", "TCDataSource", Nothing)
        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TitleSurveyDetails", "Save", ex.Message)
            Throw
        Finally
        End Try
    End Function

    Public Function Update()
        Dim lbTrans As Boolean
        Dim lsSQL As String
        Try
            ' lbTrans keeps the value BeginTrans returned. Both the commit and the rollback
            ' receive it.
            lbTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            lsSQL = "UPDATE B_TitleSurveyDetails SET "

            ' DocumentNumber is quoted inline by doubling single quotes, so 12'A becomes '12''A'.
            ' Area comes last, with no trailing comma, because the WHERE clause follows.
            lsSQL = lsSQL & " ParentId =" & miParentId & "," & vbCrLf & " DocumentType =" & miDocumentType & "," & vbCrLf & " DocumentNumber ='" & Microsoft.VisualBasic.Strings.Replace(msDocumentNumber, "'", "''") & "'," & vbCrLf & " DocumentDate =" & clsFunctions.GetQuote(mdtDocumentDate, False) & "," & vbCrLf & " Area = " & mdArea.ToString(System.Globalization.CultureInfo.InvariantCulture)
            lsSQL = lsSQL & " WHERE ID = " & miId
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
            ' CommitTrans receives the value BeginTrans returned.
            clsDataAccessFunctions.CommitTrans(lbTrans, "DataSource")


        Catch ex As Exception
            ' The rollback is followed by logging, with no Throw, so Update returns normally after
            ' a failure and the caller sees no exception.
            clsDataAccessFunctions.RollBackTrans(lbTrans, "DataSource")
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_TitleScrutinyDetails", "Update", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the line with the given key into this instance. If no row matches, the fields stay as
    ''' they were. Errors are logged and not rethrown.
    ''' </summary>
    Public Function GetDetailById(ByVal piID As Long)
        Dim lsSQL As String
        Dim lyDataTable As DataTable
        Try


            lsSQL = "Select Id, ParentId, DocumentType, Area,  DocumentNumber, DocumentDate"
            lsSQL = lsSQL & " From B_TitleSurveyDetails  Where Id=" & piID
            lyDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If lyDataTable.Rows.Count > 0 Then
                Call Ini_Process(lyDataTable.Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_TitleSurveyDetails", "GetDetailById", ex.Message)
        Finally
            lsSQL = Nothing
            lyDataTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every line of one header, sorted by Id ascending. A header with no lines gives an
    ''' empty table. On an error the failure is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetTitleSurveyByParentId(ByVal piParentId As Long) As System.Data.DataTable
        Dim lsSQL As String
        Dim lyDataTable As DataTable
        Try
            lsSQL = "Select Id, ParentId, DocumentType, Area,  DocumentNumber, DocumentDate"
            lsSQL = lsSQL & " From B_TitleSurveyDetails  Where ParentId= " & piParentId & " Order By Id ASC "
            lyDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lyDataTable
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_TitleSurvey", "GetTitleSurveyByParentId", ex.Message)
        Finally
            lyDataTable = Nothing
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per detail line, with that line's header columns repeated on it. The inner
    ''' join leaves out headers that have no lines. The only Id selected is TSD.Id, so the Id column
    ''' holds the line key. ProposalId is always filtered, even when it is 0, and psDataSource
    ''' chooses the data source name.
    ''' </summary>
    Public Function GetTitleSurveyDetails(ByVal piProposalID As Long, Optional piMessageID As Long = 0, Optional ByVal psFlag As String = "", Optional ByVal psDataSource As String = "TCDataSource") As System.Data.DataTable
        Dim lsSQL As String
        Dim lyDataTable As DataTable
        Try
            lsSQL = "Select ProposalId, MessageId, SurveyNo, VendorName, VendeeName, NoOfDocument, Flag, Remarks, TSD.Id, ParentId, DocumentType, Area,  DocumentNumber, DocumentDate"
            lsSQL = lsSQL & " From B_TitleSurvey TS Inner Join B_TitleSurveyDetails TSD On TS.Id=TSD.ParentId  Where ProposalId= " & piProposalID
            If piMessageID > 0 Then
                lsSQL = lsSQL & " And MessageId=" & piMessageID
            End If
            ' For example, psFlag "1, '2'" becomes "And Flag IN (1,2)" after GetFlagList.
            If Trim(psFlag) <> "" Then
                lsSQL = lsSQL & " And Flag IN (" & GetFlagList(psFlag) & ")"
            End If

            lsSQL = lsSQL & " Order by TSD.Id ASC"

            lyDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, psDataSource, Nothing).Tables(0)
            Return lyDataTable
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_TitleSurveyDetails", "GetTitleSurveyDetails", ex.Message)
        Finally
            lyDataTable = Nothing
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits on commas and parses each part as an Integer, allowing only a leading sign. A part
    ''' that is not a number, including an empty one from "1,,2", throws ArgumentException.
    ''' GetTitleSurveyDetails catches that exception, logs it and returns Nothing.
    ''' </summary>
    Private Shared Function GetFlagList(ByVal psFlag As String) As String
        Dim lsValues As New System.Collections.Generic.List(Of String)
        For Each lsPart As String In psFlag.Split(","c)
            Dim liValue As Integer
            ' The order trim, quote-trim, trim handles both " '3' " and "' 3 '", and each reduces
            ' to "3".
            If Not Integer.TryParse(lsPart.Trim().Trim("'"c).Trim(), System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, liValue) Then
                Throw New ArgumentException("Invalid flag value.", "psFlag")
            End If
            ' The part is written back from the parsed value rather than the input text, so "+07"
            ' becomes "7".
            lsValues.Add(liValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", lsValues)
    End Function

    ''' <summary>
    ''' Same mapping as on the header: column names are matched without regard to case, and a DBNull
    ''' in any column fails its conversion.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = pyDataRow("ID")
        ParentId = pyDataRow("ParentId")
        DocumentType = pyDataRow("DocumentType")
        Area = pyDataRow("Area")
        DocumentNumber = pyDataRow("DocumentNumber")
        DocumentDate = pyDataRow("DocumentDate")
    End Sub
    ''' <summary>
    ''' The error is logged and the transaction rolled back, but the exception is not rethrown, so
    ''' the caller gets no signal that the delete failed.
    ''' </summary>
    Public Function DeleteByID(ByVal piID As Integer)
        Dim lsSql As String
        Dim lbTrans As Boolean
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSql = " Delete From B_TitleSurveyDetails Where ID = " & piID
            clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbTrans, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TitleSurveyDetails", "Delete", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lbTrans, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes every line whose ParentId matches in one statement, so all of a header's lines can
    ''' be cleared together.
    ''' </summary>
    Public Function DeleteByParentID(ByVal piParentID As Integer)
        Dim lsSql As String
        Dim lbTrans As Boolean
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSql = " Delete From B_TitleSurveyDetails Where ParentId = " & piParentID
            clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbTrans, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TitleSurveyDetails", "DeleteByParentID", ex.Message)
            ' As in DeleteByID, the exception is logged and rolled back without a rethrow.
            clsDataAccessFunctions.RollBackTrans(lbTrans, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function

End Class
