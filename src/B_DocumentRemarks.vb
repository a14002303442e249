' Holds one row of the B_DocumentRemarks table in private fields and moves it to and from the
' database through clsDataAccessFunctions, building each SQL statement as a concatenated string.
' Save inserts the current field values and keeps the value AddData returns as ID. Update rewrites
' rows that match the current proposal, document and author. GetDetailsByID fills the fields from
' one row via Ini_Process, while GetDocumentRemarks returns matching rows as a DataSet and leaves
' the fields untouched. Set the key fields before calling Update, because its filter is read from
' them rather than from ID.
#Region "Namespace"

Imports RALNETEC.DataAccess
Imports System.Data.OracleClient
#End Region


Public Class B_DocumentRemarks


#Region "Variable Declaration"
    ''' <summary>
    ''' Update neither writes this field nor uses it in its filter; it is set only by Save from
    ''' AddData's result or by Ini_Process.
    ''' </summary>
    Private miID As Integer
    Private miDocumentID As Integer
    Private miProposalID As Integer
    Private msRemarks As String
    Private miRemarkBy As Integer
    Private mdRemarkDate As Date
    Private miIsComplied As Short
    Private miMsgID As Integer
    Private miFlowID As Integer

#End Region

#Region "Property Declaration"
    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal Value As Integer)
            miID = Value
        End Set
    End Property
    Public Property DocumentID() As Integer
        Get
            Return miDocumentID
        End Get
        Set(ByVal Value As Integer)
            miDocumentID = Value
        End Set
    End Property
    Public Property ProposalID() As Integer
        Get
            Return miProposalID
        End Get
        Set(ByVal Value As Integer)
            miProposalID = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property
    Public Property RemarkBy() As Integer
        Get
            Return miRemarkBy
        End Get
        Set(ByVal Value As Integer)
            miRemarkBy = Value
        End Set
    End Property
    Public Property RemarkDate() As Date
        Get
            Return mdRemarkDate
        End Get
        Set(ByVal Value As Date)
            mdRemarkDate = Value
        End Set
    End Property
    Public Property MsgID() As Integer
        Get
            Return miMsgID
        End Get
        Set(ByVal Value As Integer)
            miMsgID = Value
        End Set
    End Property
    Public Property FlowID() As Integer
        Get
            Return miFlowID
        End Get
        Set(ByVal Value As Integer)
            miFlowID = Value
        End Set
    End Property

    Public Property IsComplied() As Short
        Get
            Return miIsComplied
        End Get
        Set(ByVal Value As Short)
            miIsComplied = Value
        End Set
    End Property

#End Region

#Region "Save DocumentRemarks"


#Region "Save Function"
    ''' <summary>
    ''' Every column except ID goes into the insert, and afterwards ID holds whatever AddData
    ''' returns when given the B_DocumentRemarks table name alongside the SQL.
    ''' </summary>
    Public Function Save()
        Dim lsSql As String
        Try
            ' Numbers go in bare while the remark text and date pass through GetQuote, so for
            ' DocumentID 3 and ProposalID 5 the values list begins (3,5, followed by the quoted
            ' remark.
            lsSql = "Insert Into B_DocumentRemarks (DocumentID,ProposalID,Remarks,RemarkBy,RemarkDate,MsgID,FlowID,IsComplied " & _
                    " )  Values (" & _
                   miDocumentID & "," & _
                    miProposalID & "," & _
                    GetQuote(msRemarks) & "," & _
                    miRemarkBy & "," & _
                    GetQuote(mdRemarkDate) & "," & _
                   MsgID & "," & _
                   FlowID & "," & _
                    miIsComplied & ")"

            miID = clsDataAccessFunctions.AddData(lsSql.ToString, "B_DocumentRemarks")


        Catch Excep As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DocumentRemarks", "Save", Excep.Message)
            ' After logging, the failure is raised again from the Err object, so the caller still
            ' sees the save fail.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function
#End Region

#Region "Update Function"


    ''' <summary>
    ''' The statement sets the document, remark text, author, date, message, flow and compliance
    ''' flag, but ProposalID appears only in the filter.
    ''' </summary>
    Public Function Update()
        Dim lsSql As String
        Try
            lsSql = " Update B_DocumentRemarks Set DocumentID= " & DocumentID & _
                ", Remarks=" & GetQuote(msRemarks) & _
                 ", RemarkBy =" & miRemarkBy & _
                 ", RemarkDate=" & GetQuote(mdRemarkDate) & _
           ",MsgID=" & miMsgID & _
                 ",FlowID=" & miFlowID & _
                 ",IsComplied=" & miIsComplied

            ' Rows are picked by proposal, document and author rather than by ID, so every row
            ' sharing those three values gets the same new remark, date and flags; for ProposalID
            ' 5, DocumentID 3 and RemarkBy 9 the filter reads Where ProposalID=5 And DocumentID= 3
            ' And RemarkBy=9.
            lsSql = lsSql & " Where ProposalID=" & miProposalID & " And DocumentID= " & miDocumentID & " And RemarkBy=" & miRemarkBy
            clsDataAccessFunctions.UpdateData(lsSql.ToString)

        Catch Excep As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DocumentRemarks", "Update", Excep.Message)
            Throw Excep
        Finally
            lsSql = Nothing

        End Try
    End Function
#End Region
#End Region
    ''' <summary>
    ''' If no row has this ID, the fields keep their earlier values, and any exception is only
    ''' logged, so the caller gets no sign of failure.
    ''' </summary>
    Public Function GetDetailsByID(ByVal piID As Integer)

        Dim lsSql As String
        Dim loDataTable As DataTable
        Try

            lsSql = "SELECT ID,DocumentID,ProposalID,Remarks,RemarkBy,RemarkDate,MsgID,FlowID,IsComplied From B_DocumentRemarks " & _
                    " where ID = " & piID
            ' The ID filter already narrows the result to one ID, so the descending order only
            ' decides which row Rows(0) picks if several share it.
            lsSql = lsSql & " order by ID Desc "
            loDataTable = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource").Tables(0)
            If loDataTable.Rows.Count > 0 Then
                Ini_Process(loDataTable.Rows(0))
            End If

        Catch Excep As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DocumentRemarks", "GetDetailsByID", Excep.Message)
        Finally
            lsSql = Nothing
            loDataTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passing -1 for the document or the author leaves that filter out: GetDocumentRemarks(5, 3)
    ''' gives where ProposalID = 5 And DocumentID= 3, while GetDocumentRemarks(5) returns every
    ''' remark for proposal 5.
    ''' </summary>
    Public Function GetDocumentRemarks(ByVal iProposalID As Integer, Optional ByVal iDocumentID As Integer = -1, Optional ByVal iAuthorityID As Integer = -1) As DataSet
        Dim lsSql As String
        Dim loDataSet As DataSet
        Try

            lsSql = "Select  ID, DocumentID,ProposalID,Remarks,RemarkBy,RemarkDate,MsgID,FlowID,IsComplied " & _
                    " From B_DocumentRemarks  where ProposalID = " & iProposalID
            If iDocumentID <> -1 Then
                lsSql = lsSql & " And DocumentID= " & iDocumentID
            End If
            If iAuthorityID <> -1 Then
                lsSql = lsSql & " And RemarkBy= " & iAuthorityID
            End If
            loDataSet = clsDataAccessFunctions.GetData(lsSql.ToString, , , )
            ' Return captures the DataSet before Finally clears the local, so the caller still
            ' receives it; after a logged exception the function returns Nothing instead.
            Return loDataSet


        Catch Excep As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_DocumentRemarks", "GetDocumentRemarks", Excep.Message)
        Finally
            lsSql = Nothing
            loDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each column is copied through its property with implicit conversion, so the row must carry
    ''' all nine columns under these names, and a DBNull in any of them raises InvalidCastException;
    ''' the SELECT in GetDetailsByID supplies exactly these columns.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        ID = pyDataRow("ID")
        DocumentID = pyDataRow("DocumentID")
        ProposalID = pyDataRow("ProposalID")
        Remarks = pyDataRow("Remarks")
        RemarkBy = pyDataRow("RemarkBy")
        RemarkDate = pyDataRow("RemarkDate")
        IsComplied = pyDataRow("IsComplied")
        MsgID = pyDataRow("MsgID")
        FlowID = pyDataRow("FlowID")
    End Sub


End Class
