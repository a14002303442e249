Imports System.Text
Imports RALNETEC.DataAccess

''' <summary>
''' A land-record mutation head (NT_FerfarHead) for one proposal, plus its detail lines
''' (NT_FerfarDetails) linked by FerfarID.
''' </summary>
Public Class NTFerfar
    Private mlProposalID As Long = 0
    Private mlFerfarID As Long = 0
    Private mlNoOfFerfar As Long = 0
    Private msFerfarRemarks As String = ""

    ''' <summary>
    ''' Gets or sets the NT Ferfar ID.
    ''' </summary>
    ''' <value>The NT Ferfar ID.</value>
    Public Property FerfarID() As Long
        Get
            Return mlFerfarID
        End Get
        Set(ByVal value As Long)
            mlFerfarID = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the proposal ID of the NT Ferfar.
    ''' </summary>
    ''' <value>The Proposal ID of the NT Ferfar.</value>
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal value As Long)
            mlProposalID = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the  no of Ferfar with in the NT ferfar.
    ''' </summary>
    ''' <value>The NT Ferfar No.</value>
    Public Property NoOfFerfar() As Long
        Get
            Return mlNoOfFerfar
        End Get
        Set(ByVal value As Long)
            mlNoOfFerfar = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the remarks.
    ''' </summary>
    ''' <value>The NT Ferfar Remarks.</value>
    Public Property FerfarRemarks() As String
        Get
            Return msFerfarRemarks
        End Get
        Set(ByVal value As String)
            msFerfarRemarks = value
        End Set
    End Property

    ''' <summary>
    ''' Inserts the Ferfar Information.
    ''' </summary>
    ''' <returns>The ID of the NT Ferfar head.</returns>
    Private Function CreateNTFerfarHead() As Long
        Dim lsSQL As New StringBuilder
        Dim llNewTrans As Boolean

        Try
            lsSQL.Append("INSERT INTO NT_FerfarHead").Append("(ProposalID, NoOfFerfar,").Append("FerfarRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(mlNoOfFerfar & ", ").Append(clsFunctions.GetQuote(msFerfarRemarks) & ")")
            ' The flag from BeginTrans is passed back to CommitTrans or RollBackTrans with
            ' "DataSource"; keep these calls paired.
            llNewTrans = clsDataAccessFunctions.BeginTrans()
            mlFerfarID = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_FerfarHead")
            CreateNTFerfarHead = mlFerfarID
            clsDataAccessFunctions.CommitTrans(llNewTrans, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(llNewTrans, "DataSource")
            ' Resetting FerfarID to 0 makes the next Save try an insert again instead of an
            ' update.
            CreateNTFerfarHead = 0
            mlFerfarID = 0
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NTFerfar", "CreateNTFerfarHead", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gets the details of NT Ferfar head by ID.
    ''' </summary>
    ''' <param name="plProposalID">The Proposal ID of the NT Ferfar.</param>
    ''' <param name="plFerfarID">The Ferfar ID of the NT Ferfar Head.</param>
    ''' <returns>The NT Ferfar head.</returns>
    Public Function GetNTFerfarHeadByID(Optional ByVal plProposalID As Long = -1, Optional ByVal plFerfarID As Long = -1)
        Dim lsSQL As New StringBuilder
        Dim ldtNTFerfarHead As DataTable
        Dim lyNTFerfarHead As NTFerfar

        Try
            ' "FerfarID = FerfarID" holds for every row with a non-null FerfarID, so each optional
            ' filter can simply be appended with AND.
            lsSQL.Append("SELECT FerfarID, ProposalID,").Append("NoOfFerfar, FerfarRemarks ").Append("FROM NT_FerfarHead ").Append("WHERE FerfarID = FerfarID")
            If plFerfarID <> -1 Then lsSQL.Append(" AND FerfarID = ").Append(plFerfarID)
            If plProposalID <> -1 Then lsSQL.Append(" AND ProposalID = ").Append(plProposalID)

            ldtNTFerfarHead = clsDataAccessFunctions.GetData(lsSQL.ToString).Tables(0)
            lyNTFerfarHead = New NTFerfar
            ' Set before the lookup so the returned object carries the requested proposal even
            ' when no head exists. It stays -1 if none was given.
            lyNTFerfarHead.ProposalID = plProposalID
            If ldtNTFerfarHead.Rows.Count <> 0 Then
                ' Only the first matching row is taken, and no ORDER BY fixes which one.
                Initialise_NTFerfarHead(lyNTFerfarHead, ldtNTFerfarHead.Rows(0))
            End If
            GetNTFerfarHeadByID = lyNTFerfarHead
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NTFerfar", "GetNTFerfarHeadByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Initializes the NT Ferfar data from data row.
    ''' </summary>
    ''' <param name="pyNTFerfar">The result set of NT Ferfar.</param>
    ''' <param name="pdtNTFerfar">Initializes the data row.</param>
    Private Sub Initialise_NTFerfarHead(ByRef pyNTFerfar As NTFerfar, ByVal pdtNTFerfar As DataRow)
        With pyNTFerfar
            .FerfarID = pdtNTFerfar.Item("FerfarID")
            .ProposalID = pdtNTFerfar.Item("ProposalID")
            .NoOfFerfar = pdtNTFerfar.Item("NoOfFerfar")
            .FerfarRemarks = pdtNTFerfar.Item("FerfarRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Updates the NT Ferfar head.
    ''' </summary>
    ''' <returns>The result of the update.</returns>
    Private Function UpdateNTFerfarHead()
        Dim lsSQL As New StringBuilder
        Dim llNewTrans As Boolean

        Try
            lsSQL.Append("UPDATE NT_FerfarHead ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("NoOfFerfar = ").Append(mlNoOfFerfar & ", ").Append("FerfarRemarks = ").Append(clsFunctions.GetQuote(msFerfarRemarks)).Append(" WHERE FerfarID = ").Append(mlFerfarID)
            llNewTrans = clsDataAccessFunctions.BeginTrans()
            UpdateNTFerfarHead = clsDataAccessFunctions.UpdateData(lsSQL.ToString)
            clsDataAccessFunctions.CommitTrans(llNewTrans, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(llNewTrans, "DataSource")
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NTFerfar", "UpdateNTFerfarHead", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Saves the NT Ferfar Head information.
    ''' </summary>
    ''' <returns>The result of the update, or the ID of the new NT Ferfar Head.</returns>
    Public Function Save()
        ' A FerfarID above 0 means the head already exists. Zero or below inserts a new one. For
        ' example, after an insert returns 57, the next Save updates head 57.
        If mlFerfarID > 0 Then
            Save = UpdateNTFerfarHead()
        Else
            Save = CreateNTFerfarHead()
        End If
    End Function

    ''' <summary>
    ''' Inserts the Ferfar Information.
    ''' </summary>
    ''' <returns>The ID of the NT Ferfar Details.</returns>
    Public Function CreateNTFerfarDetails(ByVal FerfarDetails As String) As Long
        Dim lsSQL As New StringBuilder
        Dim llNewTrans As Boolean

        Try
            lsSQL.Append("INSERT INTO NT_FerfarDetails").Append("(FerfarID, FerfarDetails) ").Append("VALUES (").Append(mlFerfarID & ", ").Append(clsFunctions.GetQuote(FerfarDetails) & ")")
            llNewTrans = clsDataAccessFunctions.BeginTrans()
            CreateNTFerfarDetails = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_FerfarDetails")
            clsDataAccessFunctions.CommitTrans(llNewTrans, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(llNewTrans, "DataSource")
            CreateNTFerfarDetails = 0
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NTFerfar", "CreateNTFerfarDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gets the Ferfar Details by Ferfar ID.
    ''' </summary>
    ''' <param name="plFerfarID">The ID of the NT Ferfar Head.</param>
    ''' <returns>NT Ferfar Details information.</returns>
    Public Function GetNTFerfarDetailsByID(Optional ByVal plFerfarID As Long = -1, Optional ByVal plFerfarDetailID As Long = -1) As DataTable
        Dim lsSQL As New StringBuilder
        Dim ldtNTFerfarDetails As DataTable

        Try
            ' The always-true condition lets the optional filters be appended with AND. No ORDER
            ' BY is given, so the row order is not fixed by this query.
            lsSQL.Append("SELECT FerfarDetailID, FerfarID, FerfarDetails ").Append("FROM NT_FerfarDetails ").Append("WHERE FerfarDetailID = FerfarDetailID")
            If plFerfarDetailID <> -1 Then lsSQL.Append(" AND FerfarDetailID = ").Append(plFerfarDetailID)
            If plFerfarID <> -1 Then lsSQL.Append(" AND FerfarID = ").Append(plFerfarID)
            ldtNTFerfarDetails = clsDataAccessFunctions.GetData(lsSQL.ToString).Tables(0)
            GetNTFerfarDetailsByID = ldtNTFerfarDetails
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NTFerfar", "GetNTFerfarDetailsByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Updates the NT Ferfar details.
    ''' </summary>
    Public Function UpdateNTFerfarDetails(ByVal FerfarDetailID As Long, ByVal FerfarDetails As String)
        Dim lsSQL As New StringBuilder
        Dim llNewTrans As Boolean

        Try
            lsSQL.Append("UPDATE NT_FerfarDetails ").Append("SET FerfarDetails = ").Append(clsFunctions.GetQuote(FerfarDetails)).Append(" WHERE FerfarID = ").Append(mlFerfarID).Append(" AND FerfarDetailID = ").Append(FerfarDetailID)
            llNewTrans = clsDataAccessFunctions.BeginTrans()
            UpdateNTFerfarDetails = clsDataAccessFunctions.UpdateData(lsSQL.ToString)
            clsDataAccessFunctions.CommitTrans(llNewTrans, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(llNewTrans, "DataSource")
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NTFerfar", "UpdateNTFerfarDetails", ex.Message)
        End Try
    End Function
End Class
