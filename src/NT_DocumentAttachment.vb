' Stores one row of the NT_DocumentAttachment table in private fields exposed as properties, and
' builds SQL text from those fields or from method arguments to insert, read, update, delete and
' count attachment rows through clsDataAccessFunctions. Save inserts the current field values and
' keeps the returned key in AttachID. GetAttachmentDetailsById fills the fields from one row
' through Ini_AttachmentDetails, and Update or UpdateDocAttachment write them back. The filter
' methods use -1, or 0 in some places, to mean "no condition". Errors are logged through
' clsFunctions.ErrorLog; only Update rethrows them.
#Region "Namespace and Class Defination."

Imports System.Text
Imports RALNETEC.DataAccess

Public Class NT_DocumentAttachment

#Region " Class Member Declarations "
    ''' <summary>
    ''' Row key: Save sets it from the insert result, Ini_AttachmentDetails sets it from a loaded
    ''' row, and Update uses it in its WHERE clause.
    ''' </summary>
    Private miAttachID As Integer
    Private miProposaID As Integer
    Private miDocumentId As Integer
    Private msAttachmentPath As String
    Private msAttachmentSize As String
    Private msExtension As String
    Private mdAttachedOn As Date
    Private msAttachedFileName As String
    Private msRemark As String
    Private msVirtualPath As String
    Private miType As Integer
    Private msCMSPath As String
    Private miStatus As Short
    ''' <summary>
    ''' Starts at -1 rather than 0, so Save and Update write -1 into the Version column unless a
    ''' caller sets it first.
    ''' </summary>
    Private miVersion As Integer = -1
    Private miMessageID As Integer
    Private miDocChkID As Integer
#End Region

    ''' <summary>
    ''' Makes AttachmentSize the text "0" instead of Nothing, so a Save without an explicit size
    ''' still quotes a value.
    ''' </summary>
    Public Sub New()
        AttachmentSize = CStr(0)
    End Sub

#Region "Public Properties"

    ''' <summary>
    ''' Used as the WHERE key in Update.
    ''' </summary>
    Public Property AttachID() As Integer
        Get
            AttachID = miAttachID
        End Get
        Set(ByVal Value As Integer)
            miAttachID = Value
        End Set
    End Property

    ''' <summary>
    ''' Property and column both use the name ProposaID, as in every query below.
    ''' </summary>
    Public Property ProposaID() As Integer
        Get
            ProposaID = miProposaID
        End Get
        Set(ByVal Value As Integer)
            miProposaID = Value
        End Set
    End Property

    Public Property DocumentId() As Integer
        Get
            DocumentId = miDocumentId
        End Get
        Set(ByVal Value As Integer)
            miDocumentId = Value
        End Set
    End Property

    Public Property AttachmentPath() As String
        Get
            AttachmentPath = msAttachmentPath
        End Get
        Set(ByVal Value As String)
            msAttachmentPath = Value
        End Set
    End Property

    Public Property AttachmentSize() As String
        Get
            AttachmentSize = msAttachmentSize
        End Get
        Set(ByVal Value As String)
            msAttachmentSize = Value
        End Set
    End Property

    Public Property Extension() As String
        Get
            Extension = msExtension
        End Get
        Set(ByVal Value As String)
            msExtension = Value
        End Set
    End Property

    Public Property AttachedOn() As Date
        Get
            AttachedOn = mdAttachedOn
        End Get
        Set(ByVal Value As Date)
            mdAttachedOn = Value
        End Set
    End Property

    Public Property AttachedFileName() As String
        Get
            AttachedFileName = msAttachedFileName
        End Get
        Set(ByVal Value As String)
            msAttachedFileName = Value
        End Set
    End Property

    Public Property Remark() As String
        Get
            Remark = msRemark
        End Get
        Set(ByVal Value As String)
            msRemark = Value
        End Set
    End Property

    Public Property VirtualPath() As String
        Get
            VirtualPath = msVirtualPath
        End Get
        Set(ByVal Value As String)
            msVirtualPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Written by Save, Update and UpdateDocAttachment, and used as a filter by
    ''' GetAttachmentDetails and DeleteByProposalID.
    ''' </summary>
    Public Property Type() As Integer
        Get
            Type = miType
        End Get
        Set(ByVal Value As Integer)
            miType = Value
        End Set
    End Property

    Public Property CMSPath() As String
        Get
            CMSPath = msCMSPath
        End Get
        Set(ByVal Value As String)
            msCMSPath = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = miStatus
        End Get
        Set(ByVal Value As Short)
            miStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds -1 until a caller or Ini_AttachmentDetails assigns it.
    ''' </summary>
    Public Property Version() As Integer
        Get
            Version = miVersion
        End Get
        Set(ByVal Value As Integer)
            miVersion = Value
        End Set
    End Property

    Public Property MessageID() As Integer
        Get
            MessageID = miMessageID
        End Get
        Set(ByVal Value As Integer)
            miMessageID = Value
        End Set
    End Property

    Public Property DocChkID() As Integer
        Get
            DocChkID = miDocChkID
        End Get
        Set(ByVal Value As Integer)
            miDocChkID = Value
        End Set
    End Property

#End Region

#Region " Properties and Methods Of Class "

#Region "Document Attachment OPERATIONS."

    ''' <summary>
    ''' Inserts the fields and returns the new key, or -1 after logging the error and rolling back
    ''' if any step throws. String and date fields go through GetQuote. Numeric fields are appended
    ''' as their text, e.g. miType 2 becomes "2,".
    ''' </summary>
    Public Function Save() As Object
        Dim loStringBuilder As New StringBuilder
        Dim lbTrans As Boolean
        Try
            ' The column list fixes the order of the values appended below, so adding a column
            ' needs a value at the same position.
            loStringBuilder.Append(" Insert Into NT_DocumentAttachment ").Append(" ( ProposaID,DocumentId,AttachmentPath, AttachmentSize,Extension,AttachedOn,AttachedFileName,Remark,VirtualPath,Type, CMSPath, Status, Version,MessageID,DocChkID ) ").Append(" Values (")
            loStringBuilder.Append(miProposaID & ",")
            loStringBuilder.Append(miDocumentId & ",")
            loStringBuilder.Append(clsFunctions.GetQuote(msAttachmentPath, False) & ",")
            loStringBuilder.Append(clsFunctions.GetQuote(msAttachmentSize, False) & ",")
            loStringBuilder.Append(clsFunctions.GetQuote(msExtension, False) & ",")
            loStringBuilder.Append(clsFunctions.GetQuote(mdAttachedOn, False) & ",")
            loStringBuilder.Append(clsFunctions.GetQuote(msAttachedFileName, False) & ",")
            loStringBuilder.Append(clsFunctions.GetQuote(msRemark, False) & ",")
            loStringBuilder.Append(clsFunctions.GetQuote(msVirtualPath, False) & ",")
            loStringBuilder.Append(miType & ",")
            loStringBuilder.Append(clsFunctions.GetQuote(msCMSPath, False) & ",")
            loStringBuilder.Append(miStatus & ",")
            loStringBuilder.Append(miVersion & ",")
            ' MessageID and DocChkID are read through their properties, which return the same
            ' fields used elsewhere.
            loStringBuilder.Append(MessageID & ",")
            loStringBuilder.Append(DocChkID & ")")

            ' The transaction is opened only after the text is built, so if building throws,
            ' lbTrans is still False when RollBackTrans is called.
            lbTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' AddData's result goes through CInt and is stored in the field, e.g. a returned 42
            ' makes AttachID 42 for later Update calls.
            miAttachID = CInt(clsDataAccessFunctions.AddData(loStringBuilder.ToString, "NT_DocumentAttachment", "TCDataSource"))
            clsDataAccessFunctions.CommitTrans(lbTrans, "TCDataSource")
            Return miAttachID
        Catch oException As Exception
            ' Assigning to the function name sets the return value, which is returned after the
            ' Finally block runs.
            Save = -1
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_DocumentAttachment", "SaveDocumentAttachment", oException.Message)
            clsDataAccessFunctions.RollBackTrans(lbTrans, "TCDataSource")
        Finally
            loStringBuilder = Nothing
        End Try
    End Function


    'Get attachment info based on AttachID.
    Public Function GetAttachmentDetailsById(ByVal miAttachID As Integer)
        ' Loads one row by key into this object's fields. The parameter has the same name as the
        ' field, so inside this method miAttachID means the argument.
        Dim loDataSet As DataSet
        Dim loStringBuilder As New StringBuilder
        Try
            loStringBuilder.Append(" Select AttachID,ProposaID,DocumentId,AttachmentPath, AttachmentSize,Extension,AttachedOn,AttachedFileName,Remark,VirtualPath,Type, CMSPath, Status, Version,MessageID,DocChkID From NT_DocumentAttachment ").Append(" Where AttachID = " & miAttachID)
            loDataSet = clsDataAccessFunctions.GetData(loStringBuilder.ToString(), , , "TCDataSource")
            ' Only the first row is copied, which is enough because AttachID is the key being
            ' matched.
            If loDataSet.Tables(0).Rows.Count <> 0 Then
                Call Ini_AttachmentDetails(loDataSet.Tables(0).Rows(0))
            Else
                miAttachID = 0
            End If
        Catch oException As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_DocumentAttachment", "GetAttachmentDetailsById", oException.Message)
        Finally
            ' The field values have already been copied out of the row, so disposing the DataSet
            ' does not change the object.
            If loDataSet IsNot Nothing Then loDataSet.Dispose()
            loDataSet = Nothing
            loStringBuilder = Nothing
        End Try
    End Function
    'Get attachment details based on the given filters.

    Public Function GetAttachmentDetails(Optional ByVal miProposalID As Integer = -1, Optional ByVal miDocumentId As Integer = -1, Optional ByVal miType As Integer = -1, Optional ByVal piStatus As Short = -1, Optional ByVal piMessageID As Integer = -1, Optional ByVal piDocChkID As Integer = -1) As DataSet
        Dim loDataSet As DataSet
        Dim loStringBuilder As New StringBuilder
        Try
            ' "Where 1 =1" lets every optional filter start with AND. For example,
            ' GetAttachmentDetails(5, , 2) produces " Where 1 =1  AND ProposaID = 5 AND Type = 2".
            ' A -1 argument adds no condition, so passing no arguments lists every row.
            loStringBuilder.Append(" Select AttachID,ProposaID,DocumentId,AttachmentPath, AttachmentSize,Extension,AttachedOn,AttachedFileName,Remark,VirtualPath,Type, CMSPath, Status,Version,MessageID,DocChkID From NT_DocumentAttachment ").Append(" Where 1 =1 ")
            If miProposalID <> -1 Then
                loStringBuilder.Append(" AND ProposaID = " & miProposalID)
            End If
            If miDocumentId <> -1 Then
                loStringBuilder.Append(" AND DocumentId = " & miDocumentId)
            End If
            If miType <> -1 Then
                loStringBuilder.Append(" AND Type = " & miType)
            End If
            If piStatus <> -1 Then
                loStringBuilder.Append(" AND Status = " & piStatus)
            End If
            If piMessageID <> -1 Then
                loStringBuilder.Append(" AND MessageID = " & piMessageID)
            End If
            If piDocChkID <> -1 Then
                loStringBuilder.Append(" AND DocChkID = " & piDocChkID)
            End If

            ' If an exception is thrown, the function ends without a Return and yields Nothing
            ' after logging.
            loDataSet = clsDataAccessFunctions.GetData(loStringBuilder.ToString(), , , "TCDataSource")

            Return loDataSet
        Catch oException As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_DocumentAttachment", "GetAttachmentDetails", oException.Message)
        Finally
            If loDataSet IsNot Nothing Then loDataSet.Dispose()
            loDataSet = Nothing
            loStringBuilder = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Values 1 and 2 are compared with NTDP.DocumentType in GetAttachmentwithDocumentCheckList,
    ''' while All (3) skips that filter.
    ''' </summary>
    Enum DocumentType
        MandatoryDocuments = 1
        OptionalDocuements = 2
        All = 3
    End Enum

    ''' <summary>
    ''' All (0) skips the DocumentGroupID filter in GetAttachmentwithDocumentCheckList, and any
    ''' other member is appended as its integer value.
    ''' </summary>
    Enum DocumentGroup
        All = 0

        OwnershipDocuments = 1
        OpinionsFromOtherDepartmentsDocuments = 2
        NoObjectionCertificates = 3
        RegistrationDocuments = 4
        LayoutSubdivisionAmalgamationDocuments = 5
        ProjectFeasibility = 6
        WaterSuitability = 7
    End Enum

    ''' <summary>
    ''' Get Checklist details.
    ''' </summary>
    ''' <param name="pyCaseType"></param>
    ''' <param name="pyDocumentType"></param>
    ''' <param name="pbChild">to retrive docuemnt belonging to Non Required document</param>
    ''' <param name="pyParentID">Parent ID based on which Document checklist will be retrive</param>
    ''' <param name="pyDocumentGroup">Group of Document for which Document Checklist is to retrieve</param>
    ''' <returns>Dataset containing document checklist details</returns>
    Public Function GetAttachmentwithDocumentCheckList(ByVal pyCaseType As String, Optional ByVal pyDocumentType As DocumentType = DocumentType.All, Optional ByVal plProposalID As Long = -1, Optional ByVal pbChild As Boolean = False, Optional ByVal pyParentID As Long = 0, Optional ByVal pyDocumentGroup As DocumentGroup = DocumentGroup.All, Optional ByVal plDocumentID As Long = -1, Optional ByVal SortOrder As String = "  NTDM.DocumentID, DocumentGroupID, SortID ", Optional ByVal Orderby As Windows.Forms.SortOrder = Windows.Forms.SortOrder.Ascending, Optional ByVal pbCheckForAttached As Boolean = False, Optional ByVal pbAttached As Boolean = True, Optional ByVal plDepartmentID As Long = -1, Optional ByVal pbCheckForValidate As Boolean = False, Optional ByVal pbValidate As Boolean = True, Optional ByVal pbCheckForVerified As Boolean = False, Optional ByVal pbVerified As Boolean = True, Optional ByVal piVersion As Short = 0, Optional ByVal psDocumentID As String = "") As DataSet
        ' Runs one of two queries. A proposal id of -1 or 0 lists the documents defined for the
        ' case type from NT_Document_Master and NT_Document_Process, with AttachedFlag, PageNo and
        ' PageToNo returned as constant 0. Any other id joins the checklist and attachment rows
        ' for that proposal. Each pbCheckFor... flag turns on a filter whose value, 1 or 0, comes
        ' from the matching pbAttached, pbValidate or pbVerified flag. Exceptions are logged and
        ' Nothing is returned.
        Dim loStrBuilder As New StringBuilder
        Dim loDataSet As DataSet

        Try
            If plProposalID = -1 Or plProposalID = 0 Then
                'To get list of all docuemnts which are required for a case type.
                loStrBuilder.Append(" Select NTDM.documentId, Status, NTDM.documentName, NTDM.documentGroupId, NTDM.docdescription, ").Append(" isnull(NTDM.ParentId,0) as ParentID, NTDM.SortId,NTDP.documentType,NTDP.OrgID,").Append(" 0 as AttachedFlag, 0 as PageNo,0 as PageToNo," _
                                & " (SELECT COUNT(DocumentID) FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount,NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath,NTDM.IsDocDetailsReq,NTDM.DeptCode ").Append(" from NT_Document_Master  NTDM").Append(" INNER JOIN NT_Document_Process NTDP ON NTDP.DocumentId = NTDM.DocumentId ")
                ' The case type must parse as a Long, e.g. "12" gives "DocumentProcessID = 12".
                ' Text that is not a number throws, and the error is logged.
                loStrBuilder.Append("").Append(" WHERE ").Append(" NTDP.DocumentProcessID = " & Long.Parse(pyCaseType))
                ' pbChild selects the children of pyParentID; otherwise only top-level rows are
                ' kept. A top-level row is one whose ParentID is null, which isnull maps to -1.
                If pbChild Then
                    loStrBuilder.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ").Append(" AND NTDM.ParentID = " & pyParentID)
                Else
                    loStrBuilder.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
                End If

                If pyDocumentType <> DocumentType.All Then
                    loStrBuilder.Append("").Append(" AND NTDP.DocumentType = " & pyDocumentType)
                End If

                If plDepartmentID <> -1 Then
                    loStrBuilder.Append(" AND NTDP.DeptID = " & plDepartmentID)
                End If

                If psDocumentID <> "" Then
                    ' GetIdList rewrites the list as parsed numbers, e.g. "3, 7" becomes "3,7"
                    ' inside IN ( ).
                    loStrBuilder.Append(" AND NTDP.DocumentID IN (" & GetIdList(psDocumentID) & ") ")
                End If

                If pyDocumentGroup <> DocumentGroup.All Then
                    loStrBuilder.Append(" AND  NTDM.DocumentGroupID = " & pyDocumentGroup)
                End If
                ' In this mode SortOrder and Orderby are not used; rows are always ordered by
                ' group and then SortID.
                loStrBuilder.Append(" order by NTDM.DocumentGroupID, SortID")
            Else
                'To get  list of documents under a proposal.
                loStrBuilder.Append(" Select ").Append(" NTDM.DocumentID, NTDM.Status, isnull(NTDC.ProposalID,0) as ProposalID, NTDM.DocumentName, ").Append(" NTDP.DocumentType,")
                loStrBuilder.Append(" NTDC.VerifiedRemarks,NTDC.ValidateRemarks, NTDC.AEStatus, ")
                loStrBuilder.Append(" isnull(NTDC.AttachedFlag,0) as AttachedFlag, isnull(NTDC.VerifiedFlag,0) as VerifiedFlag, isnull(NTDC.PageNo,0) as PageNo, isnull(NTDC.PageToNo,0) as PageToNo , ").Append(" NTDC.ATTACHMENT,NTDC.ATTACHMENTFILENAME,isnull(NTDC.Version,0) as Version, ")
                loStrBuilder.Append(" (SELECT COUNT(DocumentID) FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount ").Append(" , NTDM.DocDescription, isNull(NTDC.ValidateFlag,0) as ValidateFlag,NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath ")
                loStrBuilder.Append(" ,NTDA.AttachID,NTDA.AttachedFileName,NTDA.AttachmentPath,NTDA.VirtualPath ,NTDA.Extension, NTDA.CMSPath, NTDA.Status as AttachmentStatus,NTDP.OrgID,NTDM.IsDocDetailsReq,NTDM.DeptCode FROM ").Append(" NT_Document_Process NTDP INNER JOIN ")
                ' Because these are inner joins, a document appears only if it has both an
                ' attachment row and a checklist row for the proposal that match on process and
                ' department.
                loStrBuilder.Append(" NT_Document_Master NTDM ON NTDP.DocumentID = NTDM.DocumentID INNER JOIN NT_DocumentAttachment NTDA ON NTDA.DocumentID = NTDP.DocumentID INNER JOIN ").Append(" NT_Document_CheckList NTDC ON NTDP.DocumentID = NTDC.DocumentID AND NTDP.DocumentProcessID = NTDC.DocumentProcessID AND NTDP.DeptID = NTDC.DeptID ")
                ' The proposal conditions sit in the ON clause of the last join, which for inner
                ' joins filters the same rows a WHERE condition would.
                loStrBuilder.Append("").Append(" AND NTDC.ProposalID =" & plProposalID)
                loStrBuilder.Append("").Append(" AND NTDA.ProposaID =" & plProposalID)
                loStrBuilder.Append("").Append(" WHERE 1=1 ")
                ' The case type filters only when its numeric value is positive, so "0" lists
                ' every process for the proposal.
                If CDbl(pyCaseType) > 0 Then
                    loStrBuilder.Append(" And NTDP.DocumentProcessID = " & pyCaseType)
                End If

                If plDepartmentID <> -1 Then
                    loStrBuilder.Append(" AND NTDP.DeptID = " & plDepartmentID)
                End If

                If pbChild Then
                    loStrBuilder.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ").Append(" AND NTDM.ParentID = " & pyParentID)
                Else
                    loStrBuilder.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
                End If

                If pyDocumentType <> DocumentType.All Then
                    loStrBuilder.Append("").Append(" AND NTDP.DocumentType = " & pyDocumentType)
                End If

                If plDocumentID <> -1 Then
                    loStrBuilder.Append("").Append(" AND NTDP.DocumentID = " & plDocumentID)
                End If

                ' When pbCheckForAttached is False, pbAttached has no effect; the same pairing
                ' holds for the Validate and Verified blocks below.
                If pbCheckForAttached Then
                    If pbAttached = True Then
                        loStrBuilder.Append("").Append(" AND NTDC.AttachedFlag = 1 ")
                    Else
                        loStrBuilder.Append("").Append(" AND NTDC.AttachedFlag = 0 ")
                    End If
                End If

                If pbCheckForValidate Then
                    If pbValidate = True Then
                        loStrBuilder.Append("").Append(" AND NTDC.ValidateFlag = 1 ")
                    Else
                        loStrBuilder.Append("").Append(" AND NTDC.ValidateFlag = 0 ")
                    End If
                End If

                If pbCheckForVerified Then
                    If pbVerified = True Then
                        loStrBuilder.Append("").Append(" AND NTDC.VerifiedFlag = 1 ")
                    Else
                        loStrBuilder.Append("").Append(" AND NTDC.VerifiedFlag = 0 ")
                    End If
                End If

                ' A version of 0 means any version.
                If piVersion <> 0 Then
                    loStrBuilder.Append("").Append(" AND NTDC.Version = " & piVersion)
                End If
                If psDocumentID <> "" Then
                    loStrBuilder.Append(" AND NTDP.DocumentID IN (" & GetIdList(psDocumentID) & ") ")
                End If
                ' With a group selected, the order is fixed to SortID and Orderby is ignored.
                If pyDocumentGroup <> DocumentGroup.All Then
                    loStrBuilder.Append(" AND  NTDM.DocumentGroupID = " & pyDocumentGroup)
                    loStrBuilder.Append(" order by SortID")
                Else
                    ' With the defaults this gives "order by   NTDM.DocumentID, DocumentGroupID,
                    ' SortID  ASC ", where ASC applies only to the last column. GetSortColumnList
                    ' throws on text that is not a column list, and that error is logged by the
                    ' Catch below.
                    loStrBuilder.Append(" order by ").Append(GetSortColumnList(SortOrder)).Append(" ")
                    Select Case Orderby
                        ' None appends no direction, leaving each column's default order.
                        Case Windows.Forms.SortOrder.None

                        Case Windows.Forms.SortOrder.Ascending
                            loStrBuilder.Append(" ASC ")
                        Case Windows.Forms.SortOrder.Descending
                            loStrBuilder.Append(" DESC ")
                    End Select

                End If
            End If
            ' Errors are logged under the label NT_DocumentMaster, and the function then returns
            ' Nothing.
            loDataSet = clsDataAccessFunctions.GetData(loStrBuilder.ToString, , , "TCDataSource")
            Return loDataSet
        Catch oException As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_DocumentMaster", "GetAttachmentwithDocumentCheckList", oException.Message)
        Finally
            loStrBuilder = Nothing
        End Try
    End Function

    'Returns the sort column list after checking that each entry is a column name, optionally followed by ASC or DESC.
    Private Function GetSortColumnList(ByVal psSortOrder As String) As String
        ' Each comma-separated entry must be a name or a bracketed name, optionally dotted,
        ' optionally followed by ASC or DESC, with whitespace around it allowed. For example,
        ' "NTDM.DocumentID, SortID DESC" passes, while "SortID; x" throws ArgumentException. The
        ' input is returned unchanged when every entry passes.
        Dim lsColumns() As String = psSortOrder.Split(","c)
        For liIndex As Integer = 0 To lsColumns.Length - 1
            If Not System.Text.RegularExpressions.Regex.IsMatch(lsColumns(liIndex), "^\s*(\[[^\[\]]+\]|[A-Za-z_][A-Za-z0-9_]*)(\.(\[[^\[\]]+\]|[A-Za-z_][A-Za-z0-9_]*))*(\s+(ASC|DESC))?\s*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                Throw New ArgumentException("Invalid sort column list.", "SortOrder")
            End If
        Next
        Return psSortOrder
    End Function

    'Returns a comma separated list of numeric IDs.
    Private Function GetIdList(ByVal psIds As String) As String
        ' Each entry is parsed as a Long and written back as its plain digits, e.g. " 12,5"
        ' becomes "12,5". An empty or non-numeric entry, as in "3,,4", throws FormatException to
        ' the caller.
        Dim lsIds() As String = psIds.Split(","c)
        For liIndex As Integer = 0 To lsIds.Length - 1
            lsIds(liIndex) = Long.Parse(lsIds(liIndex)).ToString()
        Next
        Return String.Join(",", lsIds)
    End Function

#End Region

#Region "Initialization of the properties"

    ''' <summary>
    ''' Copies the row's columns into the properties by name, relying on implicit conversion. The
    ''' row needs all sixteen columns selected by GetAttachmentDetailsById. Assignments run in
    ''' order, so a conversion failure leaves the earlier properties already set and the later ones
    ''' unchanged.
    ''' </summary>
    Friend Sub Ini_AttachmentDetails(ByVal pyDataRow As DataRow)
        AttachID = pyDataRow("AttachID")
        ProposaID = pyDataRow("ProposaID")
        DocumentId = pyDataRow("DocumentId")
        AttachmentPath = pyDataRow("AttachmentPath")
        AttachmentSize = pyDataRow("AttachmentSize")
        Extension = pyDataRow("Extension")
        AttachedOn = pyDataRow("AttachedOn")
        AttachedFileName = pyDataRow("AttachedFileName")
        Remark = pyDataRow("Remark")
        VirtualPath = pyDataRow("VirtualPath")
        Type = pyDataRow("Type")
        CMSPath = pyDataRow("CMSPath")
        Status = pyDataRow("Status")
        Version = pyDataRow("Version")
        MessageID = pyDataRow("MessageID")
        DocChkID = pyDataRow("DocChkID")
    End Sub

#End Region

#Region "Update OPERATIONS"


    ''' <summary>
    ''' Writes every field except AttachID to the row with that AttachID. No transaction is opened
    ''' here. Unlike the other methods, it rethrows after logging, so callers see the failure.
    ''' </summary>
    Public Function Update()
        Dim loSqlQuery As New System.Text.StringBuilder

        Try

            'Build the SQL query
            loSqlQuery.Append(" Update NT_DocumentAttachment set  ")

            loSqlQuery.Append(" ProposaID = " & ProposaID & ",")

            loSqlQuery.Append(" DocumentId =" & DocumentId & ",")

            loSqlQuery.Append(" AttachmentPath = " & clsFunctions.GetQuote(AttachmentPath, False) & ",")

            loSqlQuery.Append(" AttachmentSize = " & clsFunctions.GetQuote(AttachmentSize, False) & ",")

            ' The tab characters inside these strings are only whitespace in the SQL.
            loSqlQuery.Append(" Extension =	  " & clsFunctions.GetQuote(Extension, False) & ",")

            loSqlQuery.Append(" AttachedOn =	 " & clsFunctions.GetQuote(AttachedOn, False) & ",")

            loSqlQuery.Append(" AttachedFileName =	 " & clsFunctions.GetQuote(AttachedFileName, False) & ",")

            loSqlQuery.Append(" Remark =	 " & clsFunctions.GetQuote(Remark, False) & ",")

            loSqlQuery.Append(" VirtualPath =	 " & clsFunctions.GetQuote(VirtualPath, False) & ",")

            loSqlQuery.Append(" CMSPath =	 " & clsFunctions.GetQuote(msCMSPath, False) & ",")

            loSqlQuery.Append(" Status =	 " & miStatus & ",")

            loSqlQuery.Append(" Version =	 " & miVersion & ",")

            loSqlQuery.Append(" MessageID =	 " & miMessageID & ",")

            loSqlQuery.Append(" DocChkID =	 " & miDocChkID & ",")

            ' Type comes last, so no comma comes before the WHERE clause.
            loSqlQuery.Append(" Type =	 " & Type)

            loSqlQuery.Append(" where AttachID= " & AttachID)

            'Execute the SQL query
            clsDataAccessFunctions.UpdateData(loSqlQuery.ToString, "TCDataSource")

        Catch oException As Exception

            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_DocumentAttachment", "Update", oException.Message)

            Throw oException

        Finally

            loSqlQuery = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Changes only the VirtualPath column of one row on the "DataSource" connection, inside its
    ''' own transaction. Errors are logged and not rethrown.
    ''' </summary>
    Public Sub UpdateVitualPath(ByVal piAttachID As Integer, ByVal psVirtualPath As String)
        Dim lbTrans As Boolean
        Dim lsSQL As String
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            lsSQL = "UPDATE NT_DocumentAttachment SET "
            lsSQL &= " VirtualPath = " & clsFunctions.GetQuote(psVirtualPath, False)
            lsSQL &= " WHERE AttachID = " & piAttachID
            clsDataAccessFunctions.UpdateData(lsSQL, "DataSource")

            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch oException As Exception
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_DocumentAttachment", "UpdateVitualPath", oException.Message)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Changes only the CMSPath column of one row, in the same way as UpdateVitualPath.
    ''' </summary>
    Public Sub UpdateCMSPath(ByVal piAttachID As Integer, ByVal psCMSPath As String)
        Dim lbTrans As Boolean
        Dim lsSQL As String
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            lsSQL = "UPDATE NT_DocumentAttachment SET "
            lsSQL &= " CMSPath = " & clsFunctions.GetQuote(psCMSPath, False)
            lsSQL &= " WHERE AttachID = " & piAttachID
            clsDataAccessFunctions.UpdateData(lsSQL, "DataSource")

            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch oException As Exception
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_DocumentAttachment", "UpdateCMSPath", oException.Message)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Sets the ATTACHMENT text on every checklist row for the proposal and document, which can be
    ''' more than one row if several processes or departments share them. The parameters share the
    ''' names of the fields, so the WHERE clause uses the arguments.
    ''' </summary>
    Public Function UpdateNTDocumentChecklist(ByVal miProposaID As Integer, ByVal miDocumentId As Integer, ByVal psAttachment As String)
        Dim lbTrans As Boolean
        Dim loStringBuilder As New StringBuilder
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("DataSource")

            loStringBuilder.Append(" Update NT_Document_CheckList set ")
            loStringBuilder.Append(" ATTACHMENT = " & clsFunctions.GetQuote(psAttachment, False))

            loStringBuilder.Append("  Where ProposalID  =  " & miProposaID & " AND DocumentID = " & miDocumentId)
            clsDataAccessFunctions.UpdateData(loStringBuilder.ToString, "TCDataSource")

            clsDataAccessFunctions.CommitTrans(lbTrans, "DataSource")
        Catch oException As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_Document_CheckList", "UpdateNTDocumentChecklist", oException.Message)
            clsDataAccessFunctions.RollBackTrans(lbTrans, "DataSource")
        Finally
            loStringBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The WHERE clause uses the two arguments, which share names with fields, while the SET list
    ''' comes from the object's fields. ProposaID and VirtualPath are not written. If the proposal
    ''' does not match the attachment, no row changes.
    ''' </summary>
    Public Function UpdateDocAttachment(ByVal miProposaID As Integer, ByVal miAttachID As Integer)
        Dim lbTrans As Boolean
        Dim loStringBuilder As New StringBuilder

        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("DataSource")

            loStringBuilder.Append(" Update NT_DocumentAttachment set ")
            loStringBuilder.Append(" DocumentId  = " & miDocumentId & ", AttachmentPath  = " & clsFunctions.GetQuote(msAttachmentPath, False) & ", AttachmentSize  = " & clsFunctions.GetQuote(msAttachmentSize, False) & ", Extension  = " & clsFunctions.GetQuote(msExtension, False) & ", AttachedOn  = " & clsFunctions.GetQuote(mdAttachedOn, False) & ", AttachedFileName  = " & clsFunctions.GetQuote(msAttachedFileName, False) & ", Remark  = " & clsFunctions.GetQuote(msRemark, False) & ", Type  = " & Type & ", CMSPath  = " & clsFunctions.GetQuote(msCMSPath, False) & ", Status  = " & miStatus & ", Version  = " & miVersion & ", MessageID =	 " & miMessageID & ", DocChkID =	 " & miDocChkID)

            loStringBuilder.Append(
                " where ProposaID  =  " & miProposaID & " AND AttachID = " & miAttachID)

            clsDataAccessFunctions.UpdateData(loStringBuilder.ToString, "TCDataSource")

            clsDataAccessFunctions.CommitTrans(lbTrans, "DataSource")
        Catch oException As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_DocumentAttachment", "UpdateDocumentAttachment", oException.Message)
            clsDataAccessFunctions.RollBackTrans(lbTrans, "DataSource")
        Finally
            loStringBuilder = Nothing
        End Try
    End Function

#End Region

#Region "Delete OPERATIONS"

    ''' <summary>
    ''' Deletes a proposal's attachments, narrowed by a document id above 0, a type above -1 (so 0
    ''' is a real type filter) and a status other than -1. For example, DeleteByProposalID(8, 0, 2)
    ''' removes every Type 2 attachment of proposal 8, whatever its document.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miProposalId As Integer, Optional ByVal miDocumentId As Integer = 0, Optional ByVal miType As Integer = -1, Optional ByVal piStatus As Integer = -1)
        Dim lstrBuilder As String
        Dim lbTrans As Boolean
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lstrBuilder = " Delete From NT_DocumentAttachment where ProposaID = " & miProposalId
            If miDocumentId > 0 Then
                lstrBuilder &= " And  DocumentId = " & miDocumentId
            End If
            If miType > -1 Then
                lstrBuilder &= " And  Type = " & miType
            End If
            If piStatus <> -1 Then
                lstrBuilder = lstrBuilder & " And  Status = " & piStatus
            End If
            clsDataAccessFunctions.DeleteData(lstrBuilder.ToString, "TCDataSource")

            clsDataAccessFunctions.CommitTrans(lbTrans, "TCDataSource")
        Catch oException As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_DocumentAttachment", "DeleteByProposalID", oException.Message)
            clsDataAccessFunctions.RollBackTrans(lbTrans, "TCDataSource")
        Finally
            lstrBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the single row whose key is the argument; the argument shares its name with the
    ''' field, and the field is left unchanged.
    ''' </summary>
    Public Function DeleteByAttachID(ByVal miAttachID As Integer)
        Dim lstrBuilder As String
        Dim lbTrans As Boolean
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lstrBuilder = " Delete From NT_DocumentAttachment where AttachID = " & miAttachID
            clsDataAccessFunctions.DeleteData(lstrBuilder.ToString, "TCDataSource")

            clsDataAccessFunctions.CommitTrans(lbTrans, "TCDataSource")
        Catch oException As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_DocumentAttachment", "DeleteByAttachID", oException.Message)
            clsDataAccessFunctions.RollBackTrans(lbTrans, "TCDataSource")
        Finally
            lstrBuilder = Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Counts the proposal's attachment rows whose DocumentId is not null, optionally for one
    ''' document. The document id must parse as a Long, while blank or whitespace-only text skips
    ''' that filter. On an error the count is logged and 0 is returned, the Integer default.
    ''' </summary>
    Public Function GetAttachmentCount(ByVal piProposalId As Integer, Optional ByVal psDocumentId As String = "") As Integer
        Dim loDataSet As DataSet
        Dim loStringBuilder As New StringBuilder
        Try
            loStringBuilder.Append(" Select Count (DocumentId) as Attachment From NT_DocumentAttachment ").Append(" Where ProposaID = " & piProposalId)
            If Trim(psDocumentId) <> "" Then
                loStringBuilder.Append(" AND DocumentId = " & Long.Parse(psDocumentId))
            End If
            loDataSet = clsDataAccessFunctions.GetData(loStringBuilder.ToString(), , , "TCDataSource")
            ' The single COUNT row is read by its alias and converted implicitly to Integer.
            GetAttachmentCount = loDataSet.Tables(0).Rows(0)("Attachment")
        Catch oException As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_DocumentAttachment", "GetAttachmentCount", oException.Message)
        Finally
            If loDataSet IsNot Nothing Then loDataSet.Dispose()
            loDataSet = Nothing
            loStringBuilder = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Sets Status on all of a proposal's attachments, or only on one document's attachments when
    ''' piDocId is above 0.
    ''' </summary>
    Public Function UpdateDocAttach_Status(ByVal miProposaID As Integer, ByVal piStatus As Short, Optional ByVal piDocId As Integer = 0)
        Dim lbTrans As Boolean
        Dim loStringBuilder As New StringBuilder

        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            loStringBuilder.Append(" Update NT_DocumentAttachment set ").Append(" Status = " & piStatus & "  Where ProposaID  =  " & miProposaID)
            If piDocId > 0 Then
                loStringBuilder.Append(" AND DocumentID = " & piDocId)
            End If
            clsDataAccessFunctions.UpdateData(loStringBuilder.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbTrans, "DataSource")
        Catch oException As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "NT_Document_CheckList", "UpdateDocAttach_Status", oException.Message)
            clsDataAccessFunctions.RollBackTrans(lbTrans, "DataSource")
        Finally
            loStringBuilder = Nothing
        End Try
    End Function


#End Region

End Class
#End Region
