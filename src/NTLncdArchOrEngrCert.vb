' Holds one architect-or-engineer registration for a proposal and copies it to and from the
' NT_ArchOrLERegistration table. Save picks insert or update by whether RegistrationID is above
' zero. A fresh object therefore inserts and keeps the ID it gets back, and later Save calls
' update that row. GetNTRegistrationByID reads by proposal, and optionally by registration, into a
' new instance through Initialise_NTRegistration, leaving the instance it is called on unchanged.
' Writes run in a transaction on TCDataSource, and failures are rolled back and logged rather than
' thrown.
Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class NTLncdArchOrEngrCert
    ''' <summary>
    ''' Zero means not yet saved: Save relies on it to choose insert over update, and
    ''' CreateNTRegistration puts it back to zero on failure.
    ''' </summary>
    Private mlRegistrationID As Long
    Private mlProposalID As Long
    Private mlArchOrEngrID As Long
    Private mbArchOrEngrSelected As Byte
    Private msRegistrationRemarks As String

    Public Sub New()
        mlRegistrationID = 0
        mlProposalID = 0
        mlArchOrEngrID = 0
        mbArchOrEngrSelected = 0
        msRegistrationRemarks = ""
    End Sub

    Public Property RegistrationID() As Long
        Get
            RegistrationID = mlRegistrationID
        End Get
        Set(ByVal myRegistrationID As Long)
            mlRegistrationID = myRegistrationID
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal myProposalID As Long)
            mlProposalID = myProposalID
        End Set
    End Property

    Public Property ArchitectOrEngineerID() As Long
        Get
            ArchitectOrEngineerID = mlArchOrEngrID
        End Get
        Set(ByVal myArchOrEngrID As Long)
            mlArchOrEngrID = myArchOrEngrID
        End Set
    End Property

    Public Property ArchitectOrEngineerSelected() As Byte
        Get
            ArchitectOrEngineerSelected = mbArchOrEngrSelected
        End Get
        Set(ByVal myArchOrEngrSelected As Byte)
            mbArchOrEngrSelected = myArchOrEngrSelected
        End Set
    End Property

    Public Property RegistrationRemarks() As String
        Get
            RegistrationRemarks = msRegistrationRemarks
        End Get
        Set(ByVal myRegistrationRemarks As String)
            msRegistrationRemarks = myRegistrationRemarks
        End Set
    End Property


    ' This Function Creates NTRegistration record from given Proposal
    Private Function CreateNTRegistration()

        Dim lsSQL As New StringBuilder()
        Dim lblnIsTransStarted As Boolean
        Try
            ' Values are pasted into the SQL text from the fields as they stand now: numbers go in
            ' bare and only the remarks pass through GetQuote. RegistrationID is left out because
            ' it comes back from AddData.
            lsSQL.Append("INSERT INTO NT_ArchOrLERegistration ").Append("(ProposalID, ArchOrEngrSelected,").Append("ArchOrEngrID, RegistrationRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(mbArchOrEngrSelected & ", ").Append(mlArchOrEngrID & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msRegistrationRemarks, False) & ")")

            ' The flag from BeginTrans is handed to both CommitTrans and RollBackTrans; it is
            ' still False if the failure comes before this call.
            lblnIsTransStarted = BeginTrans("TCDataSource")

            ' Example: a new object saved once gets, say, 57 back from AddData; RegistrationID
            ' becomes 57 and the next Save takes the update path with WHERE RegistrationID = 57.
            mlRegistrationID = AddData(lsSQL.ToString, "NT_ArchOrLERegistration", "TCDataSource", Nothing)
            CreateNTRegistration = mlRegistrationID

            CommitTrans(lblnIsTransStarted, "TCDataSource")

        Catch ex As Exception
            RollBackTrans(lblnIsTransStarted, "TCDataSource")
            CreateNTRegistration = 0
            ' Resetting to zero keeps the object on the insert path, so a later Save tries the
            ' insert again instead of updating a row that was never committed.
            mlRegistrationID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLncdArchOrEngrCert", "CreateNTRegistration", ex.Message)
        End Try

    End Function

    ' This function used for getting Values for NTRegistration
    Public Function GetNTRegistrationByID(ByVal plProposalID As Long, Optional ByVal plRegistrationID As Long = 0)

        Dim lobjNTRegistration As NTLncdArchOrEngrCert
        Dim lsSQL As New StringBuilder()
        Dim ldtNTRegistrationInfo As DataTable

        Try
            lsSQL.Append("SELECT RegistrationID, ProposalID,").Append("ArchOrEngrSelected, ArchOrEngrID,").Append("RegistrationRemarks ").Append(" FROM NT_ArchOrLERegistration").Append(" WHERE ProposalID = " & plProposalID)

            ' A Long used as a condition is true when nonzero, so the default 0 reads every
            ' registration for the proposal, and only the first returned row is used.
            If plRegistrationID Then
                lsSQL.Append(" AND RegistrationID = ").Append(plRegistrationID)
            End If


            ldtNTRegistrationInfo = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            lobjNTRegistration = New NTLncdArchOrEngrCert()
            ' If no row matches, the caller still gets an object with only the proposal ID and
            ' RegistrationID 0, so saving it inserts.
            lobjNTRegistration.ProposalID = plProposalID

            If ldtNTRegistrationInfo.Rows.Count Then
                Initialise_NTRegistration(lobjNTRegistration, ldtNTRegistrationInfo.Rows(0))
            End If


            GetNTRegistrationByID = lobjNTRegistration
        Catch ex As Exception
            ' On failure the return value is never assigned and the caller receives Nothing; this
            ' includes a DBNull in any column, since CLng, CByte and CStr throw on it inside
            ' Initialise_NTRegistration.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLncdArchOrEngrCert", "GetNTRegistrationByID", ex.Message)
        End Try
    End Function


    Private Sub Initialise_NTRegistration(ByRef pyNTRegistration As NTLncdArchOrEngrCert, _
                                       ByVal pdtNTRegistration As DataRow)
        ' Copies every column of the row onto the target, replacing the proposal ID set by the
        ' caller with the stored one.
        With pyNTRegistration
            .RegistrationID = CLng(pdtNTRegistration("RegistrationID"))
            .ProposalID = CLng(pdtNTRegistration("ProposalID"))
            .ArchitectOrEngineerSelected = CByte(pdtNTRegistration("ArchOrEngrSelected"))
            .ArchitectOrEngineerID = CLng(pdtNTRegistration("ArchOrEngrID"))
            .RegistrationRemarks = CStr(pdtNTRegistration("RegistrationRemarks"))
        End With
    End Sub

    ' it will update the NTRegistration
    Private Function UpdateNTRegistration()

        Dim lblnIsTransStarted As Boolean
        Dim lsSQL As New StringBuilder()

        Try
            ' Rewrites all four data columns from the fields, keyed on RegistrationID, so a field
            ' never set on this object overwrites the stored value with its default.
            lsSQL.Append("UPDATE NT_ArchOrLERegistration ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("ArchOrEngrSelected = ").Append(mbArchOrEngrSelected & ", ").Append("ArchOrEngrID = ").Append(mlArchOrEngrID & ", ").Append("RegistrationRemarks = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msRegistrationRemarks, False)).Append(" WHERE RegistrationID  = ").Append(mlRegistrationID)

            lblnIsTransStarted = BeginTrans("TCDataSource")
            UpdateNTRegistration = UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lblnIsTransStarted, "TCDataSource")

        Catch ex As Exception
            ' Unlike the insert path, no return value is set here, so Save gives back Nothing
            ' after a failed update while the ID is kept.
            RollBackTrans(lblnIsTransStarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLncdArchOrEngrCert", "UpdateNTRegistration", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Gives the new ID or 0 on the insert path, or whatever UpdateData returns on the update path;
    ''' with no declared type the result is an Object.
    ''' </summary>
    Public Function Save()
        If mlRegistrationID > 0 Then
            Save = UpdateNTRegistration()
        Else
            Save = CreateNTRegistration()
        End If
    End Function

End Class
