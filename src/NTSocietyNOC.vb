Option Explicit On

Imports System.Text
Imports RALNETEC.DataAccess

''' <summary>
''' Holds one row of NT_SocietyNOC. Save writes the fields back with an INSERT or an UPDATE, and
''' GetNTSocietyNOCByID reads a row into a new instance.
''' </summary>
Public Class NTSocietyNOC

    Private mlProposalID As Long = 0
    ''' <summary>
    ''' 0 means no row has been stored yet. Save uses this value to choose between insert and
    ''' update, and CreateNTSocietyNOC sets it from what AddData returns.
    ''' </summary>
    Private mlSocietyNOCID As Long = 0
    ''' <summary>
    ''' Two property names differ from their column names: SocietyName maps to NameOfSociety and
    ''' NOCGivenTo maps to ToWhomNOCGiven.
    ''' </summary>
    Private msSocietyName As String = ""
    Private msAddressInNOC As String = ""
    Private msAreaInNOC As String = ""
    Private msNOCGivenTo As String = ""
    Private msConditionsInNOC As String = ""
    Private msSocietyNOCRemarks As String = ""
    ''' <summary>
    ''' Declared as DateTime, which in VB is the same type as the Date used by the SocietyNOCDate
    ''' property.
    ''' </summary>
    Private mdSocietyNOCDate As DateTime = #1/1/1900#
    ''' <summary>
    ''' This value and mdTotalArea go into the SQL as bare Double values through string
    ''' concatenation, not through GetQuote. They are read back with CDbl.
    ''' </summary>
    Private mdNOCFeeAmount As Double = 0
    Private mdTotalArea As Double = 0
    ''' <summary>
    ''' #1/1/1900# stays in place until a challan date is set or loaded, and it is written as-is
    ''' otherwise.
    ''' </summary>
    Private mdChallanDate As Date = #1/1/1900#

    Public Property SocietyNOCID() As Long
        Get
            Return mlSocietyNOCID
        End Get
        Set(ByVal Value As Long)
            mlSocietyNOCID = Value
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

    Public Property SocietyName() As String
        Get
            Return msSocietyName
        End Get
        Set(ByVal Value As String)
            msSocietyName = Value
        End Set
    End Property

    Public Property AddressInNOC() As String
        Get
            Return msAddressInNOC
        End Get
        Set(ByVal Value As String)
            msAddressInNOC = Value
        End Set
    End Property

    Public Property AreaInNOC() As String
        Get
            Return msAreaInNOC
        End Get
        Set(ByVal Value As String)
            msAreaInNOC = Value
        End Set
    End Property

    Public Property NOCGivenTo() As String
        Get
            Return msNOCGivenTo
        End Get
        Set(ByVal Value As String)
            msNOCGivenTo = Value
        End Set
    End Property

    Public Property ConditionsInNOC() As String
        Get
            Return msConditionsInNOC
        End Get
        Set(ByVal Value As String)
            msConditionsInNOC = Value
        End Set
    End Property

    Public Property SocietyNOCDate() As Date
        Get
            Return mdSocietyNOCDate
        End Get
        Set(ByVal Value As Date)
            mdSocietyNOCDate = Value
        End Set
    End Property

    Public Property SocietyNOCRemarks() As String
        Get
            Return msSocietyNOCRemarks
        End Get
        Set(ByVal Value As String)
            msSocietyNOCRemarks = Value
        End Set
    End Property

    Public Property NOCFeeAmount() As Double
        Get
            Return mdNOCFeeAmount
        End Get
        Set(ByVal Value As Double)
            mdNOCFeeAmount = Value
        End Set
    End Property

    Public Property TotalArea() As Double
        Get
            Return mdTotalArea
        End Get
        Set(ByVal Value As Double)
            mdTotalArea = Value
        End Set
    End Property

    Public Property ChallanDate() As Date
        Get
            Return mdChallanDate
        End Get
        Set(ByVal Value As Date)
            mdChallanDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds an INSERT with eleven columns, and the VALUES list follows the same order. Text and
    ''' date fields pass through clsFunctions.GetQuote, while ProposalID, the fee and the area are
    ''' concatenated directly. The result is an Object holding the new ID, or 0 on failure.
    ''' </summary>
    Private Function CreateNTSocietyNOC()
        Dim lsSQL As New StringBuilder, lbBeginSQL As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_SocietyNOC").Append("(ProposalID, NameOfSociety,").Append("SocietyNOCDate, AddressInNOC,").Append("AreaInNOC, ToWhomNOCGiven,").Append("ConditionsInNOC, SocietyNOCRemarks, ").Append("NOCFeeAmount, TotalArea, ChallanDate) ").Append("VALUES (").Append(mlProposalID & ", ").Append(clsFunctions.GetQuote(msSocietyName, False) & ", ").Append(clsFunctions.GetQuote(mdSocietyNOCDate, False) & ", ").Append(clsFunctions.GetQuote(msAddressInNOC, False) & ", ").Append(clsFunctions.GetQuote(msAreaInNOC, False) & ", ").Append(clsFunctions.GetQuote(msNOCGivenTo, False) & ", ").Append(clsFunctions.GetQuote(msConditionsInNOC, False) & ", ").Append(clsFunctions.GetQuote(msSocietyNOCRemarks, False) & ", ").Append(mdNOCFeeAmount & ", " & mdTotalArea & ", ").Append(clsFunctions.GetQuote(mdChallanDate, False) & ")")

            ' The flag from BeginTrans is passed back unchanged to CommitTrans or RollBackTrans,
            ' so both calls close the same transaction on "TCDataSource".
            lbBeginSQL = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' Storing the returned ID here means a second Save on this instance updates the row
            ' instead of inserting a duplicate.
            mlSocietyNOCID = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_SocietyNOC", "TCDataSource", Nothing)
            CreateNTSocietyNOC = mlSocietyNOCID
            clsDataAccessFunctions.CommitTrans(lbBeginSQL, "TCDataSource")
        Catch ex As Exception
            ' If BeginTrans or the SQL building threw, lbBeginSQL is still False when it reaches
            ' RollBackTrans.
            clsDataAccessFunctions.RollBackTrans(lbBeginSQL, "TCDataSource")
            CreateNTSocietyNOC = 0
            ' Clearing the ID keeps the object on the insert path after a failed create.
            mlSocietyNOCID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
            "NTSocietyNOC", "CreateNTSocietyNOC", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This instance method returns a new NTSocietyNOC and leaves Me untouched. It always filters
    ''' by proposal, and by NOC ID only when that ID is not 0. For example, (12, 0) matches every
    ''' NOC of proposal 12, while (12, 4) matches only NOC 4. On an exception it logs the error and
    ''' returns Nothing.
    ''' </summary>
    Public Function GetNTSocietyNOCByID(ByVal plProposalID As Long, Optional ByVal plSocietyNOCID As Long = 0)
        Dim lobjNTSocietyNOC As NTSocietyNOC
        Dim ldtNTSocietyNOC As DataTable
        Dim lsbSQL As New StringBuilder
        Try
            lsbSQL.Append("SELECT SocietyNOCID, ProposalID, ").Append("NameOfSociety, SocietyNOCDate, ").Append("AddressInNOC, AreaInNOC, ").Append("ToWhomNOCGiven, ConditionsInNOC, ").Append("SocietyNOCRemarks, NOCFeeAmount, TotalArea, ChallanDate").Append(" FROM NT_SocietyNOC").Append(" WHERE ProposalID = ").Append(plProposalID)

            If plSocietyNOCID <> 0 Then lsbSQL.Append(" AND SocietyNOCID = ").Append(plSocietyNOCID)

            ldtNTSocietyNOC = clsDataAccessFunctions.GetData(lsbSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' The new object carries the requested ProposalID even if no row matches. In that case
            ' its ID stays 0, so calling Save on it inserts.
            lobjNTSocietyNOC = New NTSocietyNOC
            lobjNTSocietyNOC.ProposalID = plProposalID

            ' Any nonzero Rows.Count counts as True. Only the first row returned is copied, even
            ' when the proposal has several NOCs.
            If ldtNTSocietyNOC.Rows.Count Then _
                Initialise_NTSocietyNOC(lobjNTSocietyNOC, ldtNTSocietyNOC.Rows(0))

            GetNTSocietyNOCByID = lobjNTSocietyNOC


        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
             "NTSocietyNOC", "GetNTSocietyNOCByID", _
             ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies every selected column into the target through its properties, converting with CLng,
    ''' CStr, CDate or CDbl to match each property's type.
    ''' </summary>
    Private Sub Initialise_NTSocietyNOC(ByRef pyNTSocietyNOC As NTSocietyNOC, ByVal pdtNTSocietyNOC As DataRow)
        With pyNTSocietyNOC
            .SocietyNOCID = CLng(pdtNTSocietyNOC("SocietyNOCID"))
            .ProposalID = CLng(pdtNTSocietyNOC("ProposalID"))
            .SocietyName = CStr(pdtNTSocietyNOC("NameOfSociety"))
            .SocietyNOCDate = CDate(pdtNTSocietyNOC("SocietyNOCDate"))
            .AddressInNOC = CStr(pdtNTSocietyNOC("AddressInNOC"))
            .AreaInNOC = CStr(pdtNTSocietyNOC("AreaInNOC"))
            .NOCGivenTo = CStr(pdtNTSocietyNOC("ToWhomNOCGiven"))
            .ConditionsInNOC = CStr(pdtNTSocietyNOC("ConditionsInNOC"))
            .SocietyNOCRemarks = CStr(pdtNTSocietyNOC("SocietyNOCRemarks"))
            .NOCFeeAmount = CDbl(pdtNTSocietyNOC("NOCFeeAmount"))
            .TotalArea = CDbl(pdtNTSocietyNOC("TotalArea"))
            .ChallanDate = CDate(pdtNTSocietyNOC("ChallanDate"))
        End With
    End Sub

    ''' <summary>
    ''' Rewrites all eleven data columns of the row whose SocietyNOCID equals the current ID.
    ''' TotalArea is the last assignment, so it is the only one without a trailing comma before
    ''' WHERE. The method returns whatever UpdateData returns, and returns Nothing on an exception.
    ''' </summary>
    Private Function UpdateNTSocietyNOC()
        Dim lsSQL As New StringBuilder
        Dim lbBeginSQL As Boolean
        Try
            lsSQL.Append("UPDATE NT_SocietyNOC ").Append(" SET ProposalID = ").Append(mlProposalID & ", ").Append(" NameOfSociety = ").Append(clsFunctions.GetQuote(msSocietyName, False) & ", ").Append(" SocietyNOCDate = ").Append(clsFunctions.GetQuote(mdSocietyNOCDate, False) & ", ").Append(" AddressInNOC = ").Append(clsFunctions.GetQuote(msAddressInNOC, False) & ", ").Append(" AreaInNOC = ").Append(clsFunctions.GetQuote(msAreaInNOC, False) & ", ").Append(" ToWhomNOCGiven = ").Append(clsFunctions.GetQuote(msNOCGivenTo, False) & ", ").Append(" ConditionsInNOC = ").Append(clsFunctions.GetQuote(msConditionsInNOC, False) & ", ").Append(" SocietyNOCRemarks = ").Append(clsFunctions.GetQuote(msSocietyNOCRemarks, False) & ", ").Append(" NOCFeeAmount = ").Append(mdNOCFeeAmount & ", ").Append(" ChallanDate = ").Append(clsFunctions.GetQuote(mdChallanDate, False) & ", ").Append(" TotalArea = ").Append(mdTotalArea).Append(" WHERE SocietyNOCID  = ").Append(mlSocietyNOCID)

            lbBeginSQL = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The UpdateData result is returned before the commit, so the caller receives it only
            ' if CommitTrans also succeeds without throwing.
            UpdateNTSocietyNOC = clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbBeginSQL, "TCDataSource")
        Catch ex As Exception
            ' After a failed update the ID is kept, so a later Save tries the update again.
            clsDataAccessFunctions.RollBackTrans(lbBeginSQL, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
             "NTSocietyNOC", "UpdateNTSocietyNOC", _
             ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' An ID greater than 0 updates the existing row. An ID of 0 or less inserts and stores the new
    ''' ID on the object.
    ''' </summary>
    Public Function Save()
        If mlSocietyNOCID > 0 Then
            Save = UpdateNTSocietyNOC()
        Else
            Save = CreateNTSocietyNOC()
        End If
    End Function

End Class
