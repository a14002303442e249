Imports System.Text
Imports Ralnetec.Dataaccess.clsDataAccessFunctions
Imports Ralnetec.Dataaccess.clsFunctions

''' <summary>
''' Wraps one NT_ObjectionHead row together with an ArrayList of its NTObjectionDetails children.
''' Create and Update write the head and then its children inside one transaction opened here. The
''' readers fill this instance in place.
''' </summary>
Public Class NTObjectionHead
    Private mlObjHeadID As Long = 0
    Private mlProposalID As Long = 0
    Private mdtObjectionDate As Date = #1/1/1900#
    Private mlCreatedByID As Long = 0
    Private msRemarks1 As String = ""
    Private msRemarks2 As String = ""
    ''' <summary>
    ''' The details loops convert every element to NTObjectionDetails. Any other item type therefore
    ''' raises an exception inside the open transaction.
    ''' </summary>
    Private marrNTObjectionDetails As New ArrayList

    Public Property ObjHeadID() As Long
        Set(ByVal Value As Long)
            mlObjHeadID = Value
        End Set
        Get
            ObjHeadID = mlObjHeadID
        End Get
    End Property

    Public Property ProposalID() As Long
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
        Get
            ProposalID = mlProposalID
        End Get
    End Property

    Public Property ObjectionDate() As Date
        Set(ByVal Value As Date)
            mdtObjectionDate = Value
        End Set
        Get
            ObjectionDate = mdtObjectionDate
        End Get
    End Property

    Public Property CreatedByID() As Long
        Set(ByVal Value As Long)
            mlCreatedByID = Value
        End Set
        Get
            CreatedByID = mlCreatedByID
        End Get
    End Property

    Public Property Remarks1() As String
        Set(ByVal Value As String)
            msRemarks1 = Value
        End Set
        Get
            Remarks1 = msRemarks1
        End Get
    End Property

    Public Property Remarks2() As String
        Set(ByVal Value As String)
            msRemarks2 = Value
        End Set
        Get
            Remarks2 = msRemarks2
        End Get
    End Property

    ''' <summary>
    ''' Opens the transaction before inserting the head and takes AddData's return value as
    ''' ObjHeadID. It then inserts the children under that key and commits. On failure it rolls
    ''' back, logs and rethrows, so the -1 assignment never reaches a caller. On success the
    ''' function returns Nothing.
    ''' </summary>
    Public Function Create()
        Dim sSql As New StringBuilder
        Dim lblnTransactionOn As Boolean
        Try
            lblnTransactionOn = BeginTrans()
            sSql.Append(" Insert Into NT_ObjectionHead ").Append("( ProposalID,ObjectionDate,Remarks1, Remarks2, CreatedByID) ").Append(" Values (").Append(ProposalID).Append(",").Append(GetQuote(ObjectionDate)).Append(",").Append(GetQuote(Remarks1)).Append(",").Append(GetQuote(Remarks2)).Append(",").Append(CreatedByID).Append(")")
            ObjHeadID = AddData(sSql.ToString, "NT_ObjectionHead")
            ' This step must follow the head insert because each child copies ObjHeadID from the
            ' head.
            createObjectionDetails()
            CommitTrans(lblnTransactionOn)
        Catch ex As Exception
            RollBackTrans(lblnTransactionOn)
            Create = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTObjectionHead", "Create", ex.Message)
            Throw ex
        Finally
            sSql = Nothing
        End Try
    End Function

    Public Property NTObjectionDetails() As ArrayList
        Set(ByVal Value As ArrayList)
            marrNTObjectionDetails = Value
        End Set
        Get
            NTObjectionDetails = marrNTObjectionDetails
        End Get
    End Property
    ''' <summary>
    ''' Stamps the head's ObjHeadID on each child and inserts it. Exceptions are rethrown so that
    ''' the caller's Catch performs the rollback of the whole head.
    ''' </summary>
    Private Function createObjectionDetails()
        Dim lNtObjectionDetails As NTObjectionDetails
        Try
            For Each lNtObjectionDetails In Me.NTObjectionDetails
                lNtObjectionDetails.ObjHeadID = ObjHeadID
                lNtObjectionDetails.Create()
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Overwrites every head column, including ProposalID and CreatedByID, for the row matching
    ''' ObjHeadID. It then replaces the children before committing. Errors roll back, are logged and
    ''' are rethrown.
    ''' </summary>
    Public Function Update()
        Dim sSql As New StringBuilder
        Dim lblnTransactionOn As Boolean
        Try
            lblnTransactionOn = BeginTrans()
            sSql.Append(" UPDate NT_ObjectionHead set  ").Append("ProposalID = ").Append(ProposalID).Append(",").Append("ObjectionDate = ").Append(GetQuote(ObjectionDate)).Append(", ").Append("Remarks1 = ").Append(GetQuote(Remarks1)).Append(", ").Append("Remarks2 = ").Append(GetQuote(Remarks2)).Append(", ").Append("CreatedByID = ").Append(CreatedByID)

            sSql.Append(" where ObjHeadID = ").Append(ObjHeadID)
            UpdateData(sSql.ToString)
            updateObjectionDetails()
            CommitTrans(lblnTransactionOn)
        Catch ex As Exception
            RollBackTrans(lblnTransactionOn)
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTObjectionHead", "Update", ex.Message)
            Throw ex
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses a replace strategy. A throwaway instance carrying only ObjHeadID deletes every stored
    ''' detail row for this head, and then each item in the list is inserted again. A child removed
    ''' from the list therefore disappears from the table, and an empty list leaves the head with no
    ''' details. The loop reuses the variable, so the New instance serves only the delete.
    ''' </summary>
    Private Function updateObjectionDetails()
        Dim lNtObjectionDetails As New NTObjectionDetails
        Try
            lNtObjectionDetails.ObjHeadID = ObjHeadID
            lNtObjectionDetails.Delete()
            For Each lNtObjectionDetails In Me.NTObjectionDetails
                lNtObjectionDetails.ObjHeadID = ObjHeadID
                lNtObjectionDetails.Create()
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills Me. Each optional ID equal to -1 adds no filter, and the WHERE 1 = 1 start lets each
    ''' filter begin with AND. plDocumentID does not filter the head; it is only passed on to the
    ''' details lookup. For example, getNTObjectionHead(, 7) loads the first head found for proposal
    ''' 7. With no arguments, the first row of the whole table is taken.
    ''' </summary>
    Public Function getNTObjectionHead(Optional ByVal plObjHeadID As Long = -1, Optional ByVal plProposalID As Long = -1, Optional ByVal plDocumentID As Long = -1)
        Dim sSql As New StringBuilder
        Dim ldtbTemp As DataTable
        Try
            sSql.Append(" Select * from  ").Append(" NT_ObjectionHead where 1 = 1 ")
            If Not plObjHeadID = -1 Then
                sSql.Append(" AND ObjHeadID = ").Append(plObjHeadID)
            End If
            If Not plProposalID = -1 Then
                sSql.Append(" AND ProposalID = ").Append(plProposalID)
            End If
            ldtbTemp = GetData(sSql.ToString, ).Tables(0)
            If ldtbTemp.Rows.Count > 0 Then
                Ini_NTObjectionHead(ldtbTemp.Rows(0))
            Else
                ' Only the key is reset when nothing matches; the other fields keep their earlier
                ' values. The details lookup that follows then queries head 0.
                ObjHeadID = 0
            End If
            getNTObjectionDetails(plDocumentID)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS20a1", "getUS20a1Head", ex.Message)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Friend, so other classes in the assembly can fill a head from their own rows. The values are
    ''' converted late-bound from the row's Object values.
    ''' </summary>
    Friend Sub Ini_NTObjectionHead(ByVal pyDataRow As System.Data.DataRow)
        ObjHeadID = pyDataRow("ObjHeadID")
        ProposalID = pyDataRow("ProposalID")
        ObjectionDate = pyDataRow("ObjectionDate")
        CreatedByID = pyDataRow("CreatedByID")
        Remarks1 = pyDataRow("Remarks1")
        Remarks2 = pyDataRow("Remarks2")

    End Sub

    ''' <summary>
    ''' Replaces the current details list with the ArrayList form of getObjectionDetails for the
    ''' current ObjHeadID. Any unsaved items are discarded.
    ''' </summary>
    Public Function getNTObjectionDetails(Optional ByVal plDocumentID As Long = -1)
        Dim lNtObjectionDetails As New NTObjectionDetails
        marrNTObjectionDetails = lNtObjectionDetails.getObjectionDetails(ObjHeadID, , plDocumentID)
    End Function

    ''' <summary>
    ''' Same lookup, but it returns the raw DataSet. That keeps the joined ObjDesc column, which the
    ''' object form does not copy.
    ''' </summary>
    Public Function getNTObjectionDetailsDataSet(Optional ByVal plDocumentID As Long = -1)
        Dim lNtObjectionDetails As New NTObjectionDetails
        getNTObjectionDetailsDataSet = lNtObjectionDetails.getObjectionDetails(ObjHeadID, True, plDocumentID)
    End Function

    ''' <summary>
    ''' Runs the same join as getObjectionDetails with no document filter. Unlike most readers here,
    ''' it logs errors without rethrowing, so a failure returns Nothing.
    ''' </summary>
    Public Function getHeadDetails(ByVal plHeadID As Long) As DataSet
        Dim lsSQL As String
        Dim lds As DataSet

        Try

            lsSQL = "Select ObjHeadID, NT_ObjectionDetails.ObjectionID as ObjectionID, Remarks ,Architectcompiled, Officercompiled, " & _
                " OfficerRemarks, NT_ObjectionMaster.ObjectionDesciption as ObjDesc from NT_ObjectionDetails " & _
                " Inner join NT_ObjectionMaster on NT_ObjectionDetails.ObjectionID = NT_ObjectionMaster.ObjectionID " & _
                " where ObjHeadID  =" & plHeadID

            lds = GetData(lsSQL)

            Return lds
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTObjectionHead", "getHeadDetails", ex.Message)
        Finally


        End Try

    End Function
End Class

''' <summary>
''' Represents one NT_ObjectionDetails row linked to a head through ObjHeadID. It also provides the
''' lookups that join to NT_ObjectionMaster or list from it.
''' </summary>
Public Class NTObjectionDetails
    Private mlObjHeadID As Long = 0
    Private mlObjectionID As Long = 0
    Private msRemarks As String
    ''' <summary>
    ''' Both flags are Short and are written to the insert as plain numbers.
    ''' </summary>
    Private miArchitectcompiled As Short
    Private miOfficercompiled As Short
    Private msOfficerRemarks As String

    Public Property ObjHeadID() As Long
        Set(ByVal Value As Long)
            mlObjHeadID = Value
        End Set
        Get
            ObjHeadID = mlObjHeadID
        End Get
    End Property

    Public Property ObjectionID() As Long
        Set(ByVal Value As Long)
            mlObjectionID = Value
        End Set
        Get
            ObjectionID = mlObjectionID
        End Get
    End Property

    Public Property Remarks() As String
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
        Get
            Remarks = msRemarks
        End Get
    End Property

    Public Property Architectcompiled() As Short
        Set(ByVal Value As Short)
            miArchitectcompiled = Value
        End Set
        Get
            Architectcompiled = miArchitectcompiled
        End Get
    End Property

    Public Property Officercompiled() As Short
        Set(ByVal Value As Short)
            miOfficercompiled = Value
        End Set
        Get
            Officercompiled = miOfficercompiled
        End Get
    End Property

    Public Property OfficerRemarks() As String
        Set(ByVal Value As String)
            msOfficerRemarks = Value
        End Set
        Get
            OfficerRemarks = msOfficerRemarks
        End Get
    End Property

    ''' <summary>
    ''' Starts no transaction of its own and is called from the head's Create and
    ''' updateObjectionDetails while theirs is open. It returns ObjHeadID on success. On failure it
    ''' logs and rethrows.
    ''' </summary>
    Public Function Create()
        Dim sSql As New StringBuilder
        Try
            sSql.Append(" Insert Into NT_ObjectionDetails ").Append("(ObjHeadID,ObjectionID,Remarks,Architectcompiled, Officercompiled, OfficerRemarks  )").Append(" Values (").Append(ObjHeadID).Append(",").Append(ObjectionID).Append(",").Append(GetQuote(Remarks)).Append(",").Append(Architectcompiled).Append(",").Append(Officercompiled).Append(",").Append(GetQuote(OfficerRemarks)).Append(")")
            AddData(sSql.ToString, "NT_ObjectionDetails")
            Create = ObjHeadID
        Catch ex As Exception
            Create = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTObjectionDetails", "Create", ex.Message)
            Throw ex
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes every detail row with this ObjHeadID, not just the row for this object's
    ''' ObjectionID.
    ''' </summary>
    Public Function Delete()
        Dim sSql As New StringBuilder
        Try
            sSql.Append(" Delete From NT_ObjectionDetails Where ObjHeadID = ").Append(ObjHeadID)
            DeleteData(sSql.ToString)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTObjectionDetails", "Delete", ex.Message)
            Throw ex
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The inner join drops any detail whose ObjectionID has no master row. The result is Object: a
    ''' DataSet when ReturnDs is True, otherwise an ArrayList of NTObjectionDetails.
    ''' </summary>
    Public Function getObjectionDetails(ByVal plObjHeadID As Long, Optional ByVal ReturnDs As Boolean = False, Optional ByVal plDocumentID As Long = -1)
        Dim sSql As New StringBuilder
        Dim lyobjectionDetails As NTObjectionDetails
        Dim lds As New DataSet
        Dim lnCount As Integer
        Dim larrObjectionDetails As New ArrayList

        Try
            sSql.Append(" select ObjHeadID, NT_ObjectionDetails.ObjectionID as ObjectionID, Remarks ,Architectcompiled, Officercompiled, OfficerRemarks,") _
            .Append(" NT_ObjectionMaster.ObjectionDesciption as ObjDesc from NT_ObjectionDetails ") _
            .Append(" Inner join NT_ObjectionMaster on NT_ObjectionDetails.ObjectionID = NT_ObjectionMaster.ObjectionID ") _
            .Append(" where ObjHeadID  = ").Append(plObjHeadID)

            If Not plDocumentID = -1 Then
                ' isnull maps a NULL DocumentID to 0. For example, plDocumentID 0 matches rows
                ' whose DocumentID is NULL as well as rows storing 0.
                sSql.Append(" AND isnull(DocumentID,0) = ").Append(plDocumentID)
            End If
            lds = GetData(sSql.ToString)

            If ReturnDs = True Then
                Return lds
            End If

            ' A query with no matches returns an empty list rather than Nothing, so callers can
            ' loop without checking.
            If lds.Tables(0).Rows.Count = 0 Then
                Return larrObjectionDetails
            End If

            For lnCount = 0 To lds.Tables(0).Rows.Count - 1
                lyobjectionDetails = New NTObjectionDetails
                Ini_NTObjectionDetails(lds.Tables(0).Rows(lnCount), lyobjectionDetails)
                larrObjectionDetails.Add(lyobjectionDetails)
            Next
            Return larrObjectionDetails
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTObjectionDetails", "getObjectionDetails", ex.Message)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the given instance. ObjDesc from the join is not copied because the class has no field
    ''' for it.
    ''' </summary>
    Friend Sub Ini_NTObjectionDetails(ByVal pyDataRow As System.Data.DataRow, ByVal ayObjectionDetails As NTObjectionDetails)
        With ayObjectionDetails
            .ObjHeadID = pyDataRow("ObjHeadID")
            .ObjectionID = pyDataRow("ObjectionID")
            .Remarks = pyDataRow("Remarks")
            .Architectcompiled = pyDataRow("Architectcompiled")
            .Officercompiled = pyDataRow("Officercompiled")
            .OfficerRemarks = pyDataRow("OfficerRemarks")
        End With
    End Sub
    ''' <summary>
    ''' Lists master objections ordered by ObjectionID, with the same -1-means-unfiltered
    ''' convention. Errors are logged but not rethrown, so a failure returns Nothing.
    ''' </summary>
    Public Function GetObjectionMaster(Optional ByVal plDocumentID As Long = -1, Optional ByVal plObjectionID As Long = -1) As DataSet
        Dim lSQLString As String
        Try
            Dim ldstemp As DataSet
            lSQLString = ""

            lSQLString = "SELECT   ObjectionID , ObjectionDesciption, DocumentName,  DocumentID "
            lSQLString = lSQLString & " FROM NT_ObjectionMaster WHERE  1=1 "

            If Not plDocumentID = -1 Then
                lSQLString = lSQLString & " AND DocumentID = " & plDocumentID
            End If
            If Not plObjectionID = -1 Then
                lSQLString = lSQLString & " AND ObjectionID  = " & plObjectionID
            End If

            lSQLString = lSQLString & " order by ObjectionID ASC "
            ldstemp = GetData(lSQLString)
            Return ldstemp
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTObjectionDetails", "GetObjectionMaster", ex.Message)
        Finally
        End Try
    End Function

End Class
