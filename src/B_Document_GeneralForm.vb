Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
''' <summary>
''' Holds one row of the B_Document_GeneralForm table in its private fields. Save inserts the row
''' and GetDocumentDetails loads a row into the fields. Update and DeleteByProposalID act on one row
''' by its ID. GetByProposalId and GetDocumentCheckList return DataSets without touching the fields.
''' </summary>
Public Class B_Document_GeneralForm

    ''' <summary>
    ''' GetDocumentCheckList casts these members with CInt and compares them to
    ''' NTDP.DocumentProcessID, so each number must equal a stored DocumentProcessID; for example,
    ''' Revised selects process 2. Renumbering them changes which checklist is returned.
    ''' </summary>
    Enum CaseType
        NewCase = 1
        Revised = 2
        Revalidation = 3
        RecordPlan = 4
        Repairs = 5
        ChangeofUse = 6
        Temporary = 7
        Extention = 8
        CompoundWall = 9
        Renewal = 10
    End Enum

    ''' <summary>
    ''' Row key. Save sets it from AddData's result and Ini_DevelopmentDetails sets it from a loaded
    ''' row. Update uses it in its WHERE clause, so it must be set by one of those first.
    ''' </summary>
    Private miID As Integer
    Private miOrderNo As String
    Private miOrderDate As Date


    Private msType As String
    Private miProposalId As Integer

    Private miDocumentId As Integer
    Private msRemarks As String
    Property ProposalId As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property
    Property ID As Integer
        Get
            Return miID
        End Get
        Set(ByVal Value As Integer)
            miID = Value
        End Set

    End Property
    Property OrderNo As String
        Get
            Return miOrderNo
        End Get
        Set(ByVal Value As String)
            miOrderNo = Value
        End Set

    End Property
    Property OrderDate As Date
        Get
            Return miOrderDate
        End Get
        Set(ByVal Value As Date)
            miOrderDate = Value
        End Set

    End Property
    Property Type As String
        Get
            Return msType
        End Get
        Set(ByVal Value As String)
            msType = Value
        End Set
    End Property



    Property DocumentId As Integer
        Get
            Return miDocumentId
        End Get
        Set(ByVal Value As Integer)
            miDocumentId = Value
        End Set
    End Property
    Property Remarks As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property


    ' To save record in Table 
    Function Save()
        Dim strSQL As New StringBuilder
        Dim lbTrans As Boolean
        Try
            strSQL.Append(" Insert Into B_Document_GeneralForm ").Append(" (ProposalId,OrderNo,OrderDate,Type, DocumentId, Remarks ) ").Append(" Values (").Append(miProposalId & "," & _
                                                                            GetQuote(miOrderNo, False) & ",")
            strSQL.Append(GetQuote(miOrderDate, False) & "," & _
                             GetQuote(msType, False) & "," & _
                         miDocumentId & "," & _
                         GetQuote(msRemarks, False) & " )")

            ' The flag returned here is passed to both CommitTrans and RollBackTrans, so the same
            ' transaction state is ended whichever path runs.
            lbTrans = BeginTrans("TCDataSource")
            miID = AddData(strSQL.ToString(), "B_Document_GeneralForm", "TCDataSource", Nothing)
            CommitTrans(lbTrans, "TCDataSource")

            Save = miID

        Catch ex As Exception
            ' The error is logged and not rethrown, so callers see the failure only through the -1
            ' return value.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Document_GeneralForm", "SaveNocDocuments", ex.Message)
            RollBackTrans(lbTrans, "TCDataSource")
            Save = -1

        Finally
            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The parameter has the same name as the miID field and hides it inside this method. The WHERE
    ''' clause uses the value passed in.
    ''' </summary>
    Function GetDocumentDetails(ByVal miID As Integer)

        Dim lDataSet As dataset

        Dim strSQL As New StringBuilder
        Try
            strSQL.Append(" Select ID, ProposalId,OrderNo,OrderDate,Type,DocumentId, Remarks from B_Document_GeneralForm").Append(" Where ID = ").Append(miID)
            lDataSet = GetData(strSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            ' Only a matching row is copied into the properties. With zero rows the properties
            ' keep whatever values they already held.
            If lDataSet.Tables(0).Rows.Count <> 0 Then

                Ini_DevelopmentDetails(lDataSet.Tables(0).Rows(0))

            Else
                miID = 0
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Document_GeneralForm", "GetDetails", ex.Message)
        Finally
            ' The DataSet is disposed here, after its first row has already been copied into the
            ' fields, so nothing reads it later.
            If lDataSet IsNot Nothing Then lDataSet.Dispose()
            lDataSet = Nothing
            strSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the columns by name, so every name must appear in the SELECT lists that supply the
    ''' row. Each value goes through an implicit conversion to the property type. A NULL column
    ''' arrives as DBNull, which cannot convert to Integer, String or Date, and throws.
    ''' </summary>
    Friend Sub Ini_DevelopmentDetails(ByVal pyDataRow As DataRow)

        Me.ID = pyDataRow("ID")
        Me.ProposalId = pyDataRow("ProposalId")
        Me.OrderNo = pyDataRow("OrderNo")
        Me.OrderDate = pyDataRow("OrderDate")
        Me.Type = pyDataRow("Type")
        Me.DocumentId = pyDataRow("DocumentId")
        Me.Remarks = pyDataRow("Remarks")


    End Sub

    ''' <summary>
    ''' Rewrites OrderNo, OrderDate, DocumentId, Remarks and Type for the row identified by miID.
    ''' ProposalId is not part of the SET list, so it never changes here. Unlike Save, errors are
    ''' logged and then passed on to the caller.
    ''' </summary>
    Function Update()
        Dim strSQL As New StringBuilder
        Try
            strSQL.Append(" Update B_Document_GeneralForm set  ").Append(" OrderNo = ").Append(GetQuote(OrderNo, False)).Append(",").Append( _
                            " OrderDate =").Append(GetQuote(OrderDate, False)).Append(",").Append( _
                            " DocumentId =").Append(miDocumentId).Append(",").Append( _
                            " Remarks =").Append(GetQuote(msRemarks, False)).Append(",").Append( _
                            " Type	= ").Append(GetQuote(Type, False))
            strSQL.Append(" where ID   = ").Append(miID)

            UpdateData(strSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Document_GeneralForm", "Update", ex.Message)
            Throw ex
        Finally
            strSQL = Nothing
        End Try
    End Function

    ' To delete Record from database on the basis of  ID
    Function DeleteByProposalID(ByVal miID As Integer)

        Dim lbTrans As Boolean
        Dim strSQL As String
        Try
            lbTrans = BeginTrans("TCDataSource")
            strSQL = " Delete From B_Document_GeneralForm where ID = " & miID

            DeleteData(strSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lbTrans, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Document_GeneralForm", "DeleteByID", ex.Message)
            RollBackTrans(lbTrans, "TCDataSource")
        Finally
            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The optional document filter is added only for values above zero. The default of -1
    ''' therefore returns every form row of the proposal. If an exception occurs, it is logged and
    ''' the function returns Nothing.
    ''' </summary>
    Function GetByProposalId(ByVal miProposalId As Integer, Optional miDocumentId As Integer = -1) As DataSet

        Dim lDataSet As DataSet
        Dim strSQL As New StringBuilder
        Try
            strSQL.Append(" Select ID, ProposalId,OrderNo,OrderDate,Type, " & _
                            " DocumentId, Remarks from B_Document_GeneralForm").Append(" Where ProposalId = ").Append(miProposalId)
            If miDocumentId > 0 Then
                strSQL.Append(" And DocumentId   = ").Append(miDocumentId)
            End If
            lDataSet = GetData(strSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            Return lDataSet
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Document_GeneralForm", "GetByProposalId", ex.Message)
        Finally
            If lDataSet IsNot Nothing Then lDataSet.Dispose()
            lDataSet = Nothing
            strSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists the checklist documents for one proposal and one case type. It joins the process,
    ''' master and checklist tables, then left-joins this table, so documents with no saved form
    ''' still appear. ISNULL fills those rows with 0, empty text or 1900-01-01. ChildCount counts
    ''' the master documents whose ParentID is this document. On an exception the error is logged
    ''' and Nothing is returned.
    ''' </summary>
    Function GetDocumentCheckList(ByVal plProposalID As Long, ByVal pyCaseType As B_Document_GeneralForm.CaseType, Optional ByVal pbCheckForAttached As Boolean = False, Optional ByVal pbAttached As Boolean = True, Optional ByVal pbIsFomAttached As Boolean = False, Optional ByVal pbCheckForValidate As Boolean = False, Optional ByVal pbValidate As Boolean = True, Optional ByVal pbCheckForVerified As Boolean = False, Optional ByVal pbVerified As Boolean = True, Optional ByVal psDocumentID As String = "", Optional ByVal piIOMODE As Integer = 0) As DataSet
        Dim strSQL As New StringBuilder
        Try

            strSQL.Append(" Select isnull(NDoc.ID,0) as NDoc ,isnull(NDoc.OrderNo,'') as OrderNo,isnull(NDoc.OrderDate,'1900-01-01') as OrderDate,Isnull(NDoc.Type,0) as Type ,Isnull(NDoc.Remarks,'') as Remarks ,").Append(" NTDM.IsFomAttached,NTDM.FormPath,NTDM.TypeOfForm,NTDM.DocumentID,Status, isnull(NTDC.ProposalID,0) as ProposalID, NTDM.DocumentName,NTDP.DocumentType,").Append(" NTDC.VerifiedRemarks,NTDC.ValidateRemarks, NTDC.AEStatus,isnull(NTDC.AttachedFlag,0) as AttachedFlag,").Append(" isnull(NTDC.VerifiedFlag,0) as VerifiedFlag, isnull(NTDC.PageNo,0) as PageNo, isnull(NTDC.PageToNo,0) as PageToNo,NTDP.IOMODE,").Append(" NTDC.ATTACHMENT,NTDC.ATTACHMENTFILENAME,isnull(NTDC.Version,0) as Version,(SELECT COUNT(DocumentID)").Append(" FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount , NTDM.DocDescription,").Append(" isNull(NTDC.ValidateFlag,0) as ValidateFlag,NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath,NTDM.IsDocDetailsReq,NTDM.DeptCode  from ").Append(" NT_Document_Process NTDP INNER JOIN ").Append(" NT_Document_Master NTDM ON NTDP.DocumentID = NTDM.DocumentID INNER JOIN ").Append(" NT_Document_CheckList NTDC ON NTDP.DocumentID = NTDC.DocumentID AND NTDP.DocumentProcessID = NTDC.DocumentProcessID AND NTDP.DeptID = NTDC.DeptID ").Append(" Left Outer join B_Document_GeneralForm NDoc ON  NDoc.DocumentID =NTDC.DocumentID AND NDoc.ProposalID = NTDC.ProposalID ")
            strSQL.Append("").Append(" WHERE ").Append(" NTDP.DocumentProcessID = ").Append(CInt(pyCaseType))
            strSQL.Append(" and NTDC.ProposalID = ").Append(plProposalID)

            ' Each pbCheckFor flag switches a filter on, and its paired flag picks the value 1 or
            ' 0. With the default pbCheckForAttached = False, attached and unattached documents
            ' are both returned.
            If pbCheckForAttached = True Then
                If pbAttached = True Then
                    strSQL.Append("").Append(" AND NTDC.AttachedFlag = 1 ")
                Else
                    strSQL.Append("").Append(" AND NTDC.AttachedFlag = 0 ")
                End If
            End If

            ' This filter has no switch and is always applied. With the default False, only
            ' documents with IsFomAttached = 0 are returned.
            If pbIsFomAttached = True Then
                strSQL.Append("").Append(" AND NTDM.IsFomAttached = 1 ")
            Else
                strSQL.Append("").Append(" AND NTDM.IsFomAttached = 0 ")
            End If

            If pbCheckForValidate = True Then
                If pbValidate = True Then
                    strSQL.Append("").Append(" AND NTDC.ValidateFlag = 1 ")
                Else
                    strSQL.Append("").Append(" AND NTDC.ValidateFlag = 0 ")
                End If
            End If
            If pbCheckForVerified = True Then
                If pbVerified = True Then
                    strSQL.Append("").Append(" AND NTDC.VerifiedFlag = 1 ")
                Else
                    strSQL.Append("").Append(" AND NTDC.VerifiedFlag = 0 ")
                End If
            End If
            ' An IO mode of zero or less adds no condition. Any positive value limits the rows to
            ' that single IOMODE.
            If piIOMODE > 0 Then
                strSQL.Append(" AND NTDP.IOMODE IN (").Append(piIOMODE).Append(") ")
            End If

            ' The comma-separated IDs are trimmed and parsed as Long, and any part that does not
            ' parse is dropped. For example, "12, x,7" becomes IN (12,7).
            If psDocumentID <> "" Then
                Dim lsIds As New List(Of String)
                For Each lsPart As String In psDocumentID.Split(","c)
                    Dim llId As Long
                    If Long.TryParse(lsPart.Trim(), llId) Then lsIds.Add(llId.ToString())
                Next
                strSQL.Append(" AND NTDP.DocumentID IN (").Append(String.Join(",", lsIds)).Append(") ")
            End If

            ' Sorting is by the left-joined form table's DocumentID. Rows without a saved form
            ' have NULL in this key.
            strSQL.Append(" order by NDoc.DocumentID, NDoc.ProposalId").Append(" ")
            Return GetData(strSQL.ToString, "", Nothing, "TCDataSource", Nothing)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "GetDocumentCheckList", ex.Message)
        Finally
            strSQL = Nothing

        End Try
    End Function

End Class
