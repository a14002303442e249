' Holds one NT_TPOpinion row for a proposal and moves it to and from the "TCDataSource" data
' source. Callers fill the properties and then call Save. Save inserts when TPOpinionID is not
' positive and updates that row otherwise. GetNTTPOpinionByID reads a row into a fresh object
' through Initialise_NTTPOpinion. The private fields are the only state; the properties expose
' them and the SQL builders append them straight into the statement text. Insert and update each
' run inside a BeginTrans/CommitTrans pair, roll back on any exception and report it through
' ErrorLog instead of rethrowing it.
Imports System
Imports System.Text
Imports System.Data.OleDb
Imports Microsoft.VisualBasic

Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class NTTPOpinion

#Region "Data Structure"

    ''' <summary>
    ''' Has no initializer, so it starts at 0. It is appended unquoted, so the column receives its
    ''' decimal text, for example 1 or 0.
    ''' </summary>
    Private mbIsBetterMentChg As Byte
    Private mlProposalID As Int64 = 0
    Private mlTPOpinionID As Int64 = 0
    Private msOutwardNo As String = ""
    Private msFinalPlotNo As String = ""
    Private msOwnerName As String = ""
    Private msTPODetails As String = ""
    Private msTPORemarks As String = ""
    ''' <summary>
    ''' This default stays until a caller sets TPOpinionDate or a row is loaded, so an object saved
    ''' without a date writes this value.
    ''' </summary>
    Private mdTPOpinionDate As Date = #1/1/1900#

#End Region

#Region " Attributes "

    Public Property TPOpinionID() As Int64
        Get
            Return mlTPOpinionID
        End Get
        Set(ByVal Value As Int64)
            mlTPOpinionID = Value
        End Set
    End Property

    Public Property ProposalID() As Int64
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Int64)
            mlProposalID = Value
        End Set
    End Property

    Public Property OutwardNo() As String
        Get
            Return msOutwardNo
        End Get
        Set(ByVal Value As String)
            msOutwardNo = Value
        End Set
    End Property

    Public Property TPOpinionDate() As Date
        Get
            Return mdTPOpinionDate
        End Get
        Set(ByVal Value As Date)
            mdTPOpinionDate = Value
        End Set
    End Property

    Public Property FinalPlotNo() As String
        Get
            Return msFinalPlotNo
        End Get
        Set(ByVal Value As String)
            msFinalPlotNo = Value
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

    Public Property IsBetterMentChg() As Byte
        Get
            Return mbIsBetterMentChg
        End Get
        Set(ByVal Value As Byte)
            mbIsBetterMentChg = Value
        End Set
    End Property

    Public Property TPODetails() As String
        Get
            Return msTPODetails
        End Get
        Set(ByVal Value As String)
            msTPODetails = Value
        End Set
    End Property

    Public Property TPORemarks() As String
        Get
            Return msTPORemarks
        End Get
        Set(ByVal Value As String)
            msTPORemarks = Value
        End Set
    End Property

#End Region

#Region " Insert Function for NTTPOpinion "
    ''' <summary>
    ''' Builds the INSERT from the current fields, runs it in a transaction and takes the new ID
    ''' from AddData. That ID also becomes TPOpinionID, so a later Save on the same object updates
    ''' instead of inserting a second row.
    ''' </summary>
    Private Function CreateNTTPOpinion() As Object

        Dim sSQL As New StringBuilder
        Dim bIsComTran As Boolean

        Try
            ' The column list and the VALUES list must stay in the same order. Numbers are
            ' appended bare; the text fields and the date go through GetQuote.
            sSQL.Append("INSERT INTO NT_TPOpinion").Append("(ProposalID, OutwardNo,").Append("TPOpinionDate, FinalPlotNo,").Append("OwnerName, IsBetterMentChg,").Append("TPODetails, TPORemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(GetQuote(msOutwardNo, False) & ", ").Append(GetQuote(TPOpinionDate, False) & ", ").Append(GetQuote(msFinalPlotNo, False) & ", ").Append(GetQuote(msOwnerName, False) & ", ").Append(mbIsBetterMentChg & ", ").Append(GetQuote(msTPODetails, False) & ", ").Append(GetQuote(msTPORemarks, False) & ")")

            ' The flag from BeginTrans goes to both CommitTrans and RollBackTrans, so both act on
            ' the same transaction state.
            bIsComTran = BeginTrans("TCDataSource")
            mlTPOpinionID = AddData(sSQL.ToString, "NT_TPOpinion", "TCDataSource", Nothing)

            CreateNTTPOpinion = mlTPOpinionID

            CommitTrans(bIsComTran, "TCDataSource")

        Catch ex As Exception

            RollBackTrans(bIsComTran, "TCDataSource")
            ' On failure the ID returns to 0, so the object still counts as unsaved and the next
            ' Save tries an insert again.
            CreateNTTPOpinion = 0
            mlTPOpinionID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
            "NTTPOpinion", "CreateNTTPOpinion", ex.Message)
        End Try

    End Function
#End Region

#Region "Get Function for NTTPOpinion"
    'This function returns an NTTPOpinion object
    'filling the data according to the filter options specified
    Public Function GetNTTPOpinionByID(ByVal plProposalID As Int64, Optional ByVal plTPOpinionID As Int64 = 0) As Object
        Dim sSQL As New StringBuilder
        Dim pyNTTPOpinion As NTTPOpinion
        Dim pdtNTTPOpinion As DataTable

        Try
            'Generate the SQL string
            'Column List
            sSQL.Append("SELECT TPOpinionID, ProposalID,").Append("OutwardNo, TPOpinionDate,").Append("FinalPlotNo, OwnerName,").Append("IsBetterMentChg, TPODetails,").Append("TPORemarks").Append(" FROM NT_TPOpinion")
            'Filter conditions
            sSQL.Append(" WHERE ProposalID = ").Append(plProposalID)

            ' A zero ID means no ID filter, so every opinion for the proposal may match. Only the
            ' first row is used, and the query has no ORDER BY.
            If plTPOpinionID <> 0 Then
                sSQL.Append(" AND TPOpinionID = ").Append(plTPOpinionID)
            End If

            pdtNTTPOpinion = GetData(sSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' A new object is returned even when nothing matches. For example,
            ' GetNTTPOpinionByID(15) with no rows gives ProposalID 15 and TPOpinionID 0, so Save
            ' on it inserts a new row.
            pyNTTPOpinion = New NTTPOpinion
            pyNTTPOpinion.ProposalID = plProposalID
            If pdtNTTPOpinion.Rows.Count <> 0 Then
                Initialise_NTTPOpinion(pyNTTPOpinion, pdtNTTPOpinion.Rows(0))
            End If
            Return pyNTTPOpinion


        Catch ex As Exception

            ' After logging, the function reaches its end without a Return, so the caller receives
            ' Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
            "NTTPOpinion", "GetNTTPOpinionByID", ex.Message)
        End Try
    End Function

    'This function initialises data from the data row on to
    'the object passed by ref
    Private Sub Initialise_NTTPOpinion(ByRef pyNTTPOpinion As NTTPOpinion, ByVal pdtNTTPOpinion As DataRow)

        ' Each column is assigned straight to a typed property, so a DBNull in any column raises a
        ' cast exception. GetNTTPOpinionByID catches that exception and returns Nothing.
        With pyNTTPOpinion
            .TPOpinionID = pdtNTTPOpinion("TPOpinionID")
            .ProposalID = pdtNTTPOpinion("ProposalID")
            .OutwardNo = pdtNTTPOpinion("OutwardNo")
            .TPODetails = pdtNTTPOpinion("TPODetails")
            .TPORemarks = pdtNTTPOpinion("TPORemarks")
            .FinalPlotNo = pdtNTTPOpinion("FinalPlotNo")
            .OwnerName = pdtNTTPOpinion("OwnerName")
            .TPOpinionDate = pdtNTTPOpinion("TPOpinionDate")
            .IsBetterMentChg = pdtNTTPOpinion("IsBetterMentChg")
        End With

    End Sub
#End Region

#Region "Update Function for NTTPOpinion"
    ''' <summary>
    ''' Rewrites every column of the row whose TPOpinionID equals the field and returns whatever
    ''' UpdateData returns. After an exception it returns Nothing, and the ID is left unchanged.
    ''' </summary>
    Private Function UpdateNTTPOpinion() As Object

        Dim sSQL As New StringBuilder
        Dim bIsComTran As Boolean

        Try
            'build the update sql string
            sSQL.Append("UPDATE NT_TPOpinion ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("OutwardNo = ").Append(GetQuote(msOutwardNo, False) & ", ").Append("TPOpinionDate = ").Append(GetQuote(mdTPOpinionDate, False) & ", ").Append("FinalPlotNo = ").Append(GetQuote(msFinalPlotNo, False) & ", ").Append("OwnerName = ").Append(GetQuote(msOwnerName, False) & ", ").Append("IsBetterMentChg = ").Append(mbIsBetterMentChg & ", ").Append("TPODetails = ").Append(GetQuote(msTPODetails, False) & ", ").Append("TPORemarks = ").Append(GetQuote(msTPORemarks, False)).Append(" WHERE TPOpinionID = ").Append(mlTPOpinionID)

            bIsComTran = BeginTrans("TCDataSource")

            UpdateNTTPOpinion = UpdateData(sSQL.ToString, "TCDataSource", Nothing)

            CommitTrans(bIsComTran, "TCDataSource")
        Catch ex As Exception

            RollBackTrans(bIsComTran, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
            "NTTPOpinion", "UpdateNTTPOpinion", ex.Message)
        End Try

    End Function
#End Region

#Region "Save Function for NTTPOpinion"
    ''' <summary>
    ''' Chooses by ID. A TPOpinionID of 42 updates row 42. A value of 0 (a new object, or one whose
    ''' insert failed) inserts, and so does any negative value.
    ''' </summary>
    Public Function Save() As Object

        If mlTPOpinionID > 0 Then
            Save = UpdateNTTPOpinion()
        Else
            Save = CreateNTTPOpinion()
        End If

    End Function
#End Region

End Class
