' Maps one row of the B_ProposalChPaySchItems table onto this object's properties and runs its
' insert, update, delete and read queries as SQL text built by string concatenation. Save inserts
' the current property values and keeps the returned key in ItemID. Update and GetMyDetail then
' work on that key, and GetMyDetail loads the properties from a row through
' Ini_B_ProposalChPaySch. GetPaySchBySchID and GetTotalPricipalByBudgetId return DataSets and do
' not touch the properties. Each method logs failures through ErrorLog before passing the error
' back.
Imports System.Data
Imports RALNETEC.Utility
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class B_ProposalChPaySchItems
    ''' <summary>
    ''' Row key. Save sets it from the value AddData returns, and Update uses it as its Where key,
    ''' so it must hold a saved or loaded id before Update runs.
    ''' </summary>
    Private miItemID As Integer
    Private miSchID As Integer
    Private miBudgetID As Integer
    Private msDescription As String
    ''' <summary>
    ''' The installment number is held as text. The InstallmentNo property converts it, so setting 3
    ''' stores "3" and reading it returns 3 through CInt.
    ''' </summary>
    Private miInstallmentNo As String
    Private mdPrincipal As Double
    Private mdInterestRate As Double
    Private mdPenalty As Double
    Private mdTotalAmount As Double

#Region "Class Property Declarations"
    Public Property ItemID() As Integer
        Get
            Return miItemID
        End Get
        Set(ByVal Value As Integer)
            miItemID = Value
        End Set
    End Property
    Public Property SchID() As Integer
        Get
            Return miSchID
        End Get
        Set(ByVal Value As Integer)
            miSchID = Value
        End Set
    End Property
    Public Property BudgetID() As Integer
        Get
            Return miBudgetID
        End Get
        Set(ByVal Value As Integer)
            miBudgetID = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property
    Public Property InstallmentNo() As Integer
        Get
            Return CInt(miInstallmentNo)
        End Get
        Set(ByVal Value As Integer)
            miInstallmentNo = Value
        End Set
    End Property
    Public Property Principal() As Double
        Get
            Return mdPrincipal
        End Get
        Set(ByVal Value As Double)
            mdPrincipal = Value
        End Set
    End Property
    Public Property InterestRate() As Double
        Get
            Return mdInterestRate
        End Get
        Set(ByVal Value As Double)
            mdInterestRate = Value
        End Set
    End Property
    Public Property Penalty() As Double
        Get
            Return mdPenalty
        End Get
        Set(ByVal Value As Double)
            mdPenalty = Value
        End Set
    End Property
    Public Property TotalAmount() As Double
        Get
            Return mdTotalAmount
        End Get
        Set(ByVal Value As Double)
            mdTotalAmount = Value
        End Set
    End Property
#End Region

#Region " Class Method Declarations "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Saves information to database
    ''' </summary>    
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Save()
        Dim lsSQL As New System.Text.StringBuilder
        Try
            ' ItemID is left out of the column list. The new key comes back from AddData instead
            ' of being written here.
            lsSQL.Append(" INSERT INTO B_ProposalChPaySchItems(SchID, BudgetID, Description, InstallmentNo, Principal, InterestRate, Penalty, TotalAmount ) Values ( ")
            ' Only Description goes through GetQuote. The numeric values are appended as their
            ' plain string forms, in the same order as the column list above.
            lsSQL.Append(Me.SchID & "," & Me.BudgetID & "," & GetQuote(Me.Description) & ",")
            lsSQL.Append("" & Me.InstallmentNo & "," & Me.Principal & "," & Me.InterestRate & ",")
            lsSQL.Append("" & Me.Penalty & "," & Me.TotalAmount)
            lsSQL.Append(" )")
            ' Save's only lasting effect on the object is this key. A new object has to be saved
            ' here before Update can reach its row.
            miItemID = AddData(lsSQL.ToString, "B_ProposalChPaySchItems")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_ProposalChPaySchItems", "Save", ex.Message)
            ' The error is raised again through Err after logging, so a failed insert still
            ' reaches the caller.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Update information in database
    ''' </summary>    
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Update()
        Dim lsSQL As String
        Try
            lsSQL = " Update B_ProposalChPaySchItems Set " _
                & " SchID=" & Me.SchID & ", BudgetID=" & Me.BudgetID _
                & ", Description=" & GetQuote(Me.Description) & ", InstallmentNo=" & GetQuote(Me.InstallmentNo) _
                & ", Principal=" & Me.Principal & ", InterestRate=" & Me.InterestRate _
                & ", Penalty=" & Me.Penalty _
                & ", TotalAmount=" & Me.TotalAmount
            ' The key comes from the field, not a parameter. On an object that was never saved or
            ' loaded it is 0, and the statement is still sent with ItemID=0.
            lsSQL = lsSQL & " Where ItemID=" & miItemID
            UpdateData(lsSQL.ToString)
        Catch ex As Exception
            ' Update logs and then rethrows. Delete and the Get methods also log and rethrow the
            ' error, so their callers can tell that a call failed.
            ErrorLog(Today, "RALNETEC.BPAMS", "B_ProposalChPaySchItems", "Update", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Delete information from database
    ''' </summary>    
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Delete(ByVal piItemID As Integer)
        Dim lsSQL As String
        Try
            ' The row is chosen only by the argument. This object's properties and ItemID stay as
            ' they were after the delete.
            lsSQL = "Delete FROM B_ProposalChPaySchItems Where ItemID = " & piItemID
            DeleteData(lsSQL)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.B_ProposalChPaySch ", "Delete", "Delete", ex.Message)
            Throw
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Initialize class properties from datarow
    ''' </summary>
    ''' <param name="pyDataRow"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Sub Ini_B_ProposalChPaySch(ByVal pyDataRow As DataRow)
        ' Every column is converted directly, so any DBNull value makes its conversion throw.
        ' GetMyDetail's handler then logs and rethrows that error, and properties already assigned
        ' keep their new values.
        ItemID = CInt(pyDataRow("ItemID"))
        SchID = CInt(pyDataRow("SchID"))
        BudgetID = CInt(pyDataRow("BudgetID"))
        Description = CStr(pyDataRow("Description"))
        InstallmentNo = CInt(pyDataRow("InstallmentNo"))
        Principal = CDbl(pyDataRow("Principal"))
        InterestRate = CDbl(pyDataRow("InterestRate"))
        Penalty = CDbl(pyDataRow("Penalty"))
        TotalAmount = CDbl(pyDataRow("TotalAmount"))
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Get record from database for passed Id
    ''' </summary>
    ''' <param name="miItemId"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function GetMyDetail(ByVal miItemId As Integer)
        Dim lsSQL As String
        Dim ldsData As DataSet

        Try
            ' Selects the same columns that Ini_B_ProposalChPaySch reads, by name, so adding a
            ' property needs a change in both places.
            lsSQL = "SELECT ItemID, SchID, BudgetID, Description, InstallmentNo, Principal, InterestRate, Penalty, TotalAmount From B_ProposalChPaySchItems Where ItemID=" & miItemId
            ldsData = GetData(lsSQL, , , "TCDataSource")
            ' When no row has that ItemID, nothing is assigned and the object keeps its previous
            ' values. The method raises no error in that case.
            If ldsData.Tables(0).Rows.Count > 0 Then
                Ini_B_ProposalChPaySch(ldsData.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.B_ProposalChPaySch", "B_ProposalChPaySchItems", "GetMyDetail", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
            ldsData = Nothing
        End Try
    End Function
    Public Function GetPaySchBySchID(ByVal miSchID As Integer) As DataSet
        Dim lsSQL As String
        Dim ldsData As DataSet
        Try
            ' Returns every item of one schedule with no ORDER BY, so callers should not depend on
            ' the row order.
            lsSQL = "SELECT ItemID, SchID, BudgetID, Description, InstallmentNo, Principal, InterestRate, Penalty, TotalAmount From B_ProposalChPaySchItems Where SchID=" & miSchID
            ldsData = GetData(lsSQL, , , "TCDataSource")
            ' Clearing ldsData in Finally does not affect the reference already returned. On error
            ' the function logs and rethrows.
            Return ldsData
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.B_ProposalChPaySch", "B_ProposalChPaySchItems", "GetPaySchBySchID", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
            ldsData = Nothing
        End Try
    End Function
    Public Function GetTotalPricipalByBudgetId(ByVal piChallanId As Integer, ByVal piBudgetId As Integer, ByVal piInstallmentNo As Integer) As DataSet
        Dim lsSQL As String
        Dim ldsData As DataSet

        Try
            ' Cumulative totals up to and including one installment. For installments 1, 2 and 3
            ' with Principal 100 each, piInstallmentNo = 2 gives Principal 200. Items are tied to
            ' a challan through the schedule table join, and with no matching rows the SQL SUMs
            ' give a single row of nulls.
            lsSQL = "SELECT Sum(PI.Principal) as Principal, Sum(PI.InterestRate) as InterestRate , Sum(PI.Penalty) as Penalty , Sum(PI.TotalAmount) as TotalAmount From B_ProposalChPaySchItems PI Inner Join B_ProposalChPaySch PS On PS.ID=PI.SchID Where PS.ChallanId=" & piChallanId & " And PI.BudgetID=" & piBudgetId & " And PI.InstallmentNo <=" & piInstallmentNo
            ldsData = GetData(lsSQL, , , "TCDataSource")
            Return ldsData
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.B_ProposalChPaySch", "B_ProposalChPaySchItems", "GetTotalPricipalByBudgetId", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
            ldsData = Nothing
        End Try
    End Function
#End Region
End Class
