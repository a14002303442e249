' Maintains document definitions stored across two tables, a master row in NT_Document_Master and
' a companion row in NT_Document_Process keyed by the same DocumentID, and reads cumulative
' proposal area figures. DocumentMaster works as a record: callers set its properties, then call
' AddDocumentMaster, UpdateDocument or DeleteDocument, which build SQL text from those properties.
' GetDocumentByID goes the other way, loading a joined row back into the same properties through
' Ini_Document. Every method catches its own exceptions, rolls back any open transaction and logs
' the message through clsFunctions.ErrorLog, so callers receive no exception.
' CummulativeState_GARRATEC only returns query results as DataSets.
Imports RALNETEC.DataAccess

Public Class DocumentMaster
    ''' <summary>
    ''' Key shared by both tables. AddDocumentMaster sets it to the newly computed ID, and
    ''' UpdateDocument and DeleteDocument use it as their WHERE key, so it must be set before either
    ''' of them is called.
    ''' </summary>
    Private mlDocumentID As Integer
    Private msDocumentName As String
    Private mlDocumentGroupID As Integer
    Private mlSortID As Integer
    Private msDocDescription As String
    Private mlStatus As Integer
    ''' <summary>
    ''' This field, DeptID and DocumentType are written to NT_Document_Process. All other fields go
    ''' to NT_Document_Master.
    ''' </summary>
    Private mlDocumentProcessID As Integer
    Private mlDocumentType As enDocumentType
    Private mlDeptID As Integer
    Private mlTypeOfForm As Integer
    Private miIsFomAttached As Integer
    Private msFormPath As String
    Private msOtherLang_Name As String
    Private miIsDocDetailsReq As Short
    Private msDeptCode As String
    '---------End of Class Member Declarations---------
    Public Enum enDocumentType
        None = 0
        MandatoryDocuments = 1
        OptionalDocuments = 2
        ConditionalMandatory = 3
    End Enum

    Public Sub New()
    End Sub

    Public Property DocumentID() As Integer
        Get
            Return mlDocumentID
        End Get
        Set(ByVal Value As Integer)
            mlDocumentID = Value
        End Set
    End Property

    Public Property DocumentGroupID() As Integer
        Get
            Return mlDocumentGroupID
        End Get
        Set(ByVal Value As Integer)
            mlDocumentGroupID = Value
        End Set
    End Property

    Public Property SortID() As Integer
        Get
            Return mlSortID
        End Get
        Set(ByVal Value As Integer)
            mlSortID = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Return mlStatus
        End Get
        Set(ByVal Value As Integer)
            mlStatus = Value
        End Set
    End Property

    Public Property DocumentProcessID() As Integer
        Get
            Return mlDocumentProcessID
        End Get
        Set(ByVal Value As Integer)
            mlDocumentProcessID = Value
        End Set
    End Property

    Public Property DocumentType() As enDocumentType
        Get
            Return mlDocumentType
        End Get
        Set(ByVal Value As enDocumentType)
            mlDocumentType = Value
        End Set
    End Property

    Public Property DeptID() As Integer
        Get
            Return mlDeptID
        End Get
        Set(ByVal Value As Integer)
            mlDeptID = Value
        End Set
    End Property

    Public Property DocumentName() As String
        Get
            Return msDocumentName
        End Get
        Set(ByVal Value As String)
            msDocumentName = Value
        End Set
    End Property

    Public Property DocDescription() As String
        Get
            Return msDocDescription
        End Get
        Set(ByVal Value As String)
            msDocDescription = Value
        End Set
    End Property

    Public Property TypeOfForm() As Integer
        Get
            Return mlTypeOfForm
        End Get
        Set(ByVal Value As Integer)
            mlTypeOfForm = Value
        End Set
    End Property

    Public Property IsFomAttached() As Integer
        Get
            Return miIsFomAttached
        End Get
        Set(ByVal Value As Integer)
            miIsFomAttached = Value
        End Set
    End Property

    Public Property FormPath() As String
        Get
            Return msFormPath
        End Get
        Set(ByVal Value As String)
            msFormPath = Value
        End Set
    End Property

    Public Property OtherLang_Name() As String
        Get
            Return msOtherLang_Name
        End Get
        Set(ByVal value As String)
            msOtherLang_Name = value
        End Set
    End Property
    Public Property IsDocDetailsReq() As Short
        Get
            Return miIsDocDetailsReq
        End Get
        Set(ByVal Value As Short)
            miIsDocDetailsReq = Value
        End Set
    End Property

    Public Property DeptCode() As String
        Get
            Return msDeptCode
        End Get
        Set(ByVal Value As String)
            msDeptCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Inserts the master row and then its process row under one transaction opened on
    ''' "DataSource", committing only after both inserts succeed. On any exception it rolls back and
    ''' logs, so callers get no result either way.
    ''' </summary>
    Public Function AddDocumentMaster()
        Dim lblnStatus As Boolean
        Dim lsSql As System.Text.StringBuilder
        lsSql = New System.Text.StringBuilder
        Try
            lblnStatus = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")
            Dim lsDocumentSQL As String
            Dim llDocID As Integer

            ' ISNULL turns an empty table's MAX into 0, so the first document receives ID 1. If
            ' the current maximum is 41, the new row gets 42.
            lsDocumentSQL = "Select Isnull(Max(DocumentId),0) as DocumentId From NT_Document_Master "
            llDocID = CInt(DataAccess.clsDataAccessFunctions.GetData(lsDocumentSQL, "", Nothing, "DataSource", Nothing).Tables(0).Rows(0)("DocumentId"))
            llDocID = llDocID + 1

            lsSql.Append(" Insert Into NT_Document_Master ")
            lsSql.Append(" ( DocumentId,  DOCUMENTGROUPID, SORTID, ")
            lsSql.Append("STATUS, DOCUMENTNAME, DOCDESCRIPTION,TypeOfForm,IsFomAttached,FormPath, OtherLang_Name,IsDocDetailsReq,DeptCode ")
            lsSql.Append(" ) ")
            lsSql.Append(" Values (")
            lsSql.Append(llDocID)
            lsSql.Append(",")
            lsSql.Append(DocumentGroupID)
            lsSql.Append(",")
            lsSql.Append(SortID)
            lsSql.Append(",")
            lsSql.Append(Status)
            lsSql.Append(",")
            lsSql.Append(clsFunctions.GetQuote(DocumentName, False))
            lsSql.Append(",")
            lsSql.Append(clsFunctions.GetQuote(DocDescription, False))
            lsSql.Append(",")
            lsSql.Append(TypeOfForm)
            lsSql.Append(",")
            lsSql.Append(IsFomAttached)
            lsSql.Append(",")
            lsSql.Append(clsFunctions.GetQuote(FormPath, False))
            ' OtherLang_Name is written as an N'...' Unicode literal, with each apostrophe
            ' doubled. A Nothing value concatenates to an empty literal N''.
            lsSql.Append(", N'" & Replace(OtherLang_Name, "'", "''") & "'")
            ' IsDocDetailsReq goes in as a bare number. The empty-string pieces add nothing to the
            ' text.
            lsSql.Append(", " & "" & IsDocDetailsReq & "" & "")
            ' DeptCode is quoted by doubling apostrophes, so A'B becomes 'A''B'.
            lsSql.Append(", " & "" & "'" & Replace(DeptCode, "'", "''") & "'" & "")
            lsSql.Append(" ")
            lsSql.Append(")")

            ' The value AddData returns is immediately replaced on the next line, so DocumentID
            ' ends up holding the computed llDocID used for the process row.
            DocumentID = DataAccess.clsDataAccessFunctions.AddData(lsSql.ToString, "NT_Document_Master", "TCDataSource", Nothing)
            DocumentID = llDocID

            lsSql = New System.Text.StringBuilder
            lsSql.Append(" Insert Into NT_Document_Process ")
            lsSql.Append(" ( DOCUMENTID, DOCUMENTPROCESSID, DEPTID, ")
            lsSql.Append("DOCUMENTTYPE ")
            lsSql.Append(" ) ")
            lsSql.Append(" Values (")
            lsSql.Append(DocumentID)
            lsSql.Append(",")
            lsSql.Append(DocumentProcessID)
            lsSql.Append(",")
            lsSql.Append(DeptID)
            lsSql.Append(",")
            ' The enum is appended as its underlying number, for example 3 for
            ' ConditionalMandatory.
            lsSql.Append(DocumentType)
            lsSql.Append(" ")
            lsSql.Append(")")

            Call DataAccess.clsDataAccessFunctions.AddData(lsSql.ToString, "NT_Document_Process", "TCDataSource", Nothing)

            lblnStatus = True
            Call DataAccess.clsDataAccessFunctions.CommitTrans(lblnStatus, "DataSource")
            ''End of Transaction Block-------
        Catch objError As Exception
            lblnStatus = True
            Call DataAccess.clsDataAccessFunctions.RollBackTrans(lblnStatus, "DataSource")
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "DocumentMaster", "AddDocumentMaster", objError.Message)
        End Try
    End Function


    ''' <summary>
    ''' Both deletes are sent as one semicolon-separated batch through DeleteData: the master row
    ''' first, then the process row with the same DocumentID.
    ''' </summary>
    Public Function DeleteDocument()
        Dim lblnStatus As Boolean
        Dim lsSql As String

        Try
            lblnStatus = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")
            lsSql = "Delete From NT_Document_Master Where DocumentID=" & DocumentID & ";"
            lsSql &= "Delete From NT_Document_Process Where DocumentID=" & DocumentID & ";"

            DataAccess.clsDataAccessFunctions.DeleteData(lsSql, "TCDataSource", Nothing)

            lblnStatus = True
            Call DataAccess.clsDataAccessFunctions.CommitTrans(lblnStatus, "DataSource")
            'End of Transaction Block--------
        Catch objError As Exception
            lblnStatus = True
            Call DataAccess.clsDataAccessFunctions.RollBackTrans(lblnStatus, "DataSource")
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "DocumentMaster", "AddDeleteDocument", objError.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every editable column of the master row, then the process row, both matched on
    ''' DocumentID. Load the record first (for example through GetDocumentByID) or set every
    ''' property, because any unset property overwrites its column with its default value.
    ''' </summary>
    Public Function UpdateDocument()
        Try
            Dim lblnStatus As Boolean
            Dim lsSql As String

            Try
                lblnStatus = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")
                lsSql = "UPDATE NT_Document_Master SET "

                ' The vbCrLf breaks only format the SQL text. Each assignment still ends with a
                ' comma except the last one, FormPath.
                lsSql &= " DOCUMENTGROUPID = " & DocumentGroupID & "," & vbCrLf & _
                                         " DOCUMENTNAME = " & clsFunctions.GetQuote(DocumentName, False) & "," & vbCrLf & _
                                         " DOCDESCRIPTION = " & clsFunctions.GetQuote(DocDescription, False) & "," & vbCrLf & _
                                         " SORTID = " & SortID & "," & vbCrLf & _
                                         " STATUS = " & Status & "," & vbCrLf & _
                                         " TypeOfForm = " & TypeOfForm & "," & vbCrLf & _
                                         " IsFomAttached = " & IsFomAttached & "," & vbCrLf & _
                                         " OtherLang_Name = N'" & Replace(OtherLang_Name, "'", "''") & "'," & vbCrLf & _
                                         " IsDocDetailsReq = " & IsDocDetailsReq & "," & vbCrLf & _
                                         " DeptCode = '" & Replace(DeptCode, "'", "''") & "'," & vbCrLf & _
                                         " FormPath = " & clsFunctions.GetQuote(FormPath, False)
                lsSql &= " WHERE DOCUMENTID = " & DocumentID
                Call DataAccess.clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)

                lsSql = "UPDATE NT_Document_Process SET "
                lsSql &= " DOCUMENTPROCESSID = " & DocumentProcessID & "," & vbCrLf & _
                                          " DEPTID = " & DeptID & "," & vbCrLf & _
                                          " DOCUMENTTYPE = " & DocumentType
                lsSql &= " WHERE DOCUMENTID = " & DocumentID
                Call DataAccess.clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)


                lblnStatus = True
                Call DataAccess.clsDataAccessFunctions.CommitTrans(lblnStatus, "DataSource")
            Catch objError As Exception
                lblnStatus = True
                Call DataAccess.clsDataAccessFunctions.RollBackTrans(lblnStatus, "DataSource")
                Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "DocumentMaster", "UpdateDocument", objError.Message)
            End Try

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Builds the WHERE clause only from the filters that are given. lsJoin starts as " Where " and
    ''' switches to " And " once a condition has been added. For example,
    ''' DocumentType=MandatoryDocuments, DeptID=0 and DocumentProcessID=5 yield " Where
    ''' DP.DOCUMENTTYPE = 1 And DP.DOCUMENTPROCESSID = 5".
    ''' </summary>
    Public Function GetAllDocument(Optional ByVal DocumentType As enDocumentType = enDocumentType.None, Optional ByVal DeptID As Integer = 0, Optional ByVal DocumentProcessID As Integer = 0) As DataSet
        Dim lsSQL As String
        Dim lsJoin As String = " Where "
        Try

            lsSQL = " SELECT DM.DOCUMENTID, DM.DOCUMENTGROUPID, DM.DOCUMENTNAME, DM.DOCDESCRIPTION, " & _
                    " DM.STATUS, DM.SORTID,DM.TypeOfForm,DM.IsFomAttached,DM.FormPath,DM.IsDocDetailsReq,DM.DeptCode, " & vbCrLf & _
                    " DP.DOCUMENTPROCESSID, DP.DEPTID,  DP.DOCUMENTTYPE, DM.OtherLang_Name,DP.OrgID From NT_Document_Master DM  " & vbCrLf & _
                    " Inner Join NT_Document_Process DP On DP.DOCUMENTID=DM.DOCUMENTID "
            If DocumentType <> enDocumentType.None Then

                lsSQL &= lsJoin & "DP.DOCUMENTTYPE = " & DocumentType
                lsJoin = " And "
            End If
            If DeptID > 0 Then
                lsSQL &= lsJoin & "DP.DEPTID = " & DeptID
                lsJoin = " And "
            End If
            ' This is the last filter, so lsJoin does not need to change after it.
            If DocumentProcessID > 0 Then
                lsSQL &= lsJoin & "DP.DOCUMENTPROCESSID = " & DocumentProcessID
            End If

            lsSQL &= " Order By DM.DOCUMENTID ASC "

            ' On an exception the error is logged and the function falls through to return
            ' Nothing. The Finally block runs after the Return value is already computed, so
            ' clearing lsSQL does not affect the result.
            Return DataAccess.clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ProposalActions", "GetStages", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the matching document into this instance's properties through Ini_Document. When no
    ''' row matches, the properties keep whatever values they had before.
    ''' </summary>
    Public Function GetDocumentByID(ByVal iDocumentID As Integer) As DataSet
        Dim lsSQL As String
        Dim oDs As New DataSet
        Try

            lsSQL = " SELECT DM.DOCUMENTID, DM.DOCUMENTGROUPID, DM.DOCUMENTNAME, DM.DOCDESCRIPTION, " & _
                    " DM.STATUS, DM.SORTID,DM.TypeOfForm,DM.IsFomAttached,DM.FormPath, " & vbCrLf & _
                    " DP.DOCUMENTPROCESSID, DP.DEPTID,  DP.DOCUMENTTYPE, DM.OtherLang_Name,DP.OrgID,DM.IsDocDetailsReq,DM.DeptCode From NT_Document_Master DM  " & vbCrLf & _
                    " Inner Join NT_Document_Process DP On DP.DOCUMENTID=DM.DOCUMENTID " & vbCrLf & _
                    " Where DM.DOCUMENTID=" & iDocumentID
            lsSQL &= vbCrLf & " Order By DM.DOCUMENTID ASC"

            oDs = DataAccess.clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            ' Only the first row is used. The filter on the primary document ID normally gives at
            ' most one row per process row joined to it.
            If oDs.Tables(0).Rows.Count > 0 Then
                Call Ini_Document(oDs.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "BP_ProposalActions", "GetStages", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies a joined master/process row into the properties. The row must contain all fifteen
    ''' columns named here; rows from GetDocumentByID and GetAllDocument both do. A DBNull in any
    ''' column raises an InvalidCastException on conversion, which a caller such as GetDocumentByID
    ''' catches and logs.
    ''' </summary>
    Friend Sub Ini_Document(ByVal pyDataRow As DataRow)
        DocumentID = pyDataRow("DOCUMENTID")
        DocumentGroupID = pyDataRow("DOCUMENTGROUPID")
        DocumentName = pyDataRow("DOCUMENTNAME")
        DocDescription = pyDataRow("DOCDESCRIPTION")
        Status = pyDataRow("STATUS")
        SortID = pyDataRow("SORTID")
        DocumentProcessID = pyDataRow("DOCUMENTPROCESSID")
        DeptID = pyDataRow("DEPTID")
        ' The stored integer is converted to enDocumentType, so a stored value of 2 becomes
        ' OptionalDocuments.
        DocumentType = pyDataRow("DOCUMENTTYPE")
        TypeOfForm = pyDataRow("TypeOfForm")
        IsFomAttached = pyDataRow("IsFomAttached")
        FormPath = pyDataRow("FormPath")
        OtherLang_Name = pyDataRow("OtherLang_Name")
        IsDocDetailsReq = pyDataRow("IsDocDetailsReq")
        DeptCode = pyDataRow("DeptCode")
    End Sub

End Class

''' <summary>
''' Read-only queries over template proposals and a global FSI table. It keeps no state.
''' </summary>
Public Class CummulativeState_GARRATEC
    ''' <summary>
    ''' Returns one row per proposal that also has a previous-sanction row, because of the inner
    ''' join, ordered by inward date.
    ''' </summary>
    Public Function GetCummulativeData_GARRATEC() As DataSet
        Dim lsSQL As New System.Text.StringBuilder
        Try
            ' CaseType 1 maps to 'New' and every other value to 'Revised'. FileNo falls back to
            ' TempNo only when BCPNo has length 0. A NULL BCPNo has NULL length, matches no WHEN
            ' branch, and returns BCPNo itself.
            lsSQL.Append(" select TP.ProposalId ,case CaseType when 1 then 'New' else 'Revised' end as CaseType,") _
            .Append(" ArchitectTypeName,") _
            .Append(" case len(BCPNo) when 0 then TempNo else BCPNo end as FileNo,") _
            .Append(" convert(decimal(12,2),isnull(BP.ProposedFloorArea,0)) as BUPArea,") _
            .Append(" convert(decimal(12,2),isnull(BP.GrossPlotAreaMini,0)) as GrossArea,") _
            .Append(" convert(decimal(12,2),isnull(BP.ConsideredMinAreaOfPlot,0)) as CoverageArea") _
            .Append(" from ELLANO_TemplateProposals TP") _
            .Append(" inner join ELLANO_PrevSanctionData BP on BP.ProposalId=TP.ProposalId") _
            .Append(" order by TP.InwardDate ")

            Return DataAccess.clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ' The exception is logged and Nothing is returned.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CummulativeState_GARRATEC", "GetCummulativeData_GARRATEC", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every RegulPer and AreaFlag row from GlobalFSI_GARRATEC unfiltered, or Nothing after
    ''' logging an error.
    ''' </summary>
    Public Function GetCummu_GARRATEC() As DataSet
        Dim lsSQL As New System.Text.StringBuilder
        Try
            lsSQL.Append(" select RegulPer,AreaFlag from GlobalFSI_GARRATEC ")

            Return DataAccess.clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "CummulativeState_GARRATEC", "GetCummulativeData_GARRATEC", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function
End Class
