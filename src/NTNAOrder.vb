Imports Ralnetec.Dataaccess.clsDataAccessFunctions
Imports Ralnetec.Dataaccess.clsFunctions
Imports System.Text

Public Class NTNAOrder
    Private mlProposalID As Long = 0
    Private mlNAOrderID As Long = 0
    Private msNAOrderNO As String
    ''' <summary>
    ''' The field starts at this fixed date, so an insert writes that date when NAOrderDate is never
    ''' assigned.
    ''' </summary>
    Private mdtNAOrderDate As Date = #1/1/1900#
    ''' <summary>
    ''' Assigning Nothing to a Double gives 0, so each of the three area fields starts at zero, and
    ''' an insert writes 0 for any area left unset.
    ''' </summary>
    Private mdLandArea As Double = Nothing
    Private msAreaForNAOrder As String
    Private mdResiArea As Double = Nothing
    Private mdCommercailArea As Double = Nothing
    Private msNAOrderRemarks As String

    Public Property ProposalID() As Long
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
        Get
            ProposalID = mlProposalID
        End Get
    End Property


    ''' <summary>
    ''' Save tests this value: above zero means the row already exists and is updated; zero means a
    ''' new row is inserted.
    ''' </summary>
    Public Property NAOrderID() As Long
        Set(ByVal Value As Long)
            mlNAOrderID = Value

        End Set
        Get
            NAOrderID = mlNAOrderID
        End Get
    End Property

    Public Property NAOrderNO() As String
        Set(ByVal Value As String)
            msNAOrderNO = Value
        End Set
        Get
            NAOrderNO = msNAOrderNO
        End Get
    End Property

    Public Property NAOrderDate() As Date
        Set(ByVal Value As Date)
            mdtNAOrderDate = Value
        End Set
        Get
            NAOrderDate = mdtNAOrderDate
        End Get
    End Property

    Public Property LandArea() As Double
        Set(ByVal Value As Double)
            mdLandArea = Value
        End Set
        Get
            LandArea = mdLandArea
        End Get
    End Property

    Public Property AreaForNAOrder() As String
        Set(ByVal Value As String)
            msAreaForNAOrder = Value
        End Set
        Get
            AreaForNAOrder = msAreaForNAOrder
        End Get
    End Property

    Public Property ResiArea() As Double
        Set(ByVal Value As Double)
            mdResiArea = Value
        End Set
        Get
            ResiArea = mdResiArea
        End Get
    End Property

    Public Property CommercailArea() As Double
        Set(ByVal Value As Double)
            mdCommercailArea = Value
        End Set
        Get
            CommercailArea = mdCommercailArea
        End Get
    End Property

    Public Property NAOrderRemarks() As String
        Set(ByVal Value As String)
            msNAOrderRemarks = Value
        End Set
        Get
            NAOrderRemarks = msNAOrderRemarks
        End Get
    End Property

    ''' <summary>
    ''' Builds one INSERT that leaves NAOrderID out of the column list. It takes the key returned by
    ''' AddData as the new NAOrderID. Text and date values go through GetQuote, while ProposalID and
    ''' the areas are appended in their plain string form.
    ''' </summary>
    Private Function CreateNTNAOrder() As Long
        Dim sSQL As New StringBuilder
        Dim lbValue As Boolean

        Try
            sSQL.Append("insert into NT_NAOrder").Append("(ProposalID, NAOrderNO,").Append("NAOrderDate, LandArea,").Append("AreaForNAOrder, ResiArea,").Append("CommercailArea, NAOrderRemarks) ").Append("Values (").Append(mlProposalID & ", ").Append(GetQuote(NAOrderNO) & ", ").Append(GetQuote(NAOrderDate) & ", ").Append(mdLandArea & ", ").Append(GetQuote(msAreaForNAOrder) & ", ").Append(mdResiArea & ", ").Append(mdCommercailArea & ", ").Append(GetQuote(NAOrderRemarks) & ")")

            ' The flag from BeginTrans is passed to CommitTrans or RollBackTrans. It is False if
            ' BeginTrans itself threw before assigning it.
            lbValue = BeginTrans()
            mlNAOrderID = AddData(sSQL.ToString, "NT_NAOrder")
            CreateNTNAOrder = mlNAOrderID
            CommitTrans(lbValue)
        Catch ex As Exception
            RollBackTrans(lbValue)
            ' Nothing for a Long is 0. After a failed insert the method returns 0 and clears the
            ' ID, so the next Save tries an insert again.
            CreateNTNAOrder = Nothing
            mlNAOrderID = Nothing
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTNAOrder", "CreateNTNAOrder", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a new NTNAOrder and leaves Me unchanged. With no return type it yields Object, and
    ''' Nothing when an exception is caught and logged. If several rows match, only the first is
    ''' copied. If none match, the result carries just ProposalID with NAOrderID 0, so calling Save
    ''' on it inserts.
    ''' </summary>
    Public Function GetNAOrderByID(ByVal plProposalID As Long, Optional ByVal plNAOrderID As Long = Nothing)
        Dim sSQL As New StringBuilder
        Dim ldtNTNAOrder As System.Data.DataTable
        Dim lyNTNAOrder As NTNAOrder
        Dim lRow As DataRow

        Try
            sSQL.Append("SELECT ProposalID, NAOrderID,").Append("NAOrderNo, NAOrderDate,").Append("LandArea, AreaForNAOrder,").Append("ResiArea, CommercailArea,").Append("NAOrderRemarks").Append(" FROM NT_NAOrder").Append(" WHERE proposalid = ").Append(plProposalID)

            ' Comparing a Long with Nothing compares it with 0, so omitting plNAOrderID or passing
            ' 0 leaves the filter off. For example, GetNAOrderByID(12) reads every order of
            ' proposal 12 and keeps the first row.
            If plNAOrderID <> Nothing Then
                sSQL.Append(" AND NAOrderID = ").Append(plNAOrderID)
            End If

            ldtNTNAOrder = GetData(sSQL.ToString).Tables(0)
            lyNTNAOrder = New NTNAOrder
            ' ProposalID is set before any row is copied, so it survives when the query returns no
            ' rows.
            lyNTNAOrder.ProposalID = plProposalID
            If ldtNTNAOrder.Rows.Count <> 0 Then
                Initialise_NTNAOrder(lyNTNAOrder, ldtNTNAOrder.Rows(0))
            End If
            GetNAOrderByID = lyNTNAOrder

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_MAHADALeaseDeed", "GetNT_MAHADALeaseDeedByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies each column onto the given instance. It relies on late-bound conversion from the
    ''' row's Object values to each property's type.
    ''' </summary>
    Private Sub Initialise_NTNAOrder(ByRef pyNTNAOrder As NTNAOrder, ByVal pdtNTNAOrder As System.Data.DataRow)
        With pyNTNAOrder
            .ProposalID = pdtNTNAOrder("ProposalID")
            .NAOrderID = pdtNTNAOrder("NAOrderID")
            .NAOrderNO = pdtNTNAOrder("NAOrderNO")
            .NAOrderDate = pdtNTNAOrder("NAOrderDate")
            .LandArea = pdtNTNAOrder("LandArea")
            .AreaForNAOrder = pdtNTNAOrder("AreaForNAOrder")
            .ResiArea = pdtNTNAOrder("ResiArea")
            .CommercailArea = pdtNTNAOrder("CommercailArea")
            .NAOrderRemarks = pdtNTNAOrder("NAOrderRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Rewrites every column except ProposalID and NAOrderID, keyed on the current NAOrderID. It
    ''' returns UpdateData's result, or Nothing after a rollback.
    ''' </summary>
    Private Function UpdateNTNAOrder()
        Dim lSQL As New StringBuilder
        Dim lbValue As Boolean

        Try
            lSQL.Append("Update NT_NAOrder ").Append("SET NAOrderNO = ").Append(GetQuote(msNAOrderNO) & ", ").Append("NAOrderDate = ").Append(GetQuote(mdtNAOrderDate) & ", ").Append("LandArea = ").Append(mdLandArea & ", ").Append("AreaForNAOrder = ").Append(GetQuote(msAreaForNAOrder) & ", ").Append("ResiArea = ").Append(mdResiArea & ", ").Append("CommercailArea = ").Append(mdCommercailArea & ", ").Append("NAOrderRemarks = ").Append(GetQuote(msNAOrderRemarks)).Append(" WHERE NAOrderID = ").Append(mlNAOrderID)

            lbValue = BeginTrans()
            UpdateNTNAOrder = UpdateData(lSQL.ToString)
            CommitTrans(lbValue)
        Catch ex As Exception
            RollBackTrans(lbValue)
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTNAOrder", "UpdateNTNAOrder", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The return value is the new NAOrderID when a row is inserted, or UpdateData's result when a
    ''' row is updated.
    ''' </summary>
    Public Function Save()
        If mlNAOrderID > 0 Then
            Save = UpdateNTNAOrder()
        Else
            Save = CreateNTNAOrder()
        End If
    End Function
End Class
