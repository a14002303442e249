' B_TitleSurvey holds one title-survey header row in private fields behind properties and moves it
' to and from the B_TitleSurvey table by building SQL text from those fields. Save inserts the
' fields and keeps the returned key in Id. Update and DeleteByID find the row by Id. GetDetailById
' fills the fields from one row through Ini_Process, while GetTitleSurvey returns a filtered
' DataTable and leaves the fields alone. Update writes every column, so any property the caller
' has not set or loaded is written as its default, 0 or Nothing.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports RALNETEC.DataAccess

Public Class B_TitleSurvey
    ''' <summary>
    ''' Key of the row. Save and Ini_Process set it, and the WHERE clauses of Update build on it.
    ''' </summary>
    Private miId As Integer
    Private miProposalId As Integer
    Private miMessageId As Integer
    Private msSurveyNo As String
    Private msVendorName As String
    Private msVendeeName As String
    ''' <summary>
    ''' Kept as Integer but read and written through the Int16 NoOfDocument property, so values set
    ''' through that property lie between -32768 and 32767.
    ''' </summary>
    Private miNoOfDocument As Integer
    Private msRemarks As String
    Private miFlag As Int16


    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal pivalue As Integer)
            miId = pivalue
        End Set
    End Property
    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal pivalue As Integer)
            miProposalId = pivalue
        End Set
    End Property
    Public Property MessageId() As Integer
        Get
            Return miMessageId
        End Get
        Set(ByVal pivalue As Integer)
            miMessageId = pivalue
        End Set
    End Property
    Public Property SurveyNo() As String
        Get
            Return msSurveyNo
        End Get
        Set(ByVal pivalue As String)
            msSurveyNo = pivalue
        End Set
    End Property

    Public Property VendorName() As String
        Get
            Return msVendorName
        End Get
        Set(ByVal pivalue As String)
            msVendorName = pivalue
        End Set
    End Property

    Public Property VendeeName() As String
        Get
            Return msVendeeName
        End Get
        Set(ByVal pivalue As String)
            msVendeeName = pivalue
        End Set
    End Property
    Public Property NoOfDocument() As Int16
        Get
            Return miNoOfDocument
        End Get
        Set(ByVal pivalue As Int16)
            miNoOfDocument = pivalue
        End Set
    End Property

    Public Property Flag() As Int16
        Get
            Return miFlag
        End Get
        Set(ByVal pivalue As Int16)
            miFlag = pivalue
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal pivalue As String)
            msRemarks = pivalue
        End Set
    End Property
    ''' <summary>
    ''' Inserts the header and stores the new key in Id. Errors are logged and rethrown, as Update
    ''' does. The function returns Nothing.
    ''' </summary>
    Public Function Save()

        Try
            Dim lsSql As String
            ' Id is not in the column list; the value AddData returns is taken as the key. The
            ' column order here must match the value order built below.
            lsSql = "INSERT INTO B_TitleSurvey( ProposalId, MessageId, SurveyNo, VendorName, VendeeName, NoOfDocument, Flag, Remarks "
            lsSql = lsSql & ")" & vbCrLf & "VALUES ("
            ' Numbers are joined in with VB's & conversion and text goes through GetQuote. For
            ' example, ProposalId 12 and MessageId 3 produce "VALUES (12,3,".
            lsSql = lsSql & miProposalId & "," & miMessageId & "," & clsFunctions.GetQuote(msSurveyNo, False) & "," & clsFunctions.GetQuote(msVendorName, False) & "," & clsFunctions.GetQuote(msVendeeName, False) & "," & miNoOfDocument & "," & miFlag & "," & clsFunctions.GetQuote(msRemarks, False) & ")"
            ' Later calls to Update and DeleteByID on this instance target the row whose key is
            ' stored here.
            miId = clsDataAccessFunctions.AddData(lsSql, "B_TitleSurvey", "TCDataSource", Nothing)
        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TitleSurvey", "Save", ex.Message)
            Throw
        Finally

        End Try

    End Function

    Public Function Update()
        Dim lbTrans As Boolean
        Dim lsSQL As String
        Try
            ' lbTrans keeps the value BeginTrans returned. Because the variable is declared before
            ' Try, the Catch block can still read it.
            lbTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            lsSQL = "UPDATE B_TitleSurvey SET "
            ' Each assignment ends with a comma and a line break, except Remarks, because the
            ' WHERE clause follows directly.
            lsSQL = lsSQL & " ProposalId =" & miProposalId & "," & vbCrLf & " MessageId =" & miMessageId & "," & vbCrLf & " SurveyNo =" & clsFunctions.GetQuote(msSurveyNo, False) & "," & vbCrLf & " VendorName = " & clsFunctions.GetQuote(msVendorName, False) & "," & vbCrLf & " VendeeName = " & clsFunctions.GetQuote(msVendeeName, False) & "," & vbCrLf & " NoOfDocument = " & miNoOfDocument & "," & vbCrLf & " Flag = " & miFlag & "," & vbCrLf & " Remarks = " & clsFunctions.GetQuote(msRemarks, False)
            ' If Save or Ini_Process never set Id, it is 0 and the WHERE clause names ID 0.
            lsSQL = lsSQL & " WHERE ID = " & miId
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
            ' lbTrans is forced to True, so CommitTrans receives True whatever BeginTrans
            ' returned.
            lbTrans = True
            clsDataAccessFunctions.CommitTrans(lbTrans, "DataSource")


        Catch ex As Exception
            ' The rollback runs before logging, and the exception is rethrown.
            lbTrans = True
            clsDataAccessFunctions.RollBackTrans(lbTrans, "DataSource")
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_TitleScrutinyDetails", "Update", ex.Message)
            Throw
        Finally
            ' Clearing the local in Finally runs on both the success path and the rethrow path.
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the row with the given key into this instance. If no row matches, the fields keep
    ''' their earlier values. Errors are logged but not rethrown, and the function returns Nothing.
    ''' </summary>
    Public Function GetDetailById(ByVal piID As Long)
        Dim lsSQL As String
        Dim lyDataTable As DataTable
        Try


            lsSQL = "Select Id, ProposalId, MessageId, SurveyNo, VendorName, VendeeName, NoOfDocument, Flag, Remarks"
            lsSQL = lsSQL & " From B_TitleSurvey  Where Id=" & piID
            lyDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' Only the first row is used, and the filter is on the key column.
            If lyDataTable.Rows.Count > 0 Then
                Call Ini_Process(lyDataTable.Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_TitleSurvey", "GetDetailById", ex.Message)
        Finally
            lsSQL = Nothing
            lyDataTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the header rows as a DataTable. Each filter is added only when its argument is
    ''' positive or True, so with the defaults every row is returned. On an error the failure is
    ''' logged and the function returns Nothing.
    ''' </summary>
    Public Function GetTitleSurvey(Optional ByVal piProposalID As Long = 0, Optional ByVal piMessageID As Long = 0, Optional bCheckNoOfDocument As Boolean = False) As System.Data.DataTable
        Dim lsSQL As String
        Dim lyDataTable As DataTable
        Try
            lsSQL = "Select Id, ProposalId, MessageId, SurveyNo, VendorName, VendeeName, NoOfDocument, Flag, Remarks"
            ' "1=1" lets each optional clause begin with "And". For example, (5, 0, True) gives
            ' "Where 1=1  And ProposalId =5 And NoOfDocument > 0 ".
            lsSQL = lsSQL & " From B_TitleSurvey  Where 1=1 "
            If piProposalID > 0 Then
                lsSQL = lsSQL & " And ProposalId =" & piProposalID
            End If
            If piMessageID > 0 Then
                lsSQL = lsSQL & " And MessageId =" & piMessageID
            End If
            If bCheckNoOfDocument Then
                lsSQL = lsSQL & " And NoOfDocument > 0 "
            End If
            lyDataTable = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return lyDataTable
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_TitleSurvey", "GetTitleSurvey", ex.Message)
        Finally
            ' The Return value has already been taken, so clearing the local here does not affect
            ' the caller's table.
            lyDataTable = Nothing
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the columns into the properties by name, using implicit conversion. A DBNull in a
    ''' text or number column fails the conversion and leaves the earlier fields already assigned.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        ' DataRow lookup by name ignores case, so "ID" finds the selected "Id" column.
        Id = pyDataRow("ID")
        ProposalId = pyDataRow("ProposalId")
        MessageId = pyDataRow("MessageId")
        SurveyNo = pyDataRow("SurveyNo")
        VendorName = pyDataRow("VendorName")
        VendeeName = pyDataRow("VendeeName")
        NoOfDocument = pyDataRow("NoOfDocument")
        Flag = pyDataRow("Flag")
        Remarks = pyDataRow("Remarks")
    End Sub
    Public Function DeleteByID(ByVal piID As Integer)
        Dim lsSql As String
        Dim lbTrans As Boolean
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSql = " Delete From B_TitleSurvey Where ID = " & piID
            clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbTrans, "TCDataSource")
        Catch ex As Exception
            ' The error is logged before the rollback, and then rethrown.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_TitleSurvey", "Delete", ex.Message)
            ' If BeginTrans itself threw, lbTrans still has its default of False when it is passed
            ' here.
            clsDataAccessFunctions.RollBackTrans(lbTrans, "TCDataSource")
            Throw
        Finally
            lsSql = Nothing
        End Try
    End Function

End Class
