Option Explicit On

Imports System.Text
Imports RALNETEC.DataAccess

''' <summary>
''' Holds one row of NT_SEAppointLetter in private fields. Save writes the fields back with an
''' INSERT or an UPDATE, and GetNTSEAppointmentByID reads a row into a new instance.
''' </summary>
Public Class NTSEAppointment

    ''' <summary>
    ''' 0 means no row has been stored yet. Save uses this value to choose between insert and
    ''' update, and CreateNTSEAppointment sets it from what AddData returns.
    ''' </summary>
    Private mlSEAppointmentID As Long = 0
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Stored in and read from the SEID column.
    ''' </summary>
    Private mlSiteEngrID As Long = 0
    ''' <summary>
    ''' Holds 2 until a caller sets it or a row is loaded. It goes into the SQL as a bare number.
    ''' </summary>
    Private miIsSiteAddressMentioned As Integer = 2
    Private msSEAppointmentRemarks As String = ""
    ''' <summary>
    ''' #1/1/1900# stays in place until a date is set or loaded, and it is written to the table
    ''' as-is if no caller sets one.
    ''' </summary>
    Private mdSEAppointmentDate As Date = #1/1/1900#

    Public Property SEAppointmentID() As Long
        Get
            Return mlSEAppointmentID
        End Get
        Set(ByVal Value As Long)
            mlSEAppointmentID = Value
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

    Public Property SiteEngineerID() As Long
        Get
            Return mlSiteEngrID
        End Get
        Set(ByVal Value As Long)
            mlSiteEngrID = Value
        End Set
    End Property

    Public Property IsSiteAddressMentioned() As Integer
        Get
            Return miIsSiteAddressMentioned
        End Get
        Set(ByVal Value As Integer)
            miIsSiteAddressMentioned = Value
        End Set
    End Property

    Public Property SEAppointmentDate() As Date
        Get
            Return mdSEAppointmentDate
        End Get
        Set(ByVal Value As Date)
            mdSEAppointmentDate = Value
        End Set
    End Property

    Public Property SEAppointmentRemarks() As String
        Get
            Return msSEAppointmentRemarks
        End Get
        Set(ByVal Value As String)
            msSEAppointmentRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the INSERT from the current field values, keeping the column list and the VALUES list
    ''' in the same order. The IDs and the flag are concatenated directly, while the date and the
    ''' remarks pass through clsFunctions.GetQuote. No return type is declared, so the result is an
    ''' Object holding the new ID, or 0 on failure.
    ''' </summary>
    Private Function CreateNTSEAppointment()
        Dim lsSQL As New StringBuilder, lbBeginSQL As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_SEAppointLetter").Append("(ProposalID, SEID,").Append("IsSiteAddressMentioned, SEAppointmentDate,").Append("SEAppointmentRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(mlSiteEngrID & ", ").Append(miIsSiteAddressMentioned & ", ").Append(clsFunctions.GetQuote(mdSEAppointmentDate, False) & ", ").Append(clsFunctions.GetQuote(msSEAppointmentRemarks, False) & ")")

            ' The flag returned by BeginTrans is passed back unchanged to CommitTrans or
            ' RollBackTrans, so both calls refer to the same transaction on "TCDataSource".
            lbBeginSQL = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The value returned by AddData becomes this object's ID, so a later Save on the same
            ' instance takes the update path.
            mlSEAppointmentID = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_SEAppointLetter", "TCDataSource", Nothing)
            CreateNTSEAppointment = mlSEAppointmentID
            clsDataAccessFunctions.CommitTrans(lbBeginSQL, "TCDataSource")
        Catch ex As Exception
            ' If the exception came from building the SQL or from BeginTrans itself, lbBeginSQL is
            ' still False, and that False is what RollBackTrans receives.
            clsDataAccessFunctions.RollBackTrans(lbBeginSQL, "TCDataSource")
            CreateNTSEAppointment = 0
            ' Resetting the ID keeps Save on the insert path for a retry, so it never updates a
            ' row that was never committed.
            mlSEAppointmentID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
            "NTSEAppointment", "CreateNTSEAppointment", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This instance method returns a new NTSEAppointment rather than filling Me. It filters by
    ''' proposal, and adds the appointment ID only when that ID is not 0. For example, (12) selects
    ''' every row for proposal 12, and (12, 7) selects only row 7 of proposal 12. On an exception it
    ''' logs the error and returns Nothing.
    ''' </summary>
    Public Function GetNTSEAppointmentByID(ByVal plProposalID As Long, _
                       Optional ByVal plSEAppointmentID As Long = 0)
        Dim ldtNTSEAppointment As New DataTable, lsbSQL As New StringBuilder
        Dim lobjNTSEAppointment As NTSEAppointment

        Try

            lsbSQL.Append("SELECT SEAppointmentID, ProposalID,").Append("SEID, IsSiteAddressMentioned,").Append("SEAppointmentDate, SEAppointmentRemarks").Append(" FROM NT_SEAppointLetter").Append(" WHERE ProposalID = ").Append(plProposalID)
            If plSEAppointmentID <> 0 Then lsbSQL.Append(" AND SEAppointmentID = ").Append(plSEAppointmentID)
            ldtNTSEAppointment = clsDataAccessFunctions.GetData(lsbSQL.ToString, _
                       "", Nothing, "TCDataSource", Nothing).Tables(0)


            ' ProposalID is set before the result is checked. When no row matches, the caller
            ' still gets an object tied to the proposal with ID 0, and saving that object inserts
            ' a new row.
            lobjNTSEAppointment = New NTSEAppointment
            lobjNTSEAppointment.ProposalID = plProposalID

            ' Rows.Count is used as a Boolean, so any nonzero count loads a row. When a proposal
            ' has several rows, only the first one returned is used.
            If ldtNTSEAppointment.Rows.Count Then _
                Initialise_NTSEAppointment(lobjNTSEAppointment, ldtNTSEAppointment.Rows(0))

            GetNTSEAppointmentByID = lobjNTSEAppointment

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
                       "NTSEAppointment", "GetNTSEAppointmentByID", _
                       ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies one row into the target through its properties, mapping the SEID column to
    ''' SiteEngineerID.
    ''' </summary>
    Private Sub Initialise_NTSEAppointment(ByRef pyNTSEAppointment As NTSEAppointment, _
                       ByVal pdtNTSEAppointment As DataRow)
        With pyNTSEAppointment
            .SEAppointmentID = CLng(pdtNTSEAppointment("SEAppointmentID"))
            .ProposalID = CLng(pdtNTSEAppointment("ProposalID"))
            .SiteEngineerID = CLng(pdtNTSEAppointment("SEID"))
            .IsSiteAddressMentioned = CInt(pdtNTSEAppointment("IsSiteAddressMentioned"))
            .SEAppointmentDate = CDate(pdtNTSEAppointment("SEAppointmentDate"))
            .SEAppointmentRemarks = CStr(pdtNTSEAppointment("SEAppointmentRemarks"))
        End With
    End Sub

    ''' <summary>
    ''' Rewrites every column, including ProposalID, of the row whose SEAppointmentID equals the
    ''' current ID, so all fields must hold their intended values, not only the changed ones. It
    ''' returns whatever UpdateData returns. On an exception it rolls back, logs, and returns
    ''' Nothing, and the ID is left unchanged.
    ''' </summary>
    Private Function UpdateNTSEAppointment()
        Dim lsSQL As New StringBuilder
        Dim lbBeginSQL As Boolean
        Try

            lsSQL.Append("UPDATE NT_SEAppointLetter ") _
            .Append("SET ProposalID = ").Append(mlProposalID & ", ") _
            .Append("SEID = ").Append(mlSiteEngrID & ", ") _
            .Append("IsSiteAddressMentioned = ").Append(miIsSiteAddressMentioned & ", ") _
            .Append("SEAppointmentDate = ").Append(clsFunctions.GetQuote(mdSEAppointmentDate, False) & ", ") _
            .Append("SEAppointmentRemarks = ").Append(clsFunctions.GetQuote(msSEAppointmentRemarks, False)) _
             .Append(" WHERE SEAppointmentID = ").Append(mlSEAppointmentID)

            lbBeginSQL = clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTSEAppointment = clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbBeginSQL, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbBeginSQL, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
                        "NTSEAppointment", "UpdateNTSEAppointment", _
                       ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The ID decides the operation. An ID greater than 0 updates; for example, ID 5 runs UPDATE
    ''' ... WHERE SEAppointmentID = 5. An ID of 0 or less inserts and keeps the new ID on the
    ''' object.
    ''' </summary>
    Public Function Save()
        If mlSEAppointmentID > 0 Then
            Save = UpdateNTSEAppointment()
        Else
            Save = CreateNTSEAppointment()
        End If
    End Function


End Class
