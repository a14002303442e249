Imports RALNETEC.DataAccess
''' <summary>
''' Keeps one document-process record in private fields exposed through matching properties, and
''' moves it to and from the Misc_DocumentProcess table with SQL text built by string concatenation
''' and run through clsDataAccessFunctions. Save inserts the fields as a new row and stores whatever
''' AddData returns as the record id. Update rewrites the row with that id, GetDetailById refills
''' the fields from a stored row through Ini_Process, and the two delete methods remove rows by id
''' or by process. The list methods join the rows to Mst_MiscDocument_Master, Record_Attachments or
''' Misc_DocumentHead and return DataSets without touching the instance's fields, and every method
''' except DeleteByProcessId logs its exceptions through clsFunctions.ErrorLog instead of raising
''' them.
''' </summary>
Public Class Misc_DocumentProcess
#Region " Class Member Declarations "
	''' <summary>
	''' Primary key of the row; Update and GetDetailById rely on it, and Save overwrites it with the
	''' value AddData returns.
	''' </summary>
	Private miRecordId As Int32
	Private miDocumentId, miProcessId, miType As Int32
	Private msProcess_Description As String
	''' <summary>
	''' Flags are held as Short and exposed as Int16, the same type, so they are concatenated into
	''' the SQL as plain integers.
	''' </summary>
	Private miAttachedFlag, miVarifiedFlag, miValidateFlag As Short
	Private msVarifiedRemarks, msValidateRemarks As String
	Private miDeptId As Int32
	''' <summary>
	''' A Date never assigned keeps the Visual Basic default value, and that default is what Save
	''' and Update then pass to GetQuote.
	''' </summary>
	Private mdtVerifiedDate, mdtValidateDate As Date
	''' <summary>
	''' Page range within the document; nothing here checks that PageNoFrom is not greater than
	''' PageNoTo.
	''' </summary>
	Private miPageNoFrom, miPageNoTo As Int32
	Private miPostId As Int32
    Private miIsFinal As Short
	Private msRemarks As String
	''' <summary>
	''' Links the row to a Misc_DocumentHead row; GetDocumentList joins on DP.ParentId = DH.Id.
	''' </summary>
	Private miParentId As Int32
    Private miIsComplied As Short
#End Region
	Public Sub New()
    End Sub
#Region " Class Property Declarations"
    Public Property Id() As Int32
        Get
            Return miRecordId
        End Get
        Set(ByVal Value As Int32)
            miRecordId = Value
        End Set
    End Property
    Public Property DocumentId() As Int32
        Get
            Return miDocumentId
        End Get
        Set(ByVal Value As Int32)
            miDocumentId = Value
        End Set
    End Property
    Public Property ProcessId() As Int32
        Get
            Return miProcessId
        End Get
        Set(ByVal value As Int32)
            miProcessId = value
        End Set
    End Property
    Public Property Type() As Int32
        Get
            Return miType
        End Get
        Set(ByVal value As Int32)
            miType = value
        End Set
    End Property
    Public Property Process_Description() As String
        Get
            Return msProcess_Description
        End Get
        Set(ByVal value As String)
            msProcess_Description = value
        End Set
    End Property
    Public Property AttachedFlag() As Int16
        Get
            Return miAttachedFlag
        End Get
        Set(ByVal value As Int16)
            miAttachedFlag = value
        End Set
    End Property
    Public Property VarifiedFlag() As Int16
        Get
            Return miVarifiedFlag
        End Get
        Set(ByVal value As Int16)
            miVarifiedFlag = value
        End Set
    End Property
    Public Property ValidateFlag() As Int16
        Get
            Return miValidateFlag
        End Get
        Set(ByVal value As Int16)
            miValidateFlag = value
        End Set
    End Property
    Public Property VarifiedRemarks() As String
        Get
            Return msVarifiedRemarks
        End Get
        Set(ByVal value As String)
            msVarifiedRemarks = value
        End Set
    End Property
    Public Property ValidateRemarks() As String
        Get
            Return msValidateRemarks
        End Get
        Set(ByVal value As String)
            msValidateRemarks = value
        End Set
    End Property
    Public Property DeptId() As Int32
        Get
            Return miDeptId
        End Get
        Set(ByVal value As Int32)
            miDeptId = value
        End Set
    End Property
    Public Property VerifiedDate() As Date
        Get
            Return mdtVerifiedDate
        End Get
        Set(ByVal value As Date)
            mdtVerifiedDate = value
        End Set
    End Property
    Public Property ValidateDate() As Date
        Get
            Return mdtValidateDate
        End Get
        Set(ByVal value As Date)
            mdtValidateDate = value
        End Set
    End Property
    Public Property PageNoFrom() As Int32
        Get
            Return miPageNoFrom
        End Get
        Set(ByVal value As Int32)
            miPageNoFrom = value
        End Set
    End Property
    Public Property PageNoTo() As Int32
        Get
            Return miPageNoTo
        End Get
        Set(ByVal value As Int32)
            miPageNoTo = value
        End Set
    End Property
    Public Property PostId() As Int32
        Get
            Return miPostId
        End Get
        Set(ByVal value As Int32)
            miPostId = value
        End Set
    End Property
    Public Property IsFinal() As Short
        Get
            Return miIsFinal
        End Get
        Set(ByVal value As Short)
            miIsFinal = value
        End Set
    End Property
    Public Property IsComplied() As Short
        Get
            Return miIsComplied
        End Get
        Set(ByVal value As Short)
            miIsComplied = value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal value As String)
            msRemarks = value
        End Set
    End Property
    Public Property ParentId() As Int32
        Get
            Return miParentId
        End Get
        Set(ByVal value As Int32)
            miParentId = value
        End Set
    End Property

#End Region
#Region " Save Function "
	''' <summary>
	''' Builds an INSERT whose value list must follow the 19-column list in the same order; numeric
	''' fields are appended directly and text and date fields go through GetQuote with False. Any
	''' exception is logged and not raised, and the function sets no return value.
	''' </summary>
	Public Function Save()
		Try
			Dim lsSql As String

			lsSql = "INSERT INTO Misc_DocumentProcess("
            lsSql = lsSql & "DocumentId, ProcessId, Type, Process_Description, AttachedFlag, VarifiedFlag, VarifiedRemarks, ValidateFlag, ValidateRemarks, DeptId, VerifiedDate, ValidateDate, PageNoFrom, PageNoTo, PostId, IsFinal,IsComplied, Remarks, ParentId "
            lsSql = lsSql & ")" & vbCrLf & "VALUES ("
            lsSql = lsSql & miDocumentId & "," & miProcessId & "," & miType & "," & clsFunctions.GetQuote(msProcess_Description, False) & "," & miAttachedFlag & ","
            lsSql = lsSql & miVarifiedFlag & "," & clsFunctions.GetQuote(msVarifiedRemarks, False) & "," & miValidateFlag & "," & clsFunctions.GetQuote(msValidateRemarks, False) & "," & miDeptId & ","
            lsSql = lsSql & clsFunctions.GetQuote(mdtVerifiedDate, False) & "," & clsFunctions.GetQuote(mdtValidateDate, False) & "," & miPageNoFrom & "," & miPageNoTo & "," & miPostId & "," & miIsFinal & "," & miIsComplied & "," & clsFunctions.GetQuote(msRemarks, False) & "," & miParentId & ")"

            ' The record id is replaced by AddData's return value, so later Update or DeleteByID
            ' calls on this instance target whatever row that value names.
            miRecordId = clsDataAccessFunctions.AddData(lsSql.ToString, "Misc_DocumentProcess", "TCDataSource", Nothing)
		Catch ex As Exception
			clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Misc_DocumentProcess", "Save", ex.Message)
		Finally
		End Try
	End Function
#End Region
	''' <summary>
	''' Rewrites every column of the row whose ID equals miRecordId, so Id must be set first, by
	''' Save, GetDetailById or the Id property. Returns True after commit, or False after rollback
	''' and logging.
	''' </summary>
	Public Function Update()
        Dim lbUpdateSuccess As Boolean
		Dim lsSql As String
		Try
			lbUpdateSuccess = clsDataAccessFunctions.BeginTrans("DataSource")
			lsSql = "UPDATE Misc_DocumentProcess SET "
			lsSql = lsSql & " DocumentId =" & miDocumentId & "," & vbCrLf & " ProcessId =" & miProcessId & "," & vbCrLf
			lsSql = lsSql & " Type = " & miType & "," & vbCrLf & " Process_Description = " & clsFunctions.GetQuote(msProcess_Description, False) & "," & vbCrLf
			lsSql = lsSql & " AttachedFlag = " & miAttachedFlag & "," & vbCrLf & " VarifiedFlag = " & miVarifiedFlag & "," & vbCrLf
            lsSql = lsSql & " VarifiedRemarks = " & clsFunctions.GetQuote(msVarifiedRemarks, False) & "," & vbCrLf & " ValidateRemarks = " & clsFunctions.GetQuote(msValidateRemarks, False) & "," & vbCrLf
            lsSql = lsSql & " ValidateFlag = " & miValidateFlag & "," & vbCrLf & " DeptId = " & miDeptId & "," & vbCrLf
            lsSql = lsSql & " PageNoFrom = " & miPageNoFrom & "," & vbCrLf & " PageNoTo = " & miPageNoTo & "," & vbCrLf
            lsSql = lsSql & " PostId = " & miPostId & "," & vbCrLf & " IsFinal = " & miIsFinal & "," & vbCrLf & " IsComplied = " & miIsComplied & "," & vbCrLf
            lsSql = lsSql & " Remarks = " & clsFunctions.GetQuote(msRemarks, False) & "," & vbCrLf & " VerifiedDate = " & clsFunctions.GetQuote(mdtVerifiedDate, False) & "," & vbCrLf
            ' Reads ValidateDate through its property rather than the field; the getter returns
            ' the same mdtValidateDate value.
            lsSql = lsSql & " ParentId = " & miParentId & "," & vbCrLf & " ValidateDate = " & clsFunctions.GetQuote(ValidateDate, False)

            ' With miRecordId still 0 the WHERE clause reads ID = 0 and matches only a row with
            ' that id, if one exists.
            lsSql = lsSql & " WHERE ID = " & miRecordId
			clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)
			lbUpdateSuccess = True
            clsDataAccessFunctions.CommitTrans(lbUpdateSuccess, "DataSource")
            Update = True
		Catch ex As Exception
            lbUpdateSuccess = True
            clsDataAccessFunctions.RollBackTrans(lbUpdateSuccess, "DataSource")
            Update = False
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "Misc_DocumentProcess", "Update", ex.Message)
		Finally
			lsSql = Nothing
		End Try
	End Function
#Region " GetDocumentProcessList "
    ''' <summary>
    ''' Lists process rows for one process joined to their master documents, narrowed by optional
    ''' filters. String filters are comma-separated lists dropped into IN (...) clauses and skipped
    ''' when blank or "-1"; integer filters are skipped when -1. When nothing matches and
    ''' mbAllMasterDocuments is True, it falls back to the master documents alone with zero-filled
    ''' process columns.
    ''' </summary>
    Public Function GetDocumentProcessList(ByVal piProcessId As Int32, Optional ByVal msCategoryId As String = "", Optional ByVal msType As String = "", Optional ByVal msDocumentType As String = "-1", Optional ByVal msStatus As String = "-1", Optional ByVal mbAllMasterDocuments As Boolean = True, Optional ByVal msDeptId As String = "-1", Optional ByVal msPostId As String = "-1", Optional ByVal msDocumentId As String = "", Optional ByVal miIsFinal As Int32 = -1, Optional ByVal piAttachedFlag As Int32 = -1, Optional ByVal piVarifiedFlag As Int32 = -1, Optional ByVal piIsComplied As Int32 = -1, Optional ByVal SortOrder As String = "  PROCESS_DESCRIPTION ", Optional ByVal Orderby As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending) As DataSet
        Dim lsSql As String
        Dim ds As DataSet
        Try
            ' Although the join is a left outer join, the ProcessId filter added next rejects
            ' master rows with no process row, since their ProcessId is NULL, so the first query
            ' returns only documents that already have a row for this process.
            lsSql = " Select DP.Id, DocumentId, ProcessId, Type, Process_Description, AttachedFlag, VarifiedFlag, VarifiedRemarks, ValidateFlag,  ValidateRemarks, DeptId, VerifiedDate, ValidateDate, DocumentName, DocDescription, CategoryId, DocumentType, SortId, Status,  PageNoFrom, PageNoTo, PostId, IsFinal,IsComplied, Remarks, ParentId     From Mst_MiscDocument_Master DM Left Outer Join Misc_DocumentProcess DP On DP.DocumentId=DM.Id Where 1 = 1 "
            lsSql = lsSql & " AND   ProcessId IN (" & piProcessId & ")"
            If Trim(msCategoryId) <> "" Then
                lsSql = lsSql & " AND CategoryId IN (" & msCategoryId & ")"
            End If
            If Trim(msDocumentId) <> "" Then
                lsSql = lsSql & " AND DocumentId IN (" & msDocumentId & ")"
            End If
            If Trim(msType) <> "" Then
                lsSql = lsSql & " AND Type IN (" & msType & ")"
            End If
            If Trim(msDocumentType) <> "-1" Then
                lsSql = lsSql & " AND DocumentType IN (" & msDocumentType & ")"
            End If
            If Trim(msStatus) <> "-1" Then
                lsSql = lsSql & " AND Status IN (" & msStatus & ")"
            End If
            If Trim(msDeptId) <> "-1" Then
                lsSql = lsSql & " AND DeptId IN (" & msDeptId & ")"
            End If
            If Trim(msPostId) <> "-1" Then
                lsSql = lsSql & " AND PostId IN (" & msPostId & ")"
            End If
            If Not miIsFinal = -1 Then
                lsSql = lsSql & " AND   IsFinal IN (" & miIsFinal & ")"
            End If
            If Not piAttachedFlag = -1 Then
                lsSql = lsSql & " AND   AttachedFlag =" & piAttachedFlag
            End If
            If Not piVarifiedFlag = -1 Then
                lsSql = lsSql & " AND VarifiedFlag =" & piVarifiedFlag
            End If
            If Not piIsComplied = -1 Then
                lsSql = lsSql & " AND IsComplied =" & piIsComplied
            End If
            ' SortOrder is raw SQL text placed after ORDER BY; the default sorts by
            ' PROCESS_DESCRIPTION.
            lsSql = lsSql & " order by " & SortOrder
            Select Case Orderby
                Case System.Windows.Forms.SortOrder.Ascending
                    lsSql = lsSql & " ASC "
                Case System.Windows.Forms.SortOrder.Descending
                    lsSql = lsSql & " DESC "
                ' SortOrder.None appends no direction, leaving the database's default ascending
                ' order.
                Case System.Windows.Forms.SortOrder.None
            End Select
            ds = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            ' With mbAllMasterDocuments False the result can be an empty table; the fallback below
            ' runs only when it is True and the first query found no rows.
            If mbAllMasterDocuments = False Then
                GetDocumentProcessList = ds
            Else
                If ds.Tables(0).Rows.Count > 0 Then
                    GetDocumentProcessList = ds
                Else
                    ' Fallback for a process with no rows yet, e.g. process 7 with nothing saved
                    ' returns every master document matching the category, type and status
                    ' filters, each with Id 0, ProcessId 0, zero flags, empty remarks and the
                    ' literal date '01/01/1900'. Dept, post, document id, final, attached,
                    ' verified and complied filters are not applied here.
                    lsSql = "Select 0 as Id, Id as DocumentId, 0 as ProcessId,DocumentType as Type, '' as Process_Description, 0 as AttachedFlag, 0 as VarifiedFlag, '' as VarifiedRemarks, 0 as ValidateFlag,'' as  ValidateRemarks, 0 as DeptId, 0 as PageNoFrom, 0 as PageNoTo, 0 as PostId, 0 as IsFinal,0 as IsComplied, '' as Remarks, 0 as ParentId, '01/01/1900' as VerifiedDate, '01/01/1900' as ValidateDate, DocumentName, DocDescription, CategoryId, DocumentType, SortId, Status  From Mst_MiscDocument_Master where 1 = 1 "
                    If Trim(msCategoryId) <> "" Then
                        lsSql = lsSql & " AND   CategoryId IN (" & msCategoryId & ")"
                    End If
                    If Trim(msDocumentType) <> "-1" Then
                        lsSql = lsSql & " AND   DocumentType IN (" & msDocumentType & ")"
                    End If
                    If Trim(msStatus) <> "-1" Then
                        lsSql = lsSql & " AND   Status IN (" & msStatus & ")"
                    End If
                    lsSql = lsSql & " order by " & SortOrder
                    Select Case Orderby
                        Case System.Windows.Forms.SortOrder.Ascending
                            lsSql = lsSql & " ASC "
                        Case System.Windows.Forms.SortOrder.Descending
                            lsSql = lsSql & " DESC "
                        Case System.Windows.Forms.SortOrder.None
                    End Select
                    ' Column names match the first query's, so callers can bind either result the
                    ' same way.
                    GetDocumentProcessList = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
                End If
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Misc_DocumentProcess", "GetDocumentProcessList", ex.Message)
        Finally
            lsSql = Nothing
            ' Clearing ds does not affect the DataSet already assigned to the return value.
            ds = Nothing
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Get Document Process list  for including all master documents and status
    ''' </summary>
    ''' <param name="piProcessId">Process Id</param>
    ''' <param name="mbAllMasterDocuments">All master status documents or only those documents which exist in Misc_DocumentProcess </param>
    ''' <returns>Dataset including  document process list</returns>
    Public Function GetMISCDocumentProcessList(ByVal piProcessId As Int32, Optional ByVal msCategoryId As String = "", Optional ByVal msType As String = "", Optional ByVal msDocumentType As String = "-1", Optional ByVal msStatus As String = "-1", Optional ByVal mbAllMasterDocuments As Boolean = True, Optional ByVal msDeptId As String = "-1", Optional ByVal msPostId As String = "-1", Optional ByVal msDocumentId As String = "", Optional ByVal miIsFinal As Int32 = -1) As DataSet
        Dim lsSql As String
        Dim ds As DataSet
        Try
            ' The ProcessId test sits in the ON clause, not in WHERE, so master documents without
            ' a row for this process stay in the result with defaulted columns instead of being
            ' removed.
            lsSql = "Select Isnull(DP.Id,0) as Id, DM.Id as DocumentId, Isnull(ProcessId,0) as ProcessId, DocumentType as Type, Isnull(Process_Description,'') as Process_Description,Isnull(AttachedFlag,0) as AttachedFlag, Isnull(VarifiedFlag,0) as VarifiedFlag, Isnull(VarifiedRemarks,'') as VarifiedRemarks,   Isnull(ValidateFlag,0) as ValidateFlag, Isnull(ValidateRemarks,'') as ValidateRemarks, Isnull(DeptId,0) as DeptId ,Isnull(VerifiedDate,'01/01/1900') as VerifiedDate, Isnull(ValidateDate,'01/01/1900') as ValidateDate, DocumentName, DocDescription,CategoryId, DocumentType, SortId, Status, Isnull(PageNoFrom,'') as PageNoFrom , Isnull(PageNoTo,'') as PageNoTo, Isnull(PostId,0) as PostId, Isnull(ParentId,0) as ParentId , Isnull(IsFinal,0) as IsFinal, IsNull(IsComplied,0) as IsComplied, Isnull(Remarks,'') as Remarks From Mst_MiscDocument_Master DM Left Outer Join Misc_DocumentProcess DP On DP.DocumentId=DM.Id And ProcessId= " & piProcessId
            ' lsWhere collects filters on master-document columns, which go after WHERE and remove
            ' master rows; filters on process columns are appended straight to lsSql and so extend
            ' the ON clause.
            Dim lsWhere As String = ""
            If Trim(msCategoryId) <> "" Then
                lsWhere = lsWhere & " AND   CategoryId IN (" & msCategoryId & ")"
            End If
            If Trim(msDocumentId) <> "" Then
                ' Because this and the Type, DeptId, PostId and IsFinal filters land in the join
                ' condition, a non-matching process row is not joined and its document still
                ' appears with default values; e.g. msDeptId "4" shows a document processed by
                ' department 5 as if it had no process row.
                lsSql = lsSql & " AND   DocumentId IN (" & msDocumentId & ")"
            End If
            If Trim(msType) <> "" Then
                lsSql = lsSql & " AND Type IN (" & msType & ")"
            End If
            If Trim(msDocumentType) <> "-1" Then
                lsWhere = lsWhere & " AND   DocumentType IN (" & msDocumentType & ")"
            End If
            If Trim(msStatus) <> "-1" Then
                lsWhere = lsWhere & " AND   Status IN (" & msStatus & ")"
            End If
            If Trim(msDeptId) <> "-1" Then
                lsSql = lsSql & " AND   DeptId IN (" & msDeptId & ")"
            End If
            If Trim(msPostId) <> "-1" Then
                lsSql = lsSql & " AND   PostId IN (" & msPostId & ")"
            End If
            If Not miIsFinal = -1 Then
                lsSql = lsSql & " AND   IsFinal IN (" & miIsFinal & ")"
            End If
            ' Must be appended after every ON-clause filter, since any condition added after WHERE
            ' would move from the join into the filter.
            lsSql = lsSql & " WHERE 1 = 1 " & lsWhere

            ds = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            GetMISCDocumentProcessList = ds

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Misc_DocumentProcess", "GetMISCDocumentProcessList", ex.Message)
        Finally
            lsSql = Nothing
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the row with the given ID into this instance through Ini_Process; if no row matches,
    ''' the fields keep their previous values and nothing signals the miss.
    ''' </summary>
    Public Function GetDetailById(ByVal piID As Int64)
        Dim lsSql As String
        Dim ldtTab As DataTable
        Try
            lsSql = "Select Id, DocumentId, ProcessId, Type, Process_Description, AttachedFlag, VarifiedFlag, VarifiedRemarks, ValidateFlag, ValidateRemarks, DeptId, VerifiedDate, ValidateDate, PageNoFrom, PageNoTo, PostId, IsFinal,IsComplied, Remarks, ParentId From Misc_DocumentProcess Where 1 = 1  "
            lsSql = lsSql & " AND   ID = " & piID

            ' Tables(0) is read immediately, so a failed GetData that returns nothing raises here
            ' and is only logged.
            ldtTab = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0)

            If ldtTab.Rows.Count > 0 Then
                Ini_Process(ldtTab.Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Misc_DocumentProcess", "GetDetailById", ex.Message)
        Finally
            lsSql = Nothing
            ldtTab = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies each column of a row into the matching property. The row must contain every listed
    ''' column name, since Item throws for a missing one, and the values must convert to the
    ''' property types; a DBNull in any of them raises a cast error.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = pyDataRow.Item("ID")
        DocumentId = pyDataRow.Item("DocumentId")
        ProcessId = pyDataRow.Item("ProcessId")
        Type = pyDataRow.Item("Type")
        Process_Description = pyDataRow.Item("Process_Description")
        AttachedFlag = pyDataRow.Item("AttachedFlag")
        VarifiedFlag = pyDataRow.Item("VarifiedFlag")
        VarifiedRemarks = pyDataRow.Item("VarifiedRemarks")
        ValidateFlag = pyDataRow.Item("ValidateFlag")
        ValidateRemarks = pyDataRow.Item("ValidateRemarks")
        DeptId = pyDataRow.Item("DeptId")
        VerifiedDate = pyDataRow.Item("VerifiedDate")
        ValidateDate = pyDataRow.Item("ValidateDate")
        PageNoFrom = pyDataRow.Item("PageNoFrom")
        PageNoTo = pyDataRow.Item("PageNoTo")
        PostId = pyDataRow.Item("PostId")
        IsFinal = pyDataRow.Item("IsFinal")
        IsComplied = pyDataRow.Item("IsComplied")
        Remarks = pyDataRow.Item("Remarks")
        ParentId = pyDataRow.Item("ParentId")
    End Sub
    ''' <summary>
    ''' Deletes one row by ID inside a transaction on TCDataSource; returns True after commit, or
    ''' logs, rolls back and returns False.
    ''' </summary>
    Public Function DeleteByID(ByVal miID As Integer)
        Dim lsSql As String
        Dim lbUpdateSuccess As Boolean
        Try
            lbUpdateSuccess = clsDataAccessFunctions.BeginTrans("TCDataSource")

            lsSql = " Delete From Misc_DocumentProcess where ID = " & miID
            clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource", Nothing)

            ' Commit receives the value returned by BeginTrans, the same value the rollback in the
            ' handler uses.
            clsDataAccessFunctions.CommitTrans(lbUpdateSuccess, "TCDataSource")
            DeleteByID = True
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Misc_DocumentProcess", "Delete", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lbUpdateSuccess, "TCDataSource")
            DeleteByID = False
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes every row belonging to the process and returns DeleteData's result. There is no
    ''' Catch, so unlike the other methods, exceptions reach the caller, and the return stays False
    ''' only if DeleteData itself returns False.
    ''' </summary>
    Public Function DeleteByProcessId(ByVal liProcessId As Int32) As Boolean
        DeleteByProcessId = False
        Try
            Dim lsSql As String

            lsSql = " DELETE FROM Misc_DocumentProcess  WHERE ProcessId = " & liProcessId
            DeleteByProcessId = clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource", Nothing)

        Finally
        End Try
    End Function
    ''' <summary>
    ''' Counts mandatory master documents (DocumentType = 1) that have no row for the given process.
    ''' </summary>
    Public Function GetMendatoryDocCount(ByVal piProcessType As Int64) As Integer
        Dim lsSql As String
        Dim ldtTab As DataTable
        Try
            ' The WHERE DP.ID IS NULL keeps only unmatched master rows, where ISNULL turns each
            ' NULL id into 1, so the SUM is a row count; e.g. three type-1 documents with one
            ' already processed gives SUM(1 + 1) = 2.
            lsSql = "SELECT SUM(ISNULL(DP.ID,1)) as total FROM Mst_MiscDocument_Master MM Left Outer JOIN Misc_DocumentProcess DP ON MM.ID = DP.DocumentId  and dp.ProcessId=" & piProcessType & " WHERE MM.DocumentType=1  and DP.ID is NULL "

            Dim liCount As Integer
            ldtTab = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' An aggregate without GROUP BY always yields exactly one row, so this check always
            ' passes; when every mandatory document is processed, that row's total is NULL rather
            ' than 0.
            If ldtTab.Rows.Count > 0 Then
                liCount = ldtTab.Rows(0).Item("total")
            End If
            Return liCount
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Misc_DocumentProcess", "GetMendatoryDocCount", ex.Message)
        Finally
            lsSql = Nothing
            ldtTab = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same filtering and fallback pattern as GetDocumentProcessList, with each process row also
    ''' joined to its attachments. iPersonId above 0 limits attachments to RA.ProposalId, and the
    ''' default sort is DP.DocumentId.
    ''' </summary>
    Public Function GetDocumentListWithAttachment(ByVal piProcessId As Int32, Optional ByVal msCategoryId As String = "", Optional ByVal msType As String = "", Optional ByVal msDocumentType As String = "-1", Optional ByVal msStatus As String = "-1", Optional ByVal mbAllMasterDocuments As Boolean = True, Optional ByVal msDeptId As String = "-1", Optional ByVal msPostId As String = "-1", Optional ByVal msDocumentId As String = "", Optional ByVal miIsFinal As Int32 = -1, Optional ByVal piAttachedFlag As Int32 = -1, Optional ByVal iPersonId As Int32 = 0, Optional ByVal SortOrder As String = " DP.DocumentId ", Optional ByVal Orderby As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending) As DataSet
        Dim lsSql As String
        Dim ds As DataSet
        Try
            ' Record_Attachments joins on ReferenceId = DP.DocumentId, so a document with several
            ' attachment rows appears once per attachment, and one with none keeps NULL attachment
            ' columns.
            lsSql = "Select DP.Id, DocumentId, ProcessId, Type, Process_Description, AttachedFlag, VarifiedFlag, VarifiedRemarks, ValidateFlag, ValidateRemarks, DeptId, VerifiedDate, ValidateDate, DocumentName, DocDescription, CategoryId, DocumentType, SortId, Status, PageNoFrom, RA.Remarks as AttachmentRemarks, PageNoTo, PostId, DP.IsFinal,DP.IsComplied, DP.Remarks, ParentId, RA.Attachment, RA.AttachedFileName  From Mst_MiscDocument_Master DM Left Outer Join Misc_DocumentProcess DP On DP.DocumentId=DM.Id  Left outer Join Record_Attachments RA on RA.ReferenceId = DP.DocumentId Where 1 = 1 "
            lsSql = lsSql & " AND   ProcessId IN (" & piProcessId & ")"
            If iPersonId > 0 Then
                ' Filtering on RA.ProposalId in WHERE also drops process rows that have no
                ' attachment, since their RA columns are NULL.
                lsSql = lsSql & " AND RA.ProposalId In (" & iPersonId & ")"
            End If
            If Trim(msCategoryId) <> "" Then
                lsSql = lsSql & " AND   CategoryId IN (" & msCategoryId & ")"
            End If
            If Trim(msDocumentId) <> "" Then
                lsSql = lsSql & " AND   DocumentId IN (" & msDocumentId & ")"
            End If
            If Trim(msType) <> "" Then
                lsSql = lsSql & " AND Type IN (" & msType & ")"
            End If
            If Trim(msDocumentType) <> "-1" Then
                lsSql = lsSql & " AND   DocumentType IN (" & msDocumentType & ")"
            End If
            If Trim(msStatus) <> "-1" Then
                lsSql = lsSql & " AND   Status IN (" & msStatus & ")"
            End If
            If Trim(msDeptId) <> "-1" Then
                lsSql = lsSql & " AND   DeptId IN (" & msDeptId & ")"
            End If
            If Trim(msPostId) <> "-1" Then
                lsSql = lsSql & " AND   PostId IN (" & msPostId & ")"
            End If
            If Not miIsFinal = -1 Then
                lsSql = lsSql & " AND   IsFinal IN (" & miIsFinal & ")"
            End If
            If Not piAttachedFlag = -1 Then
                lsSql = lsSql & " AND   AttachedFlag =" & piAttachedFlag
            End If

            lsSql = lsSql & " order by " & SortOrder
            Select Case Orderby
                Case System.Windows.Forms.SortOrder.Ascending
                    lsSql = lsSql & " ASC "
                Case System.Windows.Forms.SortOrder.Descending
                    lsSql = lsSql & " DESC "
                Case System.Windows.Forms.SortOrder.None
            End Select

            ds = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            If mbAllMasterDocuments = False Then
                GetDocumentListWithAttachment = ds
            Else
                If ds.Tables(0).Rows.Count > 0 Then
                    GetDocumentListWithAttachment = ds
                Else
                    ' This fallback returns no attachment columns and adds no ORDER BY, so its row
                    ' order is left to the database.
                    lsSql = "Select 0 as Id, Id as DocumentId, 0 as ProcessId,DocumentType as Type, '' as Process_Description, 0 as AttachedFlag, 0 as VarifiedFlag, '' as VarifiedRemarks, 0 as ValidateFlag,'' as  ValidateRemarks, 0 as DeptId, 0 as PageNoFrom, 0 as PageNoTo, 0 as PostId, 0 as IsFinal,0 as IsComplied,'' as Remarks, 0 as ParentId, '01/01/1900' as VerifiedDate, '01/01/1900' as ValidateDate, DocumentName, DocDescription, CategoryId, DocumentType, SortId, Status  From Mst_MiscDocument_Master where 1 = 1 "
                    If Trim(msCategoryId) <> "" Then
                        lsSql = lsSql & " AND   CategoryId IN (" & msCategoryId & ")"
                    End If
                    If Trim(msDocumentType) <> "-1" Then
                        lsSql = lsSql & " AND   DocumentType IN (" & msDocumentType & ")"
                    End If
                    If Trim(msStatus) <> "-1" Then
                        lsSql = lsSql & " AND   Status IN (" & msStatus & ")"
                    End If
                    GetDocumentListWithAttachment = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
                End If
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Misc_DocumentProcess", "GetDocumentListWithAttachment", ex.Message)
        Finally
            lsSql = Nothing
            ds = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the process rows of one proposal's document heads: finalised rows (IsFinal = 1)
    ''' under heads with Status 1 or 2, plus all rows under heads with Status 0 that iAttachBy
    ''' attached. UNION removes rows repeated across both halves, and the ORDER BY applies to the
    ''' combined result.
    ''' </summary>
    Public Function GetDocumentList(ByVal piProposalId As Int32, Optional ByVal piProcessId As Int32 = 0, Optional ByVal msStatus As String = "-1", Optional ByVal miIsFinal As Int32 = -1, Optional ByVal iAttachBy As Int32 = 0, Optional ByVal SortOrder As String = " DP.DocumentId ", Optional ByVal Orderby As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending) As DataSet
        Dim lsSql As String
        Dim ds As DataSet
        Try
            ' The select lists DP.ParentId twice; both halves repeat the same column list so the
            ' UNION lines up column by column.
            lsSql = "Select DP.Id, DP.DocumentId, DP.ParentId, DP.Type, DP.Process_Description, DP.AttachedFlag, DP.VarifiedFlag, DP.VarifiedRemarks, DP.ValidateDate, DP.ValidateFlag, DP.ValidateRemarks, DP.DeptId, DP.VerifiedDate, DP.PageNoFrom, DP.PageNoTo, DP.PostId, DP.IsFinal, DP.Remarks, DP.ParentId, DH.ProposalId, DH.MsgId, DH.VerNum, DH.EnteredBy from Misc_DocumentProcess DP Inner Join Misc_DocumentHead DH On DP.ParentId=DH.Id Where DP.IsFinal=1 And DH.Status IN (1,2) And DH.ProposalId=" & piProposalId & " UNION "
            lsSql = lsSql & "Select DP.Id, DP.DocumentId, DP.ParentId, DP.Type, DP.Process_Description, DP.AttachedFlag, DP.VarifiedFlag, DP.VarifiedRemarks, DP.ValidateDate, DP.ValidateFlag, DP.ValidateRemarks, DP.DeptId, DP.VerifiedDate, DP.PageNoFrom, DP.PageNoTo, DP.PostId, DP.IsFinal, DP.Remarks, DP.ParentId, DH.ProposalId, DH.MsgId, DH.VerNum, DH.EnteredBy from Misc_DocumentProcess DP Inner Join Misc_DocumentHead DH On DP.ParentId=DH.Id Where DH.Status=0 And DH.ProposalId=" & piProposalId & " And DH.AttachBy= " & iAttachBy

            lsSql = lsSql & " order by " & SortOrder
            Select Case Orderby
                Case System.Windows.Forms.SortOrder.Ascending
                    lsSql = lsSql & " ASC "
                Case System.Windows.Forms.SortOrder.Descending
                    lsSql = lsSql & " DESC "
                Case System.Windows.Forms.SortOrder.None
            End Select

            ds = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            GetDocumentList = ds

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Misc_DocumentProcess", "GetDocumentList", ex.Message)
        Finally
            lsSql = Nothing
            ds = Nothing
        End Try
    End Function
End Class
