' Stores and reads tax clearance certificates for a proposal: one head row in NT_TaxClearanceHead
' and detail rows in NT_TaxClearanceDetails, all through the "TCDataSource" connection. The head's
' IDs and remarks live in this object's fields. Save inserts when no certificate ID is held and
' updates otherwise, and an insert stores the new ID. Detail inserts and updates key on that
' field, so they must come after the head is saved or loaded. Each write runs between BeginTrans
' and CommitTrans, with RollBackTrans and an error log entry on failure. GetOwnersFrom712PRC
' flattens extract or property-card owners into an in-memory table, adding one row per owner or
' owner group through addRowToOwnerTable.
Option Strict Off
Option Explicit On

Imports System.Text
Imports RALNETEC.DataAccess

Public Class NTTaxClearance

    ''' <summary>
    ''' Proposal the head belongs to; it is written into the insert and update SQL as a bare number.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means no head row is held yet, which makes Save insert. It is set from the insert's
    ''' result or from a loaded row, and reset to 0 when the insert fails.
    ''' </summary>
    Private mlCertificateID As Long = 0
    Private mlExtractID As Long = 0
    Private msCertificateRemarks As String = ""
    ''' <summary>
    ''' Rebuilt from scratch on each GetOwnersFrom712PRC call; addRowToOwnerTable appends to it, so
    ''' that method must create it first.
    ''' </summary>
    Private ayOwnerTable As DataTable

    Public Property TaxCertificateID() As Long
        Get
            Return mlCertificateID
        End Get
        Set(ByVal Value As Long)
            mlCertificateID = Value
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

    Public Property ExtractID() As Long
        Get
            Return mlExtractID
        End Get
        Set(ByVal Value As Long)
            mlExtractID = Value
        End Set
    End Property

    Public Property TaxCertificateRemarks() As String
        Get
            Return msCertificateRemarks
        End Get
        Set(ByVal Value As String)
            msCertificateRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts the head from the current fields and returns the value AddData gives back, also
    ''' keeping it as the certificate ID. On any exception the transaction is rolled back and the
    ''' error logged. Both the return value and the held ID then become 0, so a later Save tries an
    ''' insert again.
    ''' </summary>
    Public Function CreateNTTaxCertificateHead() As Long

        Dim lsSQL As New System.Text.StringBuilder
        Dim lblnIsTransStarted As Boolean

        Try

            ' Numeric IDs go in unquoted; only the remarks pass through GetQuote.
            lsSQL.Append("INSERT INTO NT_TaxClearanceHead").Append("(ProposalID, ExtractID,").Append("CertificateRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(mlExtractID & ", ").Append(clsFunctions.GetQuote(msCertificateRemarks, False) & ")")

            ' The flag returned here is handed to CommitTrans and RollBackTrans; if BeginTrans
            ' itself throws, the flag is still False when the Catch rolls back.
            lblnIsTransStarted = clsDataAccessFunctions.BeginTrans("TCDataSource")
            mlCertificateID = clsDataAccessFunctions.AddData(lsSQL.ToString(), "NT_TaxClearanceHead", "TCDataSource", Nothing)
            CreateNTTaxCertificateHead = mlCertificateID
            clsDataAccessFunctions.CommitTrans(lblnIsTransStarted, "TCDataSource")

        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnIsTransStarted, "TCDataSource")
            CreateNTTaxCertificateHead = 0
            mlCertificateID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "CreateNTTaxCertificateHead", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a new NTTaxClearance, not this instance, filled from the first matching head row. A
    ''' value of -1 leaves that filter off, so with both defaults the first row of the whole table
    ''' is used. If nothing matches, the object comes back with only ProposalID set to the argument
    ''' and a certificate ID of 0. On an exception the error is logged and the function returns
    ''' Nothing.
    ''' </summary>
    Public Overloads Function GetNTTaxCertificateHeadByID(Optional ByVal plProposalID As Long = -1, Optional ByVal plCertificateID As Long = -1)

        Dim lsSQL As New System.Text.StringBuilder
        Dim ldtTCDetails As DataTable
        Dim lobjNTTaxCertificate As NTTaxClearance

        Try

            lsSQL.Append("SELECT CertificateID, ProposalID, ExtractID, CertificateRemarks ")
            lsSQL.Append("FROM NT_TaxClearanceHead ")
            ' Always-true condition, so each optional filter below can simply append " AND ...".
            lsSQL.Append("WHERE CertificateID = CertificateID")
            If (plProposalID <> -1) Then lsSQL.Append(" AND ProposalID = ").Append(plProposalID)
            If (plCertificateID <> -1) Then lsSQL.Append(" AND CertificateID = ").Append(plCertificateID)

            ldtTCDetails = clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "TCDataSource", Nothing).Tables(0)

            lobjNTTaxCertificate = New NTTaxClearance
            ' Set before the lookup so an empty result still carries the requested proposal; a
            ' found row overwrites it.
            lobjNTTaxCertificate.ProposalID = plProposalID

            If (ldtTCDetails.Rows.Count() <> 0) Then
                Call Initialise_NTTaxCertificateHead(lobjNTTaxCertificate, ldtTCDetails.Rows(0))
            End If
            Return lobjNTTaxCertificate

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "GetNTTaxCertificateHeadByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the four head columns onto the given object. With Option Strict Off each value is
    ''' converted implicitly, so a null column raises an exception that the caller's Catch logs.
    ''' </summary>
    Private Sub Initialise_NTTaxCertificateHead(ByRef pyNTTaxCertificate As NTTaxClearance, ByVal pdtNTTaxCertificate As DataRow)
        With pyNTTaxCertificate
            .TaxCertificateID = pdtNTTaxCertificate("CertificateID")
            .ProposalID = pdtNTTaxCertificate("ProposalID")
            .ExtractID = pdtNTTaxCertificate("ExtractID")
            .TaxCertificateRemarks = pdtNTTaxCertificate("CertificateRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Rewrites every head column for the row whose CertificateID equals the held ID, inside its
    ''' own transaction, and returns what UpdateData returns. On failure it rolls back, logs, and
    ''' returns Nothing.
    ''' </summary>
    Private Function UpdateNTTaxCertificateHead()

        Dim lsSQL As New System.Text.StringBuilder
        Dim lblnIsTransSuccess As Boolean

        Try
            lsSQL.Append("UPDATE NT_TaxClearanceHead ")

            lsSQL.Append("SET ProposalID = ").Append(mlProposalID & ", ")
            lsSQL.Append("ExtractID = ").Append(mlExtractID & ", ")
            lsSQL.Append("CertificateRemarks = ").Append(clsFunctions.GetQuote(msCertificateRemarks, False))

            lsSQL.Append(" WHERE CertificateID = ").Append(mlCertificateID)

            lblnIsTransSuccess = clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTTaxCertificateHead = clsDataAccessFunctions.UpdateData(lsSQL.ToString(), "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lblnIsTransSuccess, "TCDataSource")

        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnIsTransSuccess, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "UpdateNTTaxCertificateHead", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the write by the held ID. A new object has ID 0 and is inserted, which sets the ID,
    ''' so a second Save on the same object updates. For example, ID 0 leads to an insert that
    ''' returns 17, and the next Save issues UPDATE ... WHERE CertificateID = 17.
    ''' </summary>
    Public Function Save()

        If (mlCertificateID > 0) Then
            Save = UpdateNTTaxCertificateHead()
        Else
            Save = CreateNTTaxCertificateHead()
        End If
    End Function

    ''' <summary>
    ''' Adds one detail row under the held certificate ID, so the head must be saved or loaded
    ''' first; with ID 0 the row is written under certificate 0. Returns AddData's result, or 0
    ''' after rollback and logging. Dates and text pass through GetQuote, while the two IDs and
    ''' mbDocType go in as bare numbers.
    ''' </summary>
    Public Function CreateNTTaxCertificateDetails(ByVal ExtractDetailID As Long, ByVal OwnerDetailID As String, ByVal OutwardNo As String, ByVal OutwardDate As Date, ByVal ValidTillDate As Date, ByVal mbDocType As Byte)

        Dim lsSQL As New System.Text.StringBuilder
        Dim lblnIsTransStarted As Boolean

        Try
            lsSQL.Append("INSERT INTO NT_TaxClearanceDetails").Append("(CertificateID, OwnerDetailID,").Append("OutwardNo, OutwardDate,").Append("ExtractDetailID, ValidTillDate , DocType) ").Append("VALUES (").Append(mlCertificateID & ", ").Append(clsFunctions.GetQuote(OwnerDetailID, False) & ", ").Append(clsFunctions.GetQuote(OutwardNo, False) & ", ").Append(clsFunctions.GetQuote(OutwardDate, False) & ", ").Append(ExtractDetailID & ", ").Append(clsFunctions.GetQuote(ValidTillDate, False) & ", " & mbDocType & ")")

            lblnIsTransStarted = clsDataAccessFunctions.BeginTrans("TCDataSource")
            CreateNTTaxCertificateDetails = clsDataAccessFunctions.AddData(lsSQL.ToString(), "NT_TaxClearanceDetails", "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lblnIsTransStarted, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnIsTransStarted, "TCDataSource")
            CreateNTTaxCertificateDetails = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "CreateNTTaxCertificateDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the detail rows matching the filters, with each -1 leaving its filter off. UtaraNo
    ''' comes from a subquery on NT_ExtractDetails and reads 0 where no extract detail matches. On
    ''' an exception, logs and returns Nothing.
    ''' </summary>
    Public Function GetNTTaxCertificateDetailsByID(ByVal plProposalId As Long, Optional ByVal plCertificateID As Long = -1, Optional ByVal plClearanceDetailID As Long = -1, Optional ByVal plExtractDetailID As Long = -1, Optional ByVal plOwnerDetailID As Long = -1, Optional ByVal piDocType As Integer = 1) As DataTable

        Dim lsSQL As New System.Text.StringBuilder
        Dim ldtTCDetails As DataTable

        Try
            lsSQL.Append("SELECT ClearanceDetailID, CertificateID,").Append("OutwardNo, OutwardDate, ExtractDetailID, ValidTillDate , DocType , isnull((select UtaraNo from NT_ExtractDetails where                          NT_ExtractDetails.ExtractDetailID = NT_TaxClearanceDetails.ExtractDetailID),0) as UtaraNo  ") _
                                         .Append("FROM NT_TaxClearanceDetails ") _
                                         .Append("WHERE 1 = 1 ")

            If (plCertificateID <> -1) Then lsSQL.Append(" AND CertificateID = ").Append(plCertificateID)
            If (plClearanceDetailID <> -1) Then lsSQL.Append(" AND ClearanceDetailID = ").Append(plClearanceDetailID)
            If (plExtractDetailID <> -1) Then lsSQL.Append(" AND ExtractDetailID = ").Append(plExtractDetailID)
            If (plOwnerDetailID <> -1) Then lsSQL.Append(" AND OwnerDetailID = ").Append(plOwnerDetailID)

            ' Not optional: a call without piDocType only sees DocType 1 rows.
            lsSQL.Append(" AND DocType = ").Append(piDocType)

            ldtTCDetails = clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return ldtTCDetails
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "GetNTTaxCertificateDetailsByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites one detail's fields. The WHERE needs both the held certificate ID and the given
    ''' detail ID, so a detail belonging to another certificate is left untouched. DocType is not
    ''' changed here.
    ''' </summary>
    Public Function UpdateNTTaxCertificateDetails(ByVal ClearanceDetailID As Long, ByVal OwnerDetailID As String, ByVal ExtractDetailID As Long, ByVal OutwardNo As String, ByVal OutwardDate As Date, ByVal ValidTillDate As Date)

        Dim lsSQL As New System.Text.StringBuilder
        Dim lblnIsTransSuccess As Boolean
        Try
            lsSQL.Append("UPDATE NT_TaxClearanceDetails ")

            lsSQL.Append("SET OutwardNo = ").Append(clsFunctions.GetQuote(OutwardNo, False) & ", ")
            lsSQL.Append("OwnerDetailID = ").Append(clsFunctions.GetQuote(OwnerDetailID, False) & ", ")
            lsSQL.Append("ExtractDetailID = ").Append(ExtractDetailID & ", ")
            lsSQL.Append("OutwardDate = ").Append(clsFunctions.GetQuote(OutwardDate, False) & ", ")
            lsSQL.Append("ValidTillDate = ").Append(clsFunctions.GetQuote(ValidTillDate, False))

            lsSQL.Append(" WHERE CertificateID = ").Append(mlCertificateID)
            lsSQL.Append(" AND ClearanceDetailID = ").Append(ClearanceDetailID)

            lblnIsTransSuccess = clsDataAccessFunctions.BeginTrans("TCDataSource")
            clsDataAccessFunctions.UpdateData(lsSQL.ToString(), "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lblnIsTransSuccess, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnIsTransSuccess, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "UpdateNTTaxCertificateDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists every owner of the matching extract details together with its clearance detail, if
    ''' any. The inner join keeps only details that have owners. The left join on OwnerDetailID
    ''' keeps owners with no clearance row and fills its columns with '', 01/01/1900 or 0. Filtering
    ''' on certificate or clearance detail ID drops those unmatched owners because their C columns
    ''' are NULL; for example, plCertificateID = 5 returns only owners already cleared under
    ''' certificate 5.
    ''' </summary>
    Public Function GetNTTaxCertificateOwnerDetailsByID(Optional ByVal plExtractID As Long = -1, Optional ByVal plProposalID As Long = -1,
                                                             Optional ByVal plExtractDetailID As Long = -1, Optional ByVal plOwnerDetailID As Long = -1, Optional ByVal plCertificateID As Long = -1, Optional ByVal plClearanceDetailID As Long = -1) As DataTable

        Dim lsSQL As New System.Text.StringBuilder
        Dim ldtTCDetails As DataTable

        Try
            ' E.ExtractDetailID = E.ExtractDetailID is the always-true base that the optional
            ' filters below are appended to.
            lsSQL.Append("SELECT E.UtaraNo, E.AreaDivision,").Append("O.OwnerName, isnull(C.OutwardNo,'') as OutwardNo ,  isnull(C.OutwardDate,'01/01/1900') as OutwardDate ,").Append(" isnull(C.ValidTillDate,'01/01/1900') as ValidTillDate ,").Append("E.ExtractID, E.ProposalID, E.ExtractDetailID,").Append("O.OwnerDetailID, isnull(C.CertificateID,0) as CertificateID , isnull(C.ClearanceDetailID,0) as ClearanceDetailID ").Append("FROM NT_ExtractDetails AS E INNER JOIN ").Append("NT_ExtrctOwnerDetails AS O ON ").Append("E.ExtractDetailID = O.ExtractDetailID LEFT OUTER JOIN ").Append("NT_TaxClearanceDetails C ON ").Append("O.OwnerDetailID = C.OwnerDetailID ").Append("WHERE E.ExtractDetailID = E.ExtractDetailID")

            If (plExtractID <> -1) Then lsSQL.Append(" AND E.ExtractID = ").Append(plExtractID)
            If (plProposalID <> -1) Then lsSQL.Append(" AND E.ProposalID = ").Append(plProposalID)
            If (plExtractDetailID <> -1) Then lsSQL.Append(" AND E.ExtractDetailID = ").Append(plExtractDetailID)
            If (plOwnerDetailID <> -1) Then lsSQL.Append(" AND O.OwnerDetailID = ").Append(plOwnerDetailID)
            If (plCertificateID <> -1) Then lsSQL.Append(" AND C.CertificateID = ").Append(plCertificateID)
            If (plClearanceDetailID <> -1) Then lsSQL.Append(" AND C.ClearanceDetailID = ").Append(plClearanceDetailID)

            ldtTCDetails = clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return ldtTCDetails
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxCertificate", "GetNTTaxCertificateDetailsByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the owner table for one proposal and returns it; miDoc 1 reads extract details and
    ''' any other value reads property cards. On an exception it logs and returns Nothing. Each
    ''' source record yields rows by its AreaDivision. Division 2 gives one row per owner, and 1
    ''' gives AreaGroupCount rows that each list all owners. Division 3 gives one row per group
    ''' number from 1 to AreaGroupCount, listing only owners whose OwnerGroupNo matches. Other
    ''' divisions give no rows.
    ''' </summary>
    Public Function GetOwnersFrom712PRC(ByVal plProposalID As Long, Optional ByVal miDoc As Integer = 1) As DataTable
        Try

            ayOwnerTable = New DataTable
            ayOwnerTable.Columns.Add("ExtractDetailsID", Type.GetType("System.String"))
            ayOwnerTable.Columns.Add("ExtractID", Type.GetType("System.String"))
            ayOwnerTable.Columns.Add("OwnerNames", Type.GetType("System.String"))
            ayOwnerTable.Columns.Add("OwnerIDs", Type.GetType("System.String"))
            ayOwnerTable.Columns.Add("AreaDivision", Type.GetType("System.String"))
            ayOwnerTable.Columns.Add("DocType", Type.GetType("System.String"))
            Dim ldtExtractDetails As DataTable
            Dim ldtOwnerDetails As DataTable
            Dim i, j, iNoOfSubOwners As Integer
            Dim liUtaraNo, lAreaDivision As Integer
            Dim llExtractDetailID As Long
            Dim lsOwnerNames, lsOwnerIDs As String
            Dim lobjExtracts As NTExtract
            If miDoc = 1 Then 'Section C extract Owner Details
                lobjExtracts = New NTExtract
                ldtExtractDetails = lobjExtracts.GetNTExtractDetailsByID(-1, -1, plProposalID, -1, -1, "ExtractID,UtaraNo ", False)
                For i = 0 To ldtExtractDetails.Rows.Count - 1
                    With ldtExtractDetails.Rows(i)
                        llExtractDetailID = .Item("ExtractDetailID")
                        lAreaDivision = .Item("AreaDivision")
                        ' The UtaraNo goes into the table's ExtractID column, and the
                        ' ExtractDetailsID column gets the extract detail ID.
                        liUtaraNo = .Item("UtaraNo")
                        ldtOwnerDetails = lobjExtracts.GetNTExtractOwnershipDetailsByID(-1, llExtractDetailID, -1, plProposalID)
                        lsOwnerNames = "" : lsOwnerIDs = ""
                        ' Division 2: each owner gets its own row with name and ID as they stand,
                        ' with no commas to trim.
                        If lAreaDivision = 2 Then
                            For j = 0 To ldtOwnerDetails.Rows.Count - 1
                                With ldtOwnerDetails.Rows(j)
                                    lsOwnerNames = .Item("OwnerName")
                                    lsOwnerIDs = .Item("OwnerDetailID")
                                End With
                                addRowToOwnerTable(llExtractDetailID, liUtaraNo, lsOwnerNames, lsOwnerIDs, lAreaDivision, "1")
                            Next
                        End If
                        ' Runs for every division, but for 2 the Select matches nothing and the If
                        ' below skips the add, so only divisions 1 and 3 add rows here. An
                        ' AreaGroupCount of 0 skips the loop entirely.
                        For iNoOfSubOwners = 1 To .Item("AreaGroupCount")
                            lsOwnerNames = "" : lsOwnerIDs = ""
                            For j = 0 To ldtOwnerDetails.Rows.Count - 1
                                With ldtOwnerDetails.Rows(j)
                                    Select Case lAreaDivision
                                        Case 1
                                            lsOwnerNames = lsOwnerNames & .Item("OwnerName") & ","
                                            lsOwnerIDs = lsOwnerIDs & .Item("OwnerDetailID") & ","
                                        Case 3
                                            ' Example for division 3 with AreaGroupCount 2 and
                                            ' owners A (group 1), B (group 2) and C (group 1).
                                            ' Pass 1 builds "A,C," and pass 2 builds "B,", which
                                            ' are added as "A,C" and "B".
                                            If iNoOfSubOwners = .Item("OwnerGroupNo") Then
                                                lsOwnerNames = lsOwnerNames & .Item("OwnerName") & ","
                                                lsOwnerIDs = lsOwnerIDs & .Item("OwnerDetailID") & ","
                                            End If
                                    End Select
                                End With
                            Next
                            ' For division 1 every pass adds the same full list; owners A and B
                            ' with AreaGroupCount 2 give two rows of "A,B". In division 3, a group
                            ' with no matching owners still adds a row with empty names and IDs.
                            If lAreaDivision = 1 Or lAreaDivision = 3 Then
                                addRowToOwnerTable(llExtractDetailID, liUtaraNo, lsOwnerNames, lsOwnerIDs, lAreaDivision, "1")
                            End If
                        Next
                    End With
                Next
            Else 'Section D- Property Card
                Dim lobjPropCards As NTPropertyCard
                lobjPropCards = New NTPropertyCard
                Dim ldtCards, ldtCardOwners As DataTable
                ldtCards = lobjPropCards.GetNTPropertyCardDetailsByID(-1, -1, plProposalID, -1, -1, "CardID,CardNo ", False)

                For i = 0 To ldtCards.Rows.Count - 1
                    With ldtCards.Rows(i)
                        ' The card detail ID and CardNo fill the same columns that the extract
                        ' detail ID and UtaraNo fill above, so callers read both sources alike;
                        ' DocType "2" marks card rows.
                        llExtractDetailID = .Item("CardDetailID")
                        lAreaDivision = .Item("AreaDivision")
                        liUtaraNo = .Item("CardNo")
                        ldtCardOwners = lobjPropCards.GetNTPropertyCardOwnershipDetailsByID(-1, llExtractDetailID, -1, plProposalID)
                        lsOwnerNames = "" : lsOwnerIDs = ""
                        If lAreaDivision = 2 Then
                            For j = 0 To ldtCardOwners.Rows.Count - 1
                                With ldtCardOwners.Rows(j)
                                    lsOwnerNames = .Item("OwnerName")
                                    lsOwnerIDs = .Item("OwnerDetailID")
                                End With
                                addRowToOwnerTable(llExtractDetailID, liUtaraNo, lsOwnerNames, lsOwnerIDs, lAreaDivision, "2")
                            Next
                        End If
                        For iNoOfSubOwners = 1 To .Item("AreaGroupCount")
                            lsOwnerNames = "" : lsOwnerIDs = ""
                            For j = 0 To ldtCardOwners.Rows.Count - 1
                                With ldtCardOwners.Rows(j)
                                    Select Case lAreaDivision
                                        Case 1
                                            lsOwnerNames = lsOwnerNames & .Item("OwnerName") & ","
                                            lsOwnerIDs = lsOwnerIDs & .Item("OwnerDetailID") & ","
                                        Case 3
                                            If iNoOfSubOwners = .Item("OwnerGroupNo") Then
                                                lsOwnerNames = lsOwnerNames & .Item("OwnerName") & ","
                                                lsOwnerIDs = lsOwnerIDs & .Item("OwnerDetailID") & ","
                                            End If
                                    End Select
                                End With
                            Next
                            If lAreaDivision = 1 Or lAreaDivision = 3 Then
                                addRowToOwnerTable(llExtractDetailID, liUtaraNo, lsOwnerNames, lsOwnerIDs, lAreaDivision, "2")
                            End If
                        Next
                    End With
                Next
            End If

            Return ayOwnerTable
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTTaxClearance", "GetOwnersFrom712PRC", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Appends one row to the owner table built by GetOwnersFrom712PRC; if called before that table
    ''' exists, the NewRow call throws a null reference exception. Trailing commas left by the list
    ''' building are trimmed. AcceptChanges marks the row Unchanged, so the returned table carries
    ''' no pending additions.
    ''' </summary>
    Friend Function addRowToOwnerTable(ByVal msExtractDetailsID As String, ByVal psExtractID As String, _
                             ByVal psOwnerNames As String, ByVal psOwnerIDs As String, ByVal psAreaDivision As String, ByVal psDocType As String)
        Dim ayRow As DataRow = ayOwnerTable.NewRow
        With ayRow
            .BeginEdit()
            .Item("ExtractDetailsID") = msExtractDetailsID
            .Item("ExtractID") = psExtractID
            .Item("OwnerNames") = psOwnerNames.TrimEnd(","c)
            .Item("OwnerIDs") = psOwnerIDs.TrimEnd(","c)
            .Item("AreaDivision") = psAreaDivision
            .Item("DocType") = psDocType
            .EndEdit()
        End With
        ayOwnerTable.Rows.Add(ayRow)
        ayRow.AcceptChanges()
    End Function

End Class
