' Keeps one NT_ULC record in memory and writes it to the "TCDataSource" database by building SQL
' text from its fields and handing it to clsDataAccessFunctions. Create opens a transaction and
' either inserts or updates depending on whether ULCID is already positive. When DocumentStatus is
' ULCORDER, the NTULCORDERTMC objects held in the ULCORDER list are created, loaded, updated or
' deleted together with the parent row. Further helpers read lists and single values by proposal
' and extract detail, read an Access file through the Jet OLE DB provider, and delete rows by key.
' Most failures are written through clsFunctions.ErrorLog; some methods rethrow the exception and
' others swallow it.
Imports RALNETEC.DataAccess
Imports System.Text
Imports System.Text.RegularExpressions
''' <summary>
''' Create, UpDate, Delete and DeleteULC act on this instance's fields, and GetULCByID fills them,
''' while the list, query and delete-by-ID helpers depend only on their arguments.
''' </summary>
Public Class NTULCTMC
    ''' <summary>
    ''' Key of the NT_ULC row. Zero until loaded or inserted; a value above zero makes Create update
    ''' instead of insert, and a failed insert sets it to -1.
    ''' </summary>
    Private mlULCID As Long
    Private mlProposalID As Long
    Private mlExtractDetailID As Long
    ''' <summary>
    ''' Stored as Integer but exposed through DocumentStatus as ULCDocStatus; only the ULCORDER
    ''' value makes the save, load and delete paths touch child orders.
    ''' </summary>
    Private miDocumentStatus As Integer
    Private miDocumentType As enDocumentType
    Private miGroupNo As Integer
    Private msOwnerName As String
    ''' <summary>
    ''' Elements are treated as NTULCORDERTMC by the child-order helpers; getULCOrder appends to
    ''' this list and never clears it.
    ''' </summary>
    Private marrULCORDER As New ArrayList
    Private marrULCNOC As New ArrayList
    Private marrULCIndenmityAffidavit As New ArrayList
    ''' <summary>
    ''' Members without values count up from 1, so ULCNOC is 2 and ULCIndenmityAffidavit is 3.
    ''' </summary>
    Public Enum ULCDocStatus
        ULCORDER = 1
        ULCNOC
        ULCIndenmityAffidavit
    End Enum
    ''' <summary>
    ''' Saved as its integer value in the DocumentType column; DeleteULCByID takes the same integer
    ''' to filter.
    ''' </summary>
    Public Enum enDocumentType
        Extract712 = 1
        PRC = 2
    End Enum
    Public Property GroupNo() As Integer
        Get
            Return miGroupNo
        End Get
        Set(ByVal Value As Integer)
            miGroupNo = Value
        End Set
    End Property

    Public Property DocumentType() As enDocumentType
        Get
            Return miDocumentType
        End Get
        Set(ByVal Value As enDocumentType)
            miDocumentType = Value
        End Set
    End Property

    Public Property ULCID() As Long
        Get
            Return mlULCID
        End Get
        Set(ByVal Value As Long)
            mlULCID = Value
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

    Public Property ExtractDetailID() As Long
        Get
            Return mlExtractDetailID
        End Get
        Set(ByVal Value As Long)
            mlExtractDetailID = Value
        End Set
    End Property

    ''' <summary>
    ''' Converts implicitly between the enum and the Integer field, so any integer read from the
    ''' database is accepted even if it matches no member.
    ''' </summary>
    Public Property DocumentStatus() As ULCDocStatus
        Get
            Return miDocumentStatus
        End Get
        Set(ByVal Value As ULCDocStatus)
            miDocumentStatus = Value
        End Set
    End Property

    Public Property OwnerName() As String
        Get
            Return msOwnerName
        End Get
        Set(ByVal Value As String)
            msOwnerName = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands back the live list, so callers can add child orders directly before calling
    ''' Create.
    ''' </summary>
    Public Property ULCORDER() As ArrayList
        Get
            Return marrULCORDER
        End Get
        Set(ByVal Value As ArrayList)
            marrULCORDER = Value
        End Set
    End Property

    Public Property ULCNOC() As ArrayList
        Get
            Return marrULCNOC
        End Get
        Set(ByVal Value As ArrayList)
            marrULCNOC = Value
        End Set
    End Property

    Public Property ULCIndenmityAffidavit() As ArrayList
        Get
            Return marrULCIndenmityAffidavit
        End Get
        Set(ByVal Value As ArrayList)
            marrULCIndenmityAffidavit = Value
        End Set
    End Property


#Region "/* Singleton Add Update Delete Functions */"

    '*******************************************************
    ' Purpose :     To create record of the ULC
    ' Inputs  :     None
    ' Outputs :     None
    ' Added on:     7-feb-08
    '*******************************************************
    Public Function Create()
        Dim lblnTrans As Boolean
        Dim lsrtULCTMC As NTULCTMC
        Try
            lblnTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsrtULCTMC = New NTULCTMC
            ' A positive ULCID means the row already exists. Otherwise CreateWithNoTransaction
            ' inserts it and writes the new key into ULCID, so a second Create on the same object
            ' updates instead of inserting again.
            If ULCID > 0 Then
                UpdateWithNoTransaction()
            Else
                CreateWithNoTransaction()
            End If
            ' The flag returned by BeginTrans is passed back unchanged to CommitTrans and
            ' RollBackTrans.
            clsDataAccessFunctions.CommitTrans(lblnTrans, "TCDataSource")
        Catch ex As Exception
            ' Any failure in the parent or child SQL rolls back both, is logged, and is rethrown
            ' so the caller sees the error.
            clsDataAccessFunctions.RollBackTrans(lblnTrans, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "Create", ex.Message)
            Throw ex
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Must run inside a transaction opened by the caller (Create does this). Child orders are
    ''' written only after the parent insert returns a key, so they can be stamped with it.
    ''' </summary>
    Private Function CreateWithNoTransaction()
        Dim lstrSQL As New StringBuilder
        Try
            lstrSQL.Append("Insert Into NT_ULC ") _
                    .Append("(ProposalID, ExtractDetailID,") _
                    .Append("DocumentStatus , DocumentType, GroupNo, OwnerName ) ") _
                    .Append("Values (").Append(mlProposalID & ", ").Append(mlExtractDetailID & ", ")
            ' Numeric fields go in unquoted and the enums as their integers; only OwnerName passes
            ' through clsFunctions.GetQuote. For example, status 1, type 2 and group 3 give
            ' "1,2,3," followed by the quoted owner.
            lstrSQL.Append(miDocumentStatus & "," & miDocumentType & "," & _
                    miGroupNo & "," & clsFunctions.GetQuote(msOwnerName, False) & ")")

            ULCID = clsDataAccessFunctions.AddData(lstrSQL.ToString, "NT_ULC", "TCDataSource", Nothing)
            ' AddData's result becomes ULCID; -1 is the failure value, and in that case no child
            ' orders are written.
            If ULCID <> -1 Then
                ' if add data successfull then add ULC order
                Select Case DocumentStatus
                    Case ULCDocStatus.ULCORDER
                        createULCOrder()
                End Select
            End If
            Return mlULCID
        Catch ex As Exception
            ' Leaving ULCID at -1 means a later Create will take the insert path again, since -1
            ' is not above zero.
            CreateWithNoTransaction = -1
            mlULCID = -1
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "Create With No Trasaction", ex.Message)
            Throw ex
        Finally
            lstrSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gives each child the parent's key before it is saved, so the order rows point at this NT_ULC
    ''' row. An empty list writes nothing, and an element that is not NTULCORDERTMC raises an
    ''' InvalidCastException inside the loop.
    ''' </summary>
    Private Function createULCOrder()
        Dim lobjNTULCORDERTMC As NTULCORDERTMC
        For Each lobjNTULCORDERTMC In ULCORDER
            lobjNTULCORDERTMC.ULCID = ULCID
            lobjNTULCORDERTMC.create()
        Next
    End Function

    '*******************************************************
    ' Purpose        :     To get ULC and ULC list from ULC
    '                      for particular proposal and paricular extractdetail
    ' Inputs         :     None
    ' Outputs        :     DataSet
    ' Added on       :     7-FEB-08
    '*******************************************************
    Public Function GetULCList(Optional ByVal plProposalID As Long = -1, Optional ByVal plExtractDetailID As Long = -1) As DataSet
        Dim lstrSQL As New StringBuilder
        Try
            ' "where 1 = 1" lets each optional filter begin with AND. For example, GetULCList(5)
            ' gives "... where 1 = 1 AND ProposalID = 5", and with no arguments every row is
            ' returned.
            lstrSQL.Append(" Select ULCID, ProposalID, ExtractDetailID, DocumentStatus, GroupNo, OwnerName ,DocumentType") _
                    .Append(" From NT_ULC where 1 = 1 ")
            If plProposalID <> -1 Then
                lstrSQL.Append(" AND ProposalID = ").Append(plProposalID)
            End If
            If plExtractDetailID <> -1 Then
                lstrSQL.Append(" AND ExtractDetailID = ").Append(plExtractDetailID)
            End If

            ' On error the exception is logged and not rethrown, so the function ends without a
            ' return value and the caller receives Nothing.
            Return clsDataAccessFunctions.GetData(lstrSQL.ToString, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "GetULCList", ex.Message)
        Finally
            lstrSQL = Nothing
        End Try
    End Function

    '*******************************************************
    ' Purpose        :     To get ULC for particular proposal,
    '                      paricular extractdetail and group
    ' Inputs         :     ProposalID, ExtractDetailID, GroupNo
    ' Outputs        :     None
    ' Added on       :     7-FEB-08
    '*******************************************************
    Public Function GetULCByID(ByVal plProposalID As Long, _
                               ByVal plExtractDetailID As Long, _
                               ByVal piGroupNo As Integer)
        ' Loads the first row matching all three keys into this instance, then its order when the
        ' status is ULCORDER. Errors are logged and swallowed.
        Dim lstrSQL As New StringBuilder
        Dim ldsULC As DataSet
        Try
            lstrSQL.Append(" Select ULCID, ProposalID, ExtractDetailID, DocumentStatus, GroupNo, OwnerName, DocumentType ") _
                    .Append(" From NT_ULC where 1 = 1 ")

            lstrSQL.Append(" AND ProposalID = ").Append(plProposalID)
            lstrSQL.Append(" AND ExtractDetailID = ").Append(plExtractDetailID)
            lstrSQL.Append(" AND GroupNo = ").Append(piGroupNo)

            ldsULC = clsDataAccessFunctions.GetData(lstrSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            ' When nothing matches, ProposalID is set to 0 as the not-found marker and the other
            ' fields keep their earlier values, so callers check ProposalID after the call.
            If ldsULC.Tables(0).Rows.Count <> 0 Then
                Ini_NTULC(ldsULC.Tables(0).Rows(0))
                Select Case DocumentStatus
                    Case ULCDocStatus.ULCORDER
                        ' Each successful call appends one more order object, so loading the same
                        ' instance twice leaves two entries in ULCORDER.
                        getULCOrder()
                End Select
            Else
                mlProposalID = 0
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "GetULCList", ex.Message)
        Finally
            If Not ldsULC Is Nothing Then ldsULC.Dispose()
            ldsULC = Nothing
            lstrSQL = Nothing
        End Try
    End Function

    '*******************************************************
    ' Purpose        :     To Initialize NT_ULC Object
    ' Inputs         :     DataRow
    ' Outputs        :     None
    ' Added on       :     7-FEB-08
    '*******************************************************
    Friend Sub Ini_NTULC(ByVal pyDataRow As DataRow)
        ' Assigns through the properties, so the DocumentStatus and DocumentType integers become
        ' enum values; a DBNull in any of these columns fails conversion and throws.
        ULCID = pyDataRow("ULCID")
        ProposalID = pyDataRow("ProposalID")
        ExtractDetailID = pyDataRow("ExtractDetailID")
        DocumentStatus = pyDataRow("DocumentStatus")
        GroupNo = pyDataRow("GroupNo")
        OwnerName = pyDataRow("OwnerName")
        DocumentType = pyDataRow("DocumentType")
    End Sub

    '*******************************************************
    ' Purpose        :     To get ULCOrder for particular ULCID
    ' Inputs         :     None
    ' Outputs        :     None
    ' Added on       :     7-FEB-08
    '*******************************************************
    Friend Function getULCOrder()

        ' Relies on ULCID having been set by Ini_NTULC first; the child loads its own data by that
        ' key.
        Dim lobjNTULCORDER As New NTULCORDERTMC

        lobjNTULCORDER.GetULCOrderByID(ULCID)

        marrULCORDER.Add(lobjNTULCORDER)
    End Function

    '*******************************************************
    ' Purpose :     To update record of the ULC
    ' Inputs  :     None
    ' Outputs :     None
    ' Added on:     7-FEB-08
    '*******************************************************
    Public Function UpDate()
        ' Opens no transaction, unlike Create, so the parent and child updates commit however the
        ' caller's connection context handles them.
        UpdateWithNoTransaction()
    End Function

    Protected Function UpdateWithNoTransaction()
        Dim lstrSQL As New StringBuilder
        Try
            ' Rewrites every column from the current fields, keyed only by ULCID; with a ULCID of
            ' 0 or -1 the WHERE clause matches no existing key.
            lstrSQL.Append(" Update NT_ULC Set ") _
                   .Append(" ProposalID = ").Append(ProposalID).Append(", ") _
                   .Append(" ExtractDetailID = ").Append(ExtractDetailID).Append(", ") _
                   .Append(" DocumentType = ").Append(miDocumentType).Append(", ") _
                   .Append(" GroupNo = ").Append(miGroupNo).Append(", ") _
                   .Append(" DocumentStatus = ").Append(DocumentStatus).Append(", ") _
                   .Append(" OwnerName = ").Append(clsFunctions.GetQuote(OwnerName, False))
            lstrSQL.Append(" Where ULCID = ").Append(ULCID)
            clsDataAccessFunctions.UpdateData(lstrSQL.ToString, "TCDataSource", Nothing)
            'If there are data in ULCOrder then update it
            Select Case DocumentStatus
                Case ULCDocStatus.ULCORDER
                    updateULCOrder()
            End Select
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "UpdateWithNoTransaction", ex.Message)
            Throw ex
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Only the first list element is saved; an empty list leaves the child orders untouched.
    ''' </summary>
    Private Function updateULCOrder()
        Dim lobjNTULCORDER As New NTULCORDERTMC
        If ULCORDER.Count = 0 Then

        Else
            lobjNTULCORDER = ULCORDER.Item(0)
            lobjNTULCORDER.Update()
        End If
    End Function

    '*******************************************************
    ' Purpose        :     To delete ULC
    ' Inputs         :     None
    ' Outputs        :     None
    ' Added on       :     7-FEB-08
    '*******************************************************
    Public Function Delete()
        Dim lblnTrans As Boolean
        Try
            ' Parent and child deletes share one transaction. On failure it is rolled back after
            ' logging and the exception is not rethrown, so the caller gets no error signal.
            lblnTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            DeleteWithNoTransaction()
            clsDataAccessFunctions.CommitTrans(lblnTrans, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "Delete", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lblnTrans, "TCDataSource")
        End Try
    End Function

    Private Function DeleteWithNoTransaction()
        Dim lstrSQL As New StringBuilder
        Try
            ' The child order is removed before the NT_ULC row so that no order row is left
            ' pointing at a deleted ULCID.
            Select Case DocumentStatus
                Case ULCDocStatus.ULCORDER
                    deleteULCOrder()
            End Select
            lstrSQL.Append(" Delete From NT_ULC Where ULCID = ").Append(ULCID)
            clsDataAccessFunctions.DeleteData(lstrSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "DeleteWithNoTransaction", ex.Message)
            Throw ex
        Finally
        End Try
    End Function

    Private Function deleteULCOrder()
        Dim lobjNTULCORDER As New NTULCORDERTMC
        ' Uses the first list element; with an empty list ArrayList.Item(0) throws
        ' ArgumentOutOfRangeException, which reaches Delete and causes a rollback.
        lobjNTULCORDER = ULCORDER.Item(0)
        lobjNTULCORDER.Delete()
    End Function

#End Region

#Region "Odbc provider Database Udyojan.mdb"
    ''' <summary>
    ''' Reads the ULC table of the Access file at msDBPath. Fill opens and closes the connection
    ''' itself, and on error the exception is logged and Nothing is returned.
    ''' </summary>
    Public Function getULDData(ByVal msCaseNo As String, Optional ByVal sOrderby As String = "Case_no", Optional ByVal msDBPath As String = "") As DataSet
        Dim Odapobj As OleDb.OleDbDataAdapter
        Dim OleDbCommand As OleDb.OleDbCommand
        Dim oleDbConnection As OleDb.OleDbConnection
        Try
            Dim lds As DataSet
            Dim lSQlstr As String
            oleDbConnection = New OleDb.OleDbConnection
            oleDbConnection.ConnectionString = "provider=microsoft.jet.oledb.4.0; Data Source =" & msDBPath

            OleDbCommand = oleDbConnection.CreateCommand()

            ' ORDER BY cannot take a parameter, so the column list is checked instead: letters,
            ' digits, underscores, commas and spaces only. For example, "Village, Year" passes,
            ' while "Year;" falls back to Case_no; Nothing becomes "" through the concatenation
            ' and also falls back, because "+" needs at least one character.
            If Not Regex.IsMatch(sOrderby & "", "^[A-Za-z0-9_, ]+$") Then
                sOrderby = "Case_no"
            End If
            lSQlstr = "Select id,Name,Case_no,Village,Year,S_Gat_No,Area from ULC where Case_no LIKE ? ORDER by " & sOrderby & " "
            Odapobj = New OleDb.OleDbDataAdapter
            lds = New DataSet()
            Odapobj.SelectCommand = New OleDb.OleDbCommand
            Odapobj.SelectCommand.Connection = oleDbConnection
            Odapobj.SelectCommand.CommandType = CommandType.Text
            Odapobj.SelectCommand.CommandText = lSQlstr
            ' OleDb binds parameters by position to the "?" markers, so the name is ignored. The
            ' wildcards make it a contains-match: "12" finds any case number with 12 anywhere in
            ' it.
            Odapobj.SelectCommand.Parameters.Add(New OleDb.OleDbParameter("@CaseNo", "%" & msCaseNo & "%"))
            Odapobj.Fill(lds, "tbl1")
            Return lds

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "getULDData", ex.Message)
        Finally
            oleDbConnection = Nothing
            OleDbCommand = Nothing
            Odapobj = Nothing
        End Try
    End Function
#End Region

    Function DeleteULC() As Object
        Dim lstrSQLStmt As New StringBuilder
        Dim llngULCOrderID As Long
        Dim lstrULCID As String
        Try
            ' The key is taken from the current ProposalID, ExtractDetailID and GroupNo as a
            ' subquery and reused by all three deletes. No transaction is opened, and errors are
            ' logged and swallowed.
            lstrULCID = " Select ULCID from NT_ULC " & _
                            "Where ProposalID = " & ProposalID & " AND ExtractDetailID=" & ExtractDetailID & " AND GroupNo = " & GroupNo

            'DELETE from US19 DETAIL
            lstrSQLStmt.Append("Select ULCOrderID From NT_ULCOrder Where ULCID In (").Append(lstrULCID).Append(")")
            ' GetValue yields a single order ID, so NT_US19Detail rows are removed only for that
            ' one order.
            llngULCOrderID = clsDataAccessFunctions.GetValue(lstrSQLStmt.ToString, "TCDataSource", Nothing)
            lstrSQLStmt = New StringBuilder
            ' Detail rows go first, then orders, then the ULC rows, so each delete runs after the
            ' rows that reference its key are gone.
            lstrSQLStmt.Append(" Delete From NT_US19Detail Where ULCOrderID = ").Append(llngULCOrderID)
            clsDataAccessFunctions.DeleteData(lstrSQLStmt.ToString, "TCDataSource", Nothing)

            'DELETE from ULC ORDER
            lstrSQLStmt = New StringBuilder
            lstrSQLStmt.Append(" Delete From NT_ULCOrder Where ULCID In (").Append(lstrULCID).Append(")")
            clsDataAccessFunctions.DeleteData(lstrSQLStmt.ToString, "TCDataSource", Nothing)

            'DELETE FROM ULC
            lstrSQLStmt = New StringBuilder
            lstrSQLStmt.Append(" Delete From NT_ULC Where ULCID In (").Append(lstrULCID).Append(")")
            clsDataAccessFunctions.DeleteData(lstrSQLStmt.ToString, "TCDataSource", Nothing)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "DeleteULC", ex.Message)

        End Try

    End Function
    'Adding code for automatic DCR for Prc goshwara when DCR is made as 'Nil for Pune UC case.
    'Function to get US20a1 tableScheme data to update DCR( i.e Prc goshwara) for particular proposalId
    Function GetDataForAutoDCR(ByVal plProposalID As Long) As ArrayList
        ' Returns the NoofTenemets value of each fetched row, in UtaraNo then ValueID order; no
        ' rows give an empty list, and an error gives Nothing.
        Dim lstrSQL As New System.Text.StringBuilder
        Dim larrNoOfTenemets As New ArrayList
        Dim lTenemets As Double
        Dim ldtTable As DataTable
        Dim ldsTable As New DataSet
        Try
            With lstrSQL
                'Earlier query is modified for PRC Goshwara. Now we need sold area.
                .Append(" SELECT NT_ULCUS20a1TableScheme.ValueID as ValueID , NT_ULCUS20a1TableScheme.NoofTenemets, ") _
                .Append(" NT_ULCUS20a1TableScheme.NoofTenemetsToSold, ") _
                .Append(" NT_ULC.ExtractDetailID, NT_ExtractDetails.UtaraNo ") _
                .Append(" FROM NT_ULCUS20a1TableScheme INNER JOIN ") _
                .Append(" NT_ULCUnderSection20a1 ON NT_ULCUS20a1TableScheme.ULCUS20a1ID = NT_ULCUnderSection20a1.ULCUS20a1ID ") _
                .Append(" INNER JOIN ") _
                .Append(" NT_ULCOrder ON NT_ULCUnderSection20a1.ULCOrderID = NT_ULCOrder.ULCOrderID INNER JOIN ") _
                .Append(" NT_ULC ON NT_ULCOrder.ULCID = NT_ULC.ULCID INNER JOIN ") _
                .Append(" NT_ExtractDetails ON NT_ULC.ExtractDetailID = NT_ExtractDetails.ExtractDetailID ") _
                .Append(" WHERE (NT_ULCUS20a1TableScheme.ValueID IN (7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18)) ") _
                .Append(" AND NT_ULC.ProposalID =  ").Append(plProposalID) _
                .Append(" ORDER BY NT_ExtractDetails.UtaraNo , NT_ULCUS20a1TableScheme.ValueID  ")

                ' Prior To Air will not be fetched. Only Post Air Process Data will be fetched
                ' And buyer is NT and Seller is SPL, So we need both value ID 11 and 12.
                'Called function from Common Town Planning Forms

                ldsTable = clsDataAccessFunctions.GetData(lstrSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
                ldtTable = ldsTable.Tables(0)
                If ldtTable.Rows.Count > 0 Then
                    For lintRowCount As Integer = 0 To ldtTable.Rows.Count - 1
                        'This all Cases are for buyer.
                        Select Case ldtTable.Rows(lintRowCount).Item("ValueID")
                            Case 7, 11, 15 'NO. OF TENEMETS
                                lTenemets = ldtTable.Rows(lintRowCount).Item("NoofTenemets")

                            Case 8, 12, 16 'FROM STR NO
                                lTenemets = ldtTable.Rows(lintRowCount).Item("NoofTenemets")

                            Case 9, 13, 17 'TO STR NO
                                lTenemets = ldtTable.Rows(lintRowCount).Item("NoofTenemets")

                            Case 10, 14, 18 'No Of Tenemets To Sold
                                lTenemets = ldtTable.Rows(lintRowCount).Item("NoofTenemets")

                        End Select
                        larrNoOfTenemets.Add(lTenemets)
                        ' Reset so a value cannot carry over to the next row.
                        lTenemets = 0

                    Next lintRowCount
                End If
                Return larrNoOfTenemets
            End With
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCTMC", "GetDataForAutoDCR", ex.Message)
        Finally
            ldsTable.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Follows NT_ULC to NT_ULCOrder to NT_ULCUnderSection84 through WHERE-clause joins. GetValue's
    ''' result is converted to Double, and on error the function returns 0 without rethrowing.
    ''' </summary>
    Function getSurplusArea(ByVal plProposalID As Long, ByVal plExtractDetailID As Long) As Double
        Dim lstrSQL As New System.Text.StringBuilder
        Try
            lstrSQL.Append(" SELECT US84.SurplusArea FROM NT_ULC ULC, NT_ULCOrder ULCORDER, NT_ULCUnderSection84 US84 ") _
                   .Append(" where ULC.ULCID = ULCORDER.ULCID AND ULCORDER.ULCOrderID = US84.ULCOrderID ") _
                   .Append(" AND ULC.ProposalID =   ").Append(plProposalID) _
                   .Append(" AND ULC.ExtractDetailID = ").Append(plExtractDetailID)
            Return clsDataAccessFunctions.GetValue(lstrSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.CALRERA.FormTemplates", "NTULCTMC", "getSurplusArea", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deletes only NT_ULC rows; related order and detail rows are left in place. For example,
    ''' DeleteULCByID(10, , 2) gives "WHERE ProposalID = 10 AND DocumentType = 2".
    ''' </summary>
    Public Function DeleteULCByID(ByVal plProposalID As Long, _
                            Optional ByVal plExtractDetailID As Long = -1, _
                            Optional ByVal piDocumentType As Integer = -1) As Boolean
        Dim lstrSQL As New StringBuilder
        Try
            ' A given extract detail or document type narrows the delete. False is returned on error.
            lstrSQL.Append(" DELETE FROM NT_ULC WHERE ProposalID =  ").Append(plProposalID)
            If plExtractDetailID <> -1 Then
                lstrSQL.Append(" AND ExtractDetailID = ").Append(plExtractDetailID)
            End If
            If piDocumentType <> -1 Then
                lstrSQL.Append(" AND DocumentType = ").Append(piDocumentType)
            End If
            ' DeleteData's result is converted to the Boolean that is returned.
            Return clsDataAccessFunctions.DeleteData(lstrSQL.ToString, "TCDataSource", Nothing)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "DeleteULCByID", ex.Message)
            Return False
        Finally
            lstrSQL = Nothing
        End Try
    End Function

End Class
