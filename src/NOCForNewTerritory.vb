Imports System
Imports System.Data
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

#Region "NTDevelopmentZone"

Public Class NTDevelopmentZone
    Private mlProposalID As Long
    ''' <summary>
    ''' Zero means no head row is known yet. Save inserts when this is 0 or less and updates
    ''' otherwise, and the detail methods use it as the parent key of every detail row they write or
    ''' change.
    ''' </summary>
    Private mlZoneMapID As Long
    Private msZoneMapRemarks As String

    Public Sub New()
        mlProposalID = 0
        mlZoneMapID = 0
        msZoneMapRemarks = ""
    End Sub

    Public Property ZoneMapID() As Long
        Get
            Return mlZoneMapID
        End Get
        Set(ByVal Value As Long)
            mlZoneMapID = Value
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

    Public Property ZoneMapRemarks() As String
        Get
            Return msZoneMapRemarks
        End Get
        Set(ByVal Value As String)
            msZoneMapRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts a head row from the current ProposalID and remarks inside a transaction on
    ''' TCDataSource. Whatever AddData returns is kept in mlZoneMapID and returned, so a later Save
    ''' on the same object takes the update path. On any exception the transaction is rolled back,
    ''' the ID is reset to 0 and 0 is returned, so callers detect failure by a zero result rather
    ''' than an exception.
    ''' </summary>
    Private Function CreateNTDevelopmentZoneHead()

        Dim lsSQL As New System.Text.StringBuilder
        Dim lbReturn As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_DevelopmentZoneHead").Append("(ProposalID, ZoneMapRemarks) ").Append("VALUES (" & mlProposalID & ", ").Append(GetQuote(msZoneMapRemarks, False) & ")")
            ' The flag from BeginTrans is passed on to CommitTrans or RollBackTrans. If BeginTrans
            ' itself throws, the flag is still False when the rollback runs.
            lbReturn = BeginTrans("TCDataSource")
            mlZoneMapID = AddData(lsSQL.ToString, "NT_DevelopmentZoneHead", "TCDataSource", Nothing)
            CreateNTDevelopmentZoneHead = mlZoneMapID
            CommitTrans(lbReturn, "DataSource")
        Catch myException As Exception
            RollBackTrans(lbReturn, "DataSource")
            CreateNTDevelopmentZoneHead = 0
            mlZoneMapID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentZone", "CreateNTDevelopmentZoneHead", myException.Message)
        End Try

    End Function

    ''' <summary>
    ''' Both filters are optional and -1 skips a filter, so a call with no arguments reads the first
    ''' row of the whole table. It returns a new object rather than filling this one, so the caller
    ''' must work with the returned instance, for example before adding details. Errors are logged
    ''' and rethrown, unlike in the create and update methods.
    ''' </summary>
    Public Function GetNTDevelopmentZoneHeadByID(Optional ByVal plProposalID As Long = -1, Optional ByVal plZoneMapID As Long = -1)
        Dim lsSQL As New System.Text.StringBuilder
        Dim ldt As DataTable
        Dim lNTDevelopmentZoneHead As NTDevelopmentZone
        Try
            ' ZoneMapID = ZoneMapID holds for every non-null key, so each optional filter below
            ' can be added with a plain AND. Example: plZoneMapID 5 and plProposalID -1 give WHERE
            ' ZoneMapID = ZoneMapID AND ZoneMapID = 5.
            lsSQL.Append("SELECT ZoneMapID, ProposalID, ZoneMapRemarks ").Append("FROM NT_DevelopmentZoneHead ").Append("WHERE ZoneMapID = ZoneMapID")
            If plZoneMapID <> -1 Then lsSQL.Append(" AND ZoneMapID = ").Append(plZoneMapID)
            If plProposalID <> -1 Then lsSQL.Append(" AND ProposalID = ").Append(plProposalID)
            ldt = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            lNTDevelopmentZoneHead = New NTDevelopmentZone()
            ' When no row matches, the object keeps the requested ProposalID, which may be -1, and
            ' a ZoneMapID of 0, so saving it would insert a new head.
            lNTDevelopmentZoneHead.ProposalID = plProposalID
            If ldt.Rows.Count <> 0 Then
                ' Only the first row is used. The query has no ORDER BY, so if several heads
                ' match, the database decides which one is taken.
                Initialise_NTDevelopmentZoneHead(lNTDevelopmentZoneHead, ldt.Rows(0))
            End If
            Return lNTDevelopmentZoneHead
        Catch myException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentZone", "GetNTDevelopmentZoneHeadByID", myException.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies columns by name with implicit conversion to the property types. A DBNull in any of
    ''' these columns cannot convert and throws, and the calling getter logs and rethrows it.
    ''' </summary>
    Private Sub Initialise_NTDevelopmentZoneHead(ByRef pyNTDevelopmentZone As NTDevelopmentZone, ByVal pdtNTDevelopmentZone As DataRow)
        With pyNTDevelopmentZone
            .ZoneMapID = pdtNTDevelopmentZone("ZoneMapID")
            .ProposalID = pdtNTDevelopmentZone("ProposalID")
            .ZoneMapRemarks = pdtNTDevelopmentZone("ZoneMapRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Rewrites ProposalID and remarks of the row keyed by mlZoneMapID. Exceptions are logged after
    ''' rollback and not rethrown; the function then returns Nothing. On success it returns whatever
    ''' UpdateData returns.
    ''' </summary>
    Private Function UpdateNTDevelopmentZoneHead()
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbReturn As Boolean
        Try
            lsSQL.Append("UPDATE NT_DevelopmentZoneHead ").Append("SET ProposalID = " & mlProposalID & ", ").Append("ZoneMapRemarks = " & GetQuote(msZoneMapRemarks, False)).Append(" WHERE ZoneMapID = " & mlZoneMapID)
            lbReturn = BeginTrans("TCDataSource")
            UpdateNTDevelopmentZoneHead = UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lbReturn, "DataSource")
        Catch myException As Exception
            RollBackTrans(lbReturn, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentZone", "UpdateNTDevelopmentZoneHead", myException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the operation from the ID: 0 or less inserts, above 0 updates. Example: a new object
    ''' saved once inserts and stores the returned ID, so a second Save on it updates that same row.
    ''' </summary>
    Public Function Save()
        If mlZoneMapID > 0 Then
            Return UpdateNTDevelopmentZoneHead()
        Else
            Return CreateNTDevelopmentZoneHead()
        End If
    End Function

#Region "NTDevelopmentZone Details"

    ''' <summary>
    ''' Returns the raw detail rows rather than objects. It uses the same -1 convention and the same
    ''' always-true WHERE as the head query, so plZoneMapID -1 returns the details of every head. On
    ''' error the exception is logged and swallowed and the function returns Nothing, so callers
    ''' must check for Nothing before using the table.
    ''' </summary>
    Public Function GetNTDevelopmentZoneDetailsByID(Optional ByVal plZoneMapID As Long = -1, Optional ByVal plZoneMapDetailID As Long = -1) As DataTable
        Dim lsSQL As New StringBuilder
        Dim ldt As DataTable
        Try
            lsSQL.Append("SELECT ZoneMapDetailID, ZoneMapID,").Append("OutwardNo, OutwardDate,").Append("RoadWideningEffect, ZoneDetails, ZoneMapDetails ").Append("FROM NT_DevelopmentZoneDetails ").Append("WHERE ZoneMapDetailID = ZoneMapDetailID")
            If plZoneMapID <> -1 Then lsSQL.Append(" AND ZoneMapID = ").Append(plZoneMapID)
            If plZoneMapDetailID <> -1 Then lsSQL.Append(" AND ZoneMapDetailID = ").Append(plZoneMapDetailID)
            ldt = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return ldt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentZone", "GetNTDevelopmentZoneDetailsByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The parent key comes from this object's mlZoneMapID, not from a parameter, so the head must
    ''' first be saved or loaded into this same instance. With an ID of 0 the detail row is written
    ''' with ZoneMapID 0. Returns whatever AddData returns, or 0 after a logged failure.
    ''' </summary>
    Public Function CreateNTDevelopmentZoneDetails(ByVal OutwardNo As String, ByVal OutwardDate As DateTime, ByVal RoadWideningEffect As Byte, ByVal ZoneDetails As String, ByVal ZoneMapDetails As String) As Long
        Dim lsSQL As New StringBuilder
        Dim lbReturn As Boolean
        Try
            ' RoadWideningEffect is a Byte and goes into the statement as a bare number, while the
            ' text fields and the date go through GetQuote.
            lsSQL.Append("INSERT INTO NT_DevelopmentZoneDetails").Append("(ZoneMapID, OutwardNo, OutwardDate,").Append("RoadWideningEffect, ZoneDetails, ZoneMapDetails) ").Append("VALUES(").Append(mlZoneMapID & ", ").Append(GetQuote(OutwardNo, False) & ", ").Append(GetQuote(OutwardDate, False) & ", ").Append(RoadWideningEffect & ", ").Append(GetQuote(ZoneDetails, False) & ", ").Append(GetQuote(ZoneMapDetails, False) & ")")
            lbReturn = BeginTrans("TCDataSource")
            CreateNTDevelopmentZoneDetails = AddData(lsSQL.ToString, "NT_DevelopmentZoneDetails", "TCDataSource", Nothing)
            CommitTrans(lbReturn, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbReturn, "DataSource")
            CreateNTDevelopmentZoneDetails = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentZone", "CreateNTDevelopmentZoneDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The WHERE requires both this object's mlZoneMapID and the given detail ID, so a detail
    ''' belonging to another head is not changed through this instance. Failures are logged and the
    ''' result is Nothing.
    ''' </summary>
    Public Function UpdateNTDevelopmentZoneDetails(ByVal ZoneMapDetailID As Long, ByVal OutwardNo As String, ByVal OutwardDate As DateTime, ByVal RoadWideningEffect As Byte, ByVal ZoneDetails As String, ByVal ZoneMapDetails As String)
        Dim lsSQL As New StringBuilder
        Dim lbReturn As Boolean
        Try
            lsSQL.Append("UPDATE NT_DevelopmentZoneDetails ").Append("SET OutwardNo = " & GetQuote(OutwardNo, False) & ", ").Append("OutwardDate = " & GetQuote(OutwardDate, False) & ", ").Append("RoadWideningEffect = " & RoadWideningEffect & ", ").Append("ZoneDetails = " & GetQuote(ZoneDetails, False) & ", ").Append("ZoneMapDetails = " & GetQuote(ZoneMapDetails, False)).Append(" WHERE ZoneMapID = " & mlZoneMapID).Append(" AND ZoneMapDetailID = " & ZoneMapDetailID)
            lbReturn = BeginTrans("TCDataSource")
            UpdateNTDevelopmentZoneDetails = UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lbReturn, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbReturn, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentZone", "UpdateNTDevelopmentZoneDetails", ex.Message)
        End Try
    End Function

#End Region

End Class

#End Region

#Region "NTDevelopmentLayout"
Public Class NTDevelopmentLayout

    Private mlProposalID As Long
    ''' <summary>
    ''' Save and UpdateNTDevLayout key on this value, and 0 means the layout has not been inserted
    ''' yet.
    ''' </summary>
    Private mlDevLayoutID As Long
    Private msOutwardNo As String
    Private msDevLayoutRemarks As String
    ''' <summary>
    ''' Starts at 1 January 1900, so a layout saved without setting DevLayoutDate stores that date.
    ''' </summary>
    Private mdDevLayoutDate As Date

    Public Sub New()
        mlProposalID = 0
        mlDevLayoutID = 0
        msOutwardNo = ""
        msDevLayoutRemarks = ""
        mdDevLayoutDate = #1/1/1900#
    End Sub

    Public Property DevLayoutID() As Long
        Get
            Return mlDevLayoutID
        End Get
        Set(ByVal Value As Long)
            mlDevLayoutID = Value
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

    Public Property OutwardNo() As String
        Get
            Return msOutwardNo
        End Get
        Set(ByVal Value As String)
            msOutwardNo = Value
        End Set
    End Property

    Public Property DevLayoutDate() As Date
        Get
            Return mdDevLayoutDate
        End Get
        Set(ByVal Value As Date)
            mdDevLayoutDate = Value
        End Set
    End Property

    Public Property DevLayoutRemarks() As String
        Get
            Return msDevLayoutRemarks
        End Get
        Set(ByVal Value As String)
            msDevLayoutRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same insert pattern as the zone head. The value from AddData becomes both
    ''' mlDevLayoutID and the result, and any failure rolls back, resets the ID to 0 and returns 0.
    ''' </summary>
    Private Function CreateNTDevLayout()
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbReturn As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_DevelopmentLayout").Append("(ProposalID, OutwardNo,").Append("DevLayoutDate, DevLayoutRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(GetQuote(msOutwardNo, False) & ", ").Append(GetQuote(mdDevLayoutDate, False) & ", ").Append(GetQuote(msDevLayoutRemarks, False) & ")")
            lbReturn = BeginTrans("TCDataSource")
            mlDevLayoutID = AddData(lsSQL.ToString, "NT_DevelopmentLayout", "TCDataSource", Nothing)
            CreateNTDevLayout = mlDevLayoutID
            CommitTrans(lbReturn, "DataSource")
        Catch myException As Exception
            RollBackTrans(lbReturn, "DataSource")
            CreateNTDevLayout = 0
            mlDevLayoutID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevLayout", "CreateNTDevLayout", myException.Message)
        End Try
    End Function

    ''' <summary>
    ''' ProposalID is required here, and plDevLayoutID 0 means no layout filter, so the first layout
    ''' of the proposal is returned. Example: (12) builds WHERE ProposalID = 12, and (12, 3) adds
    ''' AND DevLayoutID = 3. A new object is returned, carrying only the requested ProposalID when
    ''' nothing matches. Errors are logged and rethrown.
    ''' </summary>
    Public Function GetNTDevLayoutByID(ByVal plProposalID As Long, Optional ByVal plDevLayoutID As Long = 0)
        Dim lsSQL As New System.Text.StringBuilder
        Dim ldt As DataTable
        Dim lNTDevLayout As NTDevelopmentLayout
        Try
            lsSQL.Append("SELECT DevLayoutID, ProposalID,").Append("OutwardNo, DevLayoutDate,").Append("DevLayoutRemarks").Append(" FROM NT_DevelopmentLayout ").Append("WHERE ProposalID = ").Append(plProposalID)
            If plDevLayoutID <> 0 Then lsSQL.Append(" AND DevLayoutID = ").Append(plDevLayoutID)
            ldt = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            lNTDevLayout = New NTDevelopmentLayout()
            lNTDevLayout.ProposalID = plProposalID
            If ldt.Rows.Count <> 0 Then
                Initialise_NTDevLayout(lNTDevLayout, ldt.Rows(0))
            End If
            Return lNTDevLayout
        Catch myException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevLayout", "GetNTDevLayoutByID", myException.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each column is converted to its property type. A DBNull in OutwardNo, DevLayoutRemarks or
    ''' DevLayoutDate makes the conversion throw.
    ''' </summary>
    Private Sub Initialise_NTDevLayout(ByRef pyNTDevLayout As NTDevelopmentLayout, ByVal pdtNTDevLayout As DataRow)
        With pyNTDevLayout
            .DevLayoutID = pdtNTDevLayout("DevLayoutID")
            .ProposalID = pdtNTDevLayout("ProposalID")
            .DevLayoutDate = pdtNTDevLayout("DevLayoutDate")
            .OutwardNo = pdtNTDevLayout("OutwardNo")
            .DevLayoutRemarks = pdtNTDevLayout("DevLayoutRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Updates every stored field of the row keyed by mlDevLayoutID. Errors are logged after
    ''' rollback and the function returns Nothing.
    ''' </summary>
    Private Function UpdateNTDevLayout()
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbReturn As Boolean
        Try
            lsSQL.Append("UPDATE NT_DevelopmentLayout ").Append("SET ProposalID = " & mlProposalID & ", ").Append("OutwardNo = " & GetQuote(msOutwardNo, False) & ", ").Append("DevLayoutDate = " & GetQuote(mdDevLayoutDate, False) & ", ").Append("DevLayoutRemarks = " & GetQuote(msDevLayoutRemarks, False)).Append(" WHERE DevLayoutID  = " & mlDevLayoutID)
            lbReturn = BeginTrans("TCDataSource")
            UpdateNTDevLayout = UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lbReturn, "DataSource")
        Catch myException As Exception
            RollBackTrans(lbReturn, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevLayout", "UpdateNTDevLayout", myException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on mlDevLayoutID in the same way as NTDevelopmentZone.Save.
    ''' </summary>
    Public Function Save()
        If mlDevLayoutID > 0 Then
            Return UpdateNTDevLayout()
        Else
            Return CreateNTDevLayout()
        End If
    End Function


End Class

#End Region

#Region "NTDevelopmentAgreement"

Public Class NTDevelopmentAgreement

    Private mlProposalID As Long
    ''' <summary>
    ''' Save dispatches on this value: above 0 updates the row with this key, otherwise it inserts.
    ''' </summary>
    Private mlDevAgreementID As Long
    ''' <summary>
    ''' Goes into the SQL as a plain number, and nothing here limits the Integer to particular
    ''' values.
    ''' </summary>
    Private miIsAgrreementReg As Integer
    Private mdAreaMentioned As Double
    Private msNameOfDeveloper As String
    Private msAddressOfDeveloper As String
    Private msDevlopmentAgreementRemarks As String

    ''' <summary>
    ''' The three string fields are not initialised here and stay Nothing until they are set or
    ''' loaded.
    ''' </summary>
    Public Sub New()
        mlProposalID = 0
        mlDevAgreementID = 0
        miIsAgrreementReg = 0
        mdAreaMentioned = 0

    End Sub

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property DevAgreementID() As Long
        Get
            Return mlDevAgreementID
        End Get
        Set(ByVal Value As Long)
            mlDevAgreementID = Value
        End Set
    End Property

    Public Property IsAgrreementReg() As Integer
        Get
            Return miIsAgrreementReg
        End Get
        Set(ByVal Value As Integer)
            miIsAgrreementReg = Value

        End Set
    End Property
    Public Property AreaMentioned() As Double

        Get
            Return mdAreaMentioned
        End Get
        Set(ByVal Value As Double)
            mdAreaMentioned = Value
        End Set
    End Property
    Public Property NameOfDeveloper() As String
        Get
            Return msNameOfDeveloper
        End Get
        Set(ByVal Value As String)
            msNameOfDeveloper = Value
        End Set
    End Property

    Public Property AddressOfDeveloper() As String
        Get
            Return msAddressOfDeveloper
        End Get
        Set(ByVal Value As String)
            msAddressOfDeveloper = Value
        End Set
    End Property

    Public Property DevlopmentAgreementRemarks() As String
        Get
            Return msDevlopmentAgreementRemarks
        End Get
        Set(ByVal Value As String)
            msDevlopmentAgreementRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other create methods, this one is typed As Long. The value from AddData is kept
    ''' as mlDevAgreementID. On failure the transaction is rolled back, the ID is reset and 0 is
    ''' returned.
    ''' </summary>
    Private Function CreateNTDevelopmentAgreement() As Long
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbReturn As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_DevelopmentAgreement").Append("(ProposalID, IsAgrreementReg,").Append("AreaMentioned, NameOfDeveloper,").Append("AddressOfDeveloper, DevAgreementRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(miIsAgrreementReg & ", ").Append(mdAreaMentioned & ", ").Append(GetQuote(msNameOfDeveloper, False) & ", ").Append(GetQuote(msAddressOfDeveloper, False) & ", ").Append(GetQuote(msDevlopmentAgreementRemarks, False) & ")")
            lbReturn = BeginTrans("TCDataSource")
            mlDevAgreementID = AddData(lsSQL.ToString, "NT_DevelopmentAgreement", "TCDataSource", Nothing)
            CreateNTDevelopmentAgreement = mlDevAgreementID
            CommitTrans(lbReturn, "DataSource")
        Catch myException As Exception
            RollBackTrans(lbReturn, "DataSource")
            CreateNTDevelopmentAgreement = 0
            mlDevAgreementID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentAgreement", "CreateNTDevelopmentAgreement", myException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a new object. With plDevAgreementID 0 only the proposal filter applies, and the
    ''' first matching agreement is used. When a row matches, a fresh object is filled wholly from
    ''' that row; otherwise the returned object has only the requested ProposalID set. Errors are
    ''' logged and rethrown.
    ''' </summary>
    Public Function GetNTDevelopmentAgreementByID(ByVal plProposalID As Long, Optional ByVal plDevAgreementID As Long = 0)
        Dim lsSQL As New System.Text.StringBuilder
        Dim ldt As DataTable
        Dim lNTDevAgreement As NTDevelopmentAgreement
        Try
            lsSQL.Append("select ProposalID, DevAgreementID,").Append("IsAgrreementReg, AreaMentioned,").Append("NameOfDeveloper, AddressOfDeveloper,").Append("DevAgreementRemarks").Append(" FROM NT_DevelopmentAgreement").Append(" WHERE proposalid = ").Append(plProposalID)
            If plDevAgreementID <> 0 Then lsSQL.Append(" AND DevAgreementID = ").Append(plDevAgreementID)
            ldt = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            lNTDevAgreement = New NTDevelopmentAgreement()
            lNTDevAgreement.ProposalID = plProposalID
            If ldt.Rows.Count <> 0 Then
                lNTDevAgreement = New NTDevelopmentAgreement()
                Initialise_NTDevelopmentAgreement(lNTDevAgreement, ldt.Rows(0))
            End If
            Return lNTDevAgreement
        Catch myException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentAgreement", "GetNTDevelopmentAgreementByID", myException.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The column DevAgreementRemarks feeds the property DevlopmentAgreementRemarks. The names
    ''' differ, so a rename on either side must keep this mapping. A DBNull in any of the string
    ''' columns throws on conversion.
    ''' </summary>
    Private Sub Initialise_NTDevelopmentAgreement(ByRef pyNTDevelopmentAgreement As NTDevelopmentAgreement, ByVal pdtNTDevelopmentAgreement As DataRow)
        With pyNTDevelopmentAgreement
            .ProposalID = pdtNTDevelopmentAgreement("ProposalID")
            .DevAgreementID = pdtNTDevelopmentAgreement("DevAgreementID")
            .IsAgrreementReg = pdtNTDevelopmentAgreement("IsAgrreementReg")
            .AreaMentioned = pdtNTDevelopmentAgreement("AreaMentioned")
            .NameOfDeveloper = pdtNTDevelopmentAgreement("NameOfDeveloper")
            .AddressOfDeveloper = pdtNTDevelopmentAgreement("AddressOfDeveloper")
            .DevlopmentAgreementRemarks = pdtNTDevelopmentAgreement("DevAgreementRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Rewrites all fields of the row keyed by mlDevAgreementID. Failures are logged after rollback
    ''' and yield Nothing.
    ''' </summary>
    Private Function UpdateNTDevelopmentAgreement()
        Dim lsSQL As New System.Text.StringBuilder
        Dim lbReturn As Boolean
        Try
            lsSQL.Append("Update NT_DevelopmentAgreement ").Append("SET ProposalID = " & mlProposalID & ", ").Append("IsAgrreementReg = " & miIsAgrreementReg & ", ").Append("AreaMentioned = " & mdAreaMentioned & ", ").Append("NameOfDeveloper = " & GetQuote(msNameOfDeveloper, False) & ", ").Append("AddressOfDeveloper = " & GetQuote(msAddressOfDeveloper, False) & ", ").Append("DevAgreementRemarks = " & GetQuote(msDevlopmentAgreementRemarks, False)).Append(" WHERE DevAgreementID = " & mlDevAgreementID)
            lbReturn = BeginTrans("TCDataSource")
            UpdateNTDevelopmentAgreement = UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            CommitTrans(lbReturn, "DataSource")
        Catch myException As Exception
            RollBackTrans(lbReturn, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentAgreement", "UpdateNTDevelopmentAgreement", myException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the Long ID from a create, or whatever the update returns, so callers cannot rely on
    ''' one result type.
    ''' </summary>
    Public Function Save()
        If mlDevAgreementID > 0 Then
            Return UpdateNTDevelopmentAgreement()
        Else
            Return CreateNTDevelopmentAgreement
        End If
    End Function

End Class

#End Region
