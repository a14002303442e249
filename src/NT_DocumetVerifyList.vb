Imports RALNETEC.DataAccess
Imports RALNETEC.Verification
Imports RALNETEC.Utility.Class
Imports System.Text
Public Class NT_DocumetVerifyList
#Region "Public class variable to get document verify list"
    ''' <summary>
    ''' Holds the key of the row that Update targets; Create overwrites it with the identifier
    ''' returned by AddData, so it can only be 0 before Create runs if the caller has not set it.
    ''' </summary>
    Dim mlDocVerifyID As Int64 = 0
    Dim mlProposalID As Int64 = 0
    Dim mlDocumentID As Int64 = 0
    ''' <summary>
    ''' Both dates start at 1 January 1900 and are written as they are by Create and Update, so a
    ''' caller that never sets them stores that value rather than an empty date.
    ''' </summary>
    Dim mdtSentOn As Date = #1/1/1900#
    Dim mdtReceivedOn As Date = #1/1/1900#
    Dim msRemarks As String

    Public Property DocVerifyID() As Int64
        Get
            Return mlDocVerifyID
        End Get
        Set(ByVal Value As Int64)
            mlDocVerifyID = Value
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
    Public Property DocumentID() As Int64
        Get
            Return mlDocumentID
        End Get
        Set(ByVal Value As Int64)
            mlDocumentID = Value
        End Set
    End Property
    Public Property SentOn() As Date
        Get
            Return mdtSentOn
        End Get
        Set(ByVal Value As Date)
            mdtSentOn = Value
        End Set
    End Property
    Public Property ReceivedOn() As Date
        Get
            Return mdtReceivedOn
        End Get
        Set(ByVal Value As Date)
            mdtReceivedOn = Value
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
#End Region

#Region "ESS BPA Related code GetVerifyDocumentList"
    ''' <summary>
    ''' Builds a SELECT on NT_Document_VerifyList filtered by proposal and, optionally, by document.
    ''' For example, proposal 12 with no document gives WHERE ProposalID = 12 ORDER BY
    ''' ProposalID,DocumentID ASC, while document 5 adds AND DocumentID = 5. Errors are logged and
    ''' then re-thrown to the caller.
    ''' </summary>
    Public Function GetVerifyDocumentList(ByVal plProposalID As Int64, Optional ByVal plDocumentID As Int64 = -1) As DataTable
        'This function is used to get the list of verification document submitted for particular proposal
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Select * ").Append(" From NT_Document_VerifyList")
            lsSQL.Append(" WHERE ProposalID = ").Append(plProposalID)
            ' -1 is the default and means every document of the proposal, so a real document with
            ' identifier -1 can never be filtered on its own.
            If plDocumentID <> -1 Then
                lsSQL.Append(" AND DocumentID = ").Append(plDocumentID)
            End If
            lsSQL.Append(" ORDER BY ProposalID,DocumentID ASC")
            ' Only the first table of the returned data set is handed back; the optional arguments
            ' of GetData are left at their defaults.
            Return clsDataAccessFunctions.GetData(lsSQL.ToString, , , , ).Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_DocumetVerifyList", "GetVerifyDocumentList", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
        End Try
    End Function
#End Region

#Region "ESS BPA Related Code Create"
    ''' <summary>
    ''' Inserts one row built from the current field values inside a transaction. DocVerifyID is
    ''' left out of the column list, and the value returned by AddData is kept in mlDocVerifyID so a
    ''' later Update on this object hits the new row.
    ''' </summary>
    Public Function Create()
        'This function is used to insert the data into NT_Document_VerifyList table
        'It returns Document Verification id if record is inserted successfully 
        Dim lblnBeginTrans, lblnCommitTrans As Boolean
        Dim lsSQL As String
        Try
            lblnBeginTrans = clsDataAccessFunctions.BeginTrans()
            lsSQL = "INSERT INTO NT_Document_VerifyList(ProposalID, DocumentID, SentOn, ReceivedOn, Remarks "
            lsSQL += ")" & vbCrLf & "VALUES("

            ' IDs are concatenated as plain numbers, while the two dates and the remarks go
            ' through GetQuote before being placed in the VALUES list.
            lsSQL += mlProposalID & "," & mlDocumentID & "," & clsFunctions.GetQuote(mdtSentOn) & "," & clsFunctions.GetQuote(mdtReceivedOn) & ","
            lsSQL += clsFunctions.GetQuote(msRemarks)
            lsSQL += ") " & vbCrLf


            mlDocVerifyID = clsDataAccessFunctions.AddData(lsSQL, "NT_Document_VerifyList" _
                            , , Nothing)

            ' The same True flag is passed to CommitTrans here and to RollBackTrans in the error
            ' path.
            lblnCommitTrans = True
            clsDataAccessFunctions.CommitTrans(lblnCommitTrans)
            Return mlDocVerifyID
        Catch ex As Exception
            ' Unlike Update and Delete, a failure here is rolled back and logged but not
            ' re-thrown; callers learn of it only through the return value 0.
            lblnCommitTrans = True
            clsDataAccessFunctions.RollBackTrans(lblnCommitTrans)
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_Document_VerifyList", "Create", ex.Message)
            Return 0
        Finally

        End Try
    End Function
#End Region

#Region "ESS BPA Related Code Update"
    ''' <summary>
    ''' Changes only SentOn, ReceivedOn and Remarks of the row whose DocVerifyID equals
    ''' mlDocVerifyID; ProposalID and DocumentID are never rewritten, so moving a row to another
    ''' proposal or document is not possible through this method.
    ''' </summary>
    Public Function Update()
        'This function is used to update record in NT_Document_VerifyList table
        Dim lstrSql As String
        Dim lblnBeginTran, lblnCommitTrans As Boolean
        Try
            lblnBeginTran = clsDataAccessFunctions.BeginTrans()
            lstrSql = "UPDATE NT_Document_VerifyList SET "
            lstrSql += " SentOn = " & clsFunctions.GetQuote(mdtSentOn) & "," & vbCrLf & _
                        " ReceivedOn = " & clsFunctions.GetQuote(mdtReceivedOn) & "," & vbCrLf & _
                        " Remarks = " & clsFunctions.GetQuote(msRemarks)
            lstrSql += " WHERE DocVerifyID = " & mlDocVerifyID
            clsDataAccessFunctions.UpdateData(lstrSql, , Nothing)
            lblnCommitTrans = True
            clsDataAccessFunctions.CommitTrans(lblnCommitTrans)
        Catch ex As Exception
            lblnCommitTrans = True
            clsDataAccessFunctions.RollBackTrans(lblnCommitTrans)
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_Document_VerifyList", "Update", ex.Message)
            ' After rollback and logging the original exception is re-thrown, so the caller sees
            ' the failure.
            Throw
        Finally
        End Try
    End Function
#End Region

#Region "ESS BPA Related Code Delete"
    ''' <summary>
    ''' Removes every verification row of the proposal in mlProposalID, not just the row in
    ''' mlDocVerifyID, within a single transaction; the other fields are ignored.
    ''' </summary>
    Public Function Delete()
        'This function is used to delete the verification records of a proposal from NT_Document_VerifyList table
        Dim lstrSql As String
        Dim lblnBeginTran, lblnCommitTrans As Boolean
        Try
            lblnBeginTran = clsDataAccessFunctions.BeginTrans()
            lstrSql = "DELETE NT_Document_VerifyList WHERE ProposalID = " & mlProposalID
            clsDataAccessFunctions.DeleteData(lstrSql, , Nothing)
            lblnCommitTrans = True
            clsDataAccessFunctions.CommitTrans(lblnCommitTrans)
        Catch ex As Exception
            lblnCommitTrans = True
            clsDataAccessFunctions.RollBackTrans(lblnCommitTrans)
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_Document_VerifyList", "Delete", ex.Message)
            Throw
        Finally
        End Try
    End Function
#End Region

End Class
