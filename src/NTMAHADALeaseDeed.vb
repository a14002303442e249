' Holds one lease deed record for a proposal and reads and writes it in the NT_MAHADALeaseDeed
' table. Save inserts when MahadaID is zero and otherwise updates the row with that ID. The insert
' keeps the ID returned by AddData, so a second Save on the same object updates.
' GetNTMAHADALeaseDeedByID builds a new instance from the first matching row through
' Initialise_NTMAHADALeaseDeed. Writes run in a transaction on TCDataSource and are rolled back
' and logged on error instead of raised.
Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class NTMAHADALeaseDeed

    Private mlProposalID As Long
    ''' <summary>
    ''' Zero marks an unsaved record; Save uses it to pick insert or update.
    ''' </summary>
    Private mlMahadaID As Long
    Private mdtLeaseEndDate As DateTime
    Private msMahadaRemark As String

    Public Sub New()
        mlProposalID = 0
        mlMahadaID = 0
        ' The remark is not set here, so it stays Nothing until assigned; the end date starts at a
        ' fixed default that is written as it is if never changed.
        mdtLeaseEndDate = #1/1/1900#
    End Sub

    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal myProposalID As Long)
            mlProposalID = myProposalID
        End Set
    End Property


    Public Property MahadaID() As Long
        Get
            MahadaID = mlMahadaID
        End Get
        Set(ByVal myMahadaID As Long)
            mlMahadaID = myMahadaID
        End Set
    End Property

    Public Property LeaseEndDate() As DateTime
        Get
            LeaseEndDate = mdtLeaseEndDate
        End Get
        Set(ByVal myLeaseEndDate As DateTime)
            mdtLeaseEndDate = myLeaseEndDate
        End Set
    End Property

    Public Property MahadaRemark() As String
        Get
            MahadaRemark = msMahadaRemark
        End Get
        Set(ByVal myMahadaRemark As String)
            msMahadaRemark = myMahadaRemark
        End Set
    End Property
    Private Function CreateNTMAHADALeaseDeed() As Long

        Dim lsSQL As New StringBuilder()
        Dim llNTMAHADALeaseDeedID As Long
        Dim lblnIsTransStarted As Boolean

        Try

            ' MahadaID is left out of the insert because its value comes back from AddData; the
            ' date and remark both go through GetQuote, while the proposal ID goes in bare.
            lsSQL.Append("Insert into NT_MAHADALeaseDeed").Append("(ProposalID, LeaseEndDate,").Append("MahadaRemark) ").Append("Values (").Append(mlProposalID & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(mdtLeaseEndDate, False) & ", ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msMahadaRemark, False) & ")")

            lblnIsTransStarted = BeginTrans("TCDataSource")

            ' Assigned before the commit, so if CommitTrans throws, the catch below clears it
            ' again.
            mlMahadaID = AddData(lsSQL.ToString, "NT_MAHADALeaseDeed", "TCDataSource", Nothing)
            llNTMAHADALeaseDeedID = mlMahadaID

            CommitTrans(lblnIsTransStarted, "TCDataSource")

        Catch ex As Exception
            RollBackTrans(lblnIsTransStarted, "TCDataSource")
            llNTMAHADALeaseDeedID = 0
            ' Clearing the ID keeps the object on the insert path for a retry, and the declared
            ' Long return makes the caller see 0.
            mlMahadaID = 0

            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentAgreement", "CreateNTMAHADALeaseDeed", ex.Message)
        End Try

        Return llNTMAHADALeaseDeedID

    End Function


    Public Function GetNTMAHADALeaseDeedByID(ByVal plProposalID As Long, Optional ByVal plMahadaID As Long = 0)
        Dim lsSQL As New StringBuilder()
        Dim ldtNTMAHADALeaseDeedInfo As DataTable
        Dim lobjNTMAHADALeaseDeed As NTMAHADALeaseDeed

        Try
            lsSQL.Append("Select ProposalID, MahadaID,").Append("LeaseEndDate, MahadaRemark").Append(" FROM NT_MAHADALeaseDeed").Append(" WHERE proposalid = ").Append(plProposalID)

            ' A nonzero MahadaID narrows the query; with 0 every deed for the proposal is read and
            ' only the first row is kept.
            If plMahadaID Then
                lsSQL.Append(" AND MahadaID = ").Append(plMahadaID)
            End If

            ldtNTMAHADALeaseDeedInfo = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            lobjNTMAHADALeaseDeed = New NTMAHADALeaseDeed()
            ' With no match, the result carries only the proposal ID and MahadaID 0, so Save on it
            ' inserts.
            lobjNTMAHADALeaseDeed.ProposalID = plProposalID

            If ldtNTMAHADALeaseDeedInfo.Rows.Count Then
                Initialise_NTMAHADALeaseDeed(lobjNTMAHADALeaseDeed, ldtNTMAHADALeaseDeedInfo.Rows(0))
            End If

            GetNTMAHADALeaseDeedByID = lobjNTMAHADALeaseDeed

        Catch ex As Exception
            ' Any error, including a DBNull column reaching CLng, CDate or CStr, leaves the return
            ' unassigned, so the caller gets Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_MAHADALeaseDeed", "GetNT_MAHADALeaseDeedByID", ex.Message)
        End Try
    End Function

    Private Sub Initialise_NTMAHADALeaseDeed(ByRef pyNTMAHADALeaseDeed As NTMAHADALeaseDeed, _
                                     ByVal pdtNTMAHADALeaseDeed As DataRow)
        With pyNTMAHADALeaseDeed
            .ProposalID = CLng(pdtNTMAHADALeaseDeed("ProposalID"))
            .MahadaID = CLng(pdtNTMAHADALeaseDeed("MahadaID"))
            .LeaseEndDate = CDate(pdtNTMAHADALeaseDeed("LeaseEndDate"))
            .MahadaRemark = CStr(pdtNTMAHADALeaseDeed("MahadaRemark"))
        End With
    End Sub

    Private Function UpdateNTMAHADALeaseDeed()
        Dim lblnIsTransStarted As Boolean
        Dim lsSQL As New StringBuilder()

        Try

            ' All three data columns are overwritten from the fields, keyed on MahadaID.
            lsSQL.Append("update NT_MAHADALeaseDeed ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("LeaseEndDate = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(mdtLeaseEndDate, False) & ", ").Append("MahadaRemark = ").Append(RALNETEC.DataAccess.clsFunctions.GetQuote(msMahadaRemark, False)).Append(" WHERE MahadaID = ").Append(mlMahadaID)

            lblnIsTransStarted = BeginTrans("TCDataSource")

            UpdateNTMAHADALeaseDeed = UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lblnIsTransStarted, "TCDataSource")

        Catch ex As Exception
            ' The return stays unassigned on failure, so Save yields Nothing here rather than an
            ' UpdateData result.
            RollBackTrans(lblnIsTransStarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_MAHADALeaseDeed", "UpdateNTMAHADALeaseDeed", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Gives the new ID or 0 on the insert path, or the UpdateData result or Nothing on the update
    ''' path; the result is an Object, so callers cannot tell the paths apart by type alone.
    ''' </summary>
    Public Function Save()

        If mlMahadaID > 0 Then
            Save = UpdateNTMAHADALeaseDeed()
        Else
            Save = CreateNTMAHADALeaseDeed()
        End If

    End Function
End Class
