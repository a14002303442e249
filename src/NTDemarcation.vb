#Region " Imports "

Imports System
Imports System.Data
Imports System.Text
Imports System.Data.OleDb
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

#End Region

''' <summary>
''' Represents one NT_DemarcationHead row and gives access to its NT_DemarcationDetails rows. The
''' head is loaded through GetNTDemarcationHeadByID and written through Save. The detail methods
''' work against the head's stored DemarcationID, so the head must be saved or loaded before details
''' are created or updated.
''' </summary>
Public Class NTDemarcation

#Region " Class Member Declarations "

    ''' <summary>
    ''' mlDemarcationID chooses between insert and update in Save and is the parent key for every
    ''' detail insert and update. mlNoOfDemarcations is stored as given and is never compared with
    ''' the number of detail rows.
    ''' </summary>
    Private mlProposalID, mlDemarcationID, mlNoOfDemarcations As Long
    Private msDemarcationRemarks As String
    Private mdSubmissionDate As Date

#End Region
    'Class Constructor
    Public Sub New()
        ' A zero ID means Save inserts. The submission date starts at 1 January 1900, which is
        ' what gets saved if it is never set.
        mlProposalID = 0
        mlDemarcationID = 0
        mlNoOfDemarcations = 0
        msDemarcationRemarks = ""
        mdSubmissionDate = #1/1/1900#
    End Sub

#Region " Class Property Declarations "

    Public Property DemarcationID() As Long
        Get
            Return mlDemarcationID
        End Get
        Set(ByVal Value As Long)
            mlDemarcationID = Value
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

    Public Property NoOfDemarcations() As Long
        Get
            Return mlNoOfDemarcations
        End Get
        Set(ByVal Value As Long)
            mlNoOfDemarcations = Value
        End Set
    End Property

    Public Property SubmissionDate() As Date
        Get
            Return mdSubmissionDate
        End Get
        Set(ByVal Value As Date)
            mdSubmissionDate = Value
        End Set
    End Property

    Public Property DemarcationRemarks() As String
        Get
            Return msDemarcationRemarks
        End Get
        Set(ByVal Value As String)
            msDemarcationRemarks = Value
        End Set
    End Property

#End Region

#Region " Class Methods "

#Region " Demarcation Head "

    ''' <summary>
    ''' Inserts the head from the current properties inside a transaction. The return value of
    ''' AddData is kept as the new DemarcationID and returned, so later Save calls update and detail
    ''' calls have a parent key. On failure it rolls back, resets the ID to 0, logs, and returns 0
    ''' without throwing.
    ''' </summary>
    Private Function CreateNTDemarcationHead() As Long
        Dim lsSQL As StringBuilder = New StringBuilder
        Dim lblnNewTrans As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_DemarcationHead")
            lsSQL.Append("(ProposalID, NoofDemarcations, SubmissionDate,")
            lsSQL.Append("DemarcationRemarks) ")
            lsSQL.Append("VALUES (")
            lsSQL.Append(Me.ProposalID & ", ")
            lsSQL.Append(Me.NoOfDemarcations & ", ")
            lsSQL.Append(GetQuote(Me.SubmissionDate, False) & ", ")
            lsSQL.Append(GetQuote(Me.DemarcationRemarks, False) & ")")

            lblnNewTrans = BeginTrans("TCDataSource")

            mlDemarcationID = AddData(lsSQL.ToString, "NT_DemarcationHead", "TCDataSource", Nothing)

            CreateNTDemarcationHead = mlDemarcationID

            CommitTrans(lblnNewTrans, "TCDataSource")

        Catch ex As Exception
            Call RollBackTrans(lblnNewTrans, "TCDataSource")
            CreateNTDemarcationHead = 0
            mlDemarcationID = 0

            ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "NTDemarcation", "CreateNTDemarcationHead", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Both arguments default to -1, which means no filter on that column.
    ''' </summary>
    Public Function GetNTDemarcationHeadByID(Optional ByVal plProposalID As Long = -1, _
                                            Optional ByVal plDemarcationID As Long = -1)
        Dim lsSQL As StringBuilder = New StringBuilder
        Dim ldtData As DataTable
        Dim lyNTDemarcation As NTDemarcation

        Try
            lsSQL.Append("SELECT DemarcationID, ProposalID,")
            lsSQL.Append("NoOfDemarcations, SubmissionDate,")
            lsSQL.Append("DemarcationRemarks ")
            lsSQL.Append("FROM NT_DemarcationHead ")
            ' This always-true condition lets each optional filter be appended with AND whether or
            ' not the other is present. For example, (5, -1) yields WHERE DemarcationID =
            ' DemarcationID AND ProposalID = 5, and (-1, -1) selects every head.
            lsSQL.Append("WHERE DemarcationID = DemarcationID")
            If plDemarcationID <> -1 Then
                lsSQL.Append(" AND DemarcationID = " & plDemarcationID)
            End If
            If plProposalID <> -1 Then
                lsSQL.Append(" AND ProposalID = " & plProposalID)
            End If

            ldtData = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            lyNTDemarcation = New NTDemarcation
            ' ProposalID is set to the argument, even -1, before the row check. When a row is
            ' found, the stored value overwrites it. Otherwise the caller gets an unsaved object
            ' with DemarcationID 0.
            lyNTDemarcation.ProposalID = plProposalID

            ' When several rows match, such as every head of one proposal, only the first returned
            ' row is used.
            If ldtData.Rows.Count <> 0 Then
                Call Initialise_NTDemarcationHead(lyNTDemarcation, ldtData.Rows(0))
            End If

            Return lyNTDemarcation

        Catch ex As Exception
            ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "NTDemarcation", "GetNTDemarcationHeadByID", ex.Message)
            ' Unlike the save methods, this method logs read errors and then rethrows them to the
            ' caller.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Column names read here must match the SELECT list in GetNTDemarcationHeadByID.
    ''' </summary>
    Private Sub Initialise_NTDemarcationHead(ByRef pyNTDemarcation As NTDemarcation, _
                          ByVal pdtNTDemarcation As DataRow)
        With pyNTDemarcation
            .DemarcationID = pdtNTDemarcation.Item("DemarcationID")
            .ProposalID = pdtNTDemarcation.Item("ProposalID")
            .SubmissionDate = pdtNTDemarcation.Item("SubmissionDate")
            .NoOfDemarcations = pdtNTDemarcation.Item("NoOfDemarcations")
            .DemarcationRemarks = pdtNTDemarcation.Item("DemarcationRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Rewrites all head fields on the row whose DemarcationID is the stored ID and returns the
    ''' UpdateData result. A failure is rolled back and logged, not thrown.
    ''' </summary>
    Private Function UpdateNTDemarcationHead()
        Dim lsSQL As StringBuilder = New StringBuilder
        Dim lblnNewTrans As Boolean

        Try
            lsSQL.Append("UPDATE NT_DemarcationHead ")
            lsSQL.Append("SET ProposalID = " & Me.ProposalID & ", ")
            lsSQL.Append("SubmissionDate = " & GetQuote(Me.SubmissionDate, False) & ", ")
            lsSQL.Append("NoOfDemarcations = " & Me.NoOfDemarcations & ", ")
            lsSQL.Append("DemarcationRemarks = " & GetQuote(Me.DemarcationRemarks, False))
            lsSQL.Append(" WHERE DemarcationID = " & mlDemarcationID)

            lblnNewTrans = BeginTrans("TCDataSource")

            UpdateNTDemarcationHead = UpdateData(lsSQL.ToString, "TCDataSource", Nothing)

            Call CommitTrans(lblnNewTrans, "TCDataSource")

        Catch ex As Exception
            Call RollBackTrans(lblnNewTrans, "TCDataSource")
            ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "NTDemarcation", "UpdateNTDemarcationHead", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A positive DemarcationID updates, and zero or less inserts. The result is either the
    ''' UpdateData result or the new ID.
    ''' </summary>
    Public Function Save()
        If mlDemarcationID > 0 Then
            Save = Me.UpdateNTDemarcationHead
        Else
            Save = Me.CreateNTDemarcationHead
        End If
    End Function

#End Region

#Region " Demarcation Details "

    ''' <summary>
    ''' Takes the parent key from Me.DemarcationID, so the head must already have been saved or
    ''' loaded. On an unsaved head the row is written with DemarcationID 0. Returns the new detail
    ''' ID from AddData, or 0 after a rollback and log.
    ''' </summary>
    Public Function CreateNTDemarcationDetails(ByVal MeasurementRegNo As String, _
                                              ByVal MeasurementDate As Date) As Long
        Dim lsSQL As StringBuilder = New StringBuilder
        Dim lblnNewTrans As Boolean

        Try
            lsSQL.Append("INSERT INTO NT_DemarcationDetails")
            lsSQL.Append("(DemarcationID, MeasurementRegNo, MeasurementDate) ")
            lsSQL.Append("VALUES (")
            lsSQL.Append(Me.DemarcationID & ", ")
            lsSQL.Append(GetQuote(MeasurementRegNo, False) & ", ")
            lsSQL.Append(GetQuote(MeasurementDate, False) & ")")

            lblnNewTrans = BeginTrans("TCDataSource")

            CreateNTDemarcationDetails = AddData(lsSQL.ToString, "NT_DemarcationDetails", "TCDataSource", Nothing)

            CommitTrans(lblnNewTrans, "TCDataSource")

        Catch ex As Exception
            Call RollBackTrans(lblnNewTrans, "TCDataSource")
            CreateNTDemarcationDetails = 0

            ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "NTDemarcation", "CreateNTDemarcationDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns every matching detail row as a table, where -1 means no filter on that column. For
    ''' example, (3) returns all details of head 3, and (-1, -1) returns every detail row. Errors
    ''' are logged and rethrown.
    ''' </summary>
    Public Function GetNTDemarcationDetailsByID(Optional ByVal plDemarcationID As Long = -1, _
                                               Optional ByVal plDemarcationDetailID As Long = -1) As DataTable
        Dim lsSQL As StringBuilder = New StringBuilder
        Dim ldtDemarcationDetails As DataTable

        Try
            lsSQL.Append("SELECT DemarcationDetailID, DemarcationID, MeasurementRegNo, MeasurementDate ")
            lsSQL.Append("FROM NT_DemarcationDetails ")
            lsSQL.Append("WHERE DemarcationDetailID = DemarcationDetailID")
            If plDemarcationID <> -1 Then
                lsSQL.Append(" AND DemarcationID = " & plDemarcationID)
            End If
            If plDemarcationDetailID <> -1 Then
                lsSQL.Append(" AND DemarcationDetailID = " & plDemarcationDetailID)
            End If

            ldtDemarcationDetails = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            Return ldtDemarcationDetails

        Catch ex As Exception
            ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "NTDemarcation", "GetNTDemarcationDetailsByID", ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Filters on both the head's stored ID and the given detail ID, so a detail ID that belongs to
    ''' another head matches no row and nothing changes. Only the measurement number and date are
    ''' updated, and the UpdateData result is not passed back to the caller.
    ''' </summary>
    Public Function UpdateNTDemarcationDetails(ByVal DemarcationDetailID As Long, _
                                              ByVal MeasurementRegNo As String, _
                                              ByVal MeasurementDate As Date)
        Dim lsSQL As StringBuilder = New StringBuilder
        Dim lblnNewTrans As Boolean

        Try
            lsSQL.Append("UPDATE NT_DemarcationDetails ")
            lsSQL.Append("SET MeasurementRegNo = " & GetQuote(MeasurementRegNo, False) & ", ")
            lsSQL.Append("MeasurementDate = " & GetQuote(MeasurementDate, False))
            lsSQL.Append(" WHERE DemarcationID = " & mlDemarcationID)
            lsSQL.Append(" AND DemarcationDetailID = " & DemarcationDetailID)

            lblnNewTrans = BeginTrans("TCDataSource")

            Call UpdateData(lsSQL.ToString, "TCDataSource", Nothing)

            Call CommitTrans(lblnNewTrans, "TCDataSource")

        Catch ex As Exception
            Call RollBackTrans(lblnNewTrans, "TCDataSource")
            ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "NTDemarcation", "UpdateNTDemarcationDetails", ex.Message)
        End Try
    End Function
#End Region

#End Region
End Class
