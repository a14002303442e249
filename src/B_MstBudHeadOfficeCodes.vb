Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Public Class B_MstBudHeadOfficeCodes

#Region " Private Members Variables"
    Private miId As Long
    Private miBudgetId As Integer
    Private miOfficeId As Integer
    Private msGLCode As String
    Private msFundCode As String
    Private miIsActive As Short
#End Region

#Region " Public Properties"

    Public Property Id() As Long
        Get
            Return miId
        End Get
        Set(ByVal Value As Long)
            miId = Value
        End Set
    End Property

    Public Property BudgetId() As Integer
        Get
            Return miBudgetId
        End Get
        Set(ByVal Value As Integer)
            miBudgetId = Value
        End Set
    End Property

    Public Property OfficeId() As Integer
        Get
            Return miOfficeId
        End Get
        Set(ByVal Value As Integer)
            miOfficeId = Value
        End Set
    End Property

    Public Property GLCode() As String
        Get
            Return msGLCode
        End Get
        Set(ByVal Value As String)
            msGLCode = Value
        End Set
    End Property

    Public Property FundCode() As String
        Get
            Return msFundCode
        End Get
        Set(ByVal Value As String)
            msFundCode = Value
        End Set
    End Property

    Public Property IsActive() As Short
        Get
            Return miIsActive
        End Get
        Set(ByVal Value As Short)
            miIsActive = Value
        End Set
    End Property

#End Region

#Region " Public Functions"

    ''' <summary>
    ''' Builds one INSERT from the current property values and stores the value AddData returns in
    ''' miId, so Id is only meaningful after a successful call.
    ''' </summary>
    Public Function Save()
        Dim lsSQL As String
        Try
            lsSQL = "Insert Into B_MstBudHeadOfficeCodes (BudgetId, OfficeId, GLCode, FundCode, IsActive ) " & _
                    " Values (" & Me.BudgetId & "," & Me.OfficeId & "," & _
                    GetQuote(Me.msGLCode, False) & "," & GetQuote(Me.msFundCode, False) & "," & Me.IsActive & ")"
            miId = AddData(lsSQL.ToString, "B_MstBudHeadOfficeCodes", "DataSource", Nothing)
        Catch ex As Exception
            ' The error is logged first and then raised again with the same number, source and
            ' description, so the caller still sees the failure.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_MstBudHeadOfficeCodes", "Save", ex.Message)
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Loads the first row matching both the budget and the office into this instance, and callers
    ''' read the result from its properties. It catches every error itself, so a failed query looks
    ''' the same to a caller as an empty result.
    ''' </summary>
    Public Function getOfficeHeadsByOfficeID(ByVal piBudgetID As Integer, ByVal piOfficerID As Integer)
        Dim lsSQL As String
        Dim ldsHeadOfficeCodes As DataSet
        Try
            lsSQL = "SELECT Id, BudgetId, OfficeId, GLCode, FundCode, IsActive FROM B_MstBudHeadOfficeCodes WHERE BudgetId = " & piBudgetID & " And OfficeId=" & piOfficerID
            ldsHeadOfficeCodes = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            ' Only the first row is used, so if several rows share the same BudgetId and OfficeId,
            ' the rest are ignored.
            If ldsHeadOfficeCodes.Tables(0).Rows.Count > 0 Then
                Me.Ini_BudgetDetails(ldsHeadOfficeCodes.Tables(0).Rows(0))
            Else
                ' Id = 0 is how callers can tell that no row was found; the other properties keep
                ' whatever values they held before.
                Me.Id = 0
            End If
        Catch ex As Exception
            ' Also clears Id on failure, so a query error reads as "not found" and is not raised
            ' again.
            Me.Id = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_MstBudHeadOfficeCodes", "getOfficeHeadsByOfficeID", ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Copies a row by column name, relying on implicit conversion; a DBNull in any column makes
    ''' that conversion throw, for example a null GLCode assigned to a String.
    ''' </summary>
    Friend Sub Ini_BudgetDetails(ByVal pyDataRow As DataRow)
        Me.Id = pyDataRow("Id")
        Me.BudgetId = pyDataRow("BudgetId")
        Me.OfficeId = pyDataRow("OfficeId")
        Me.GLCode = pyDataRow("GLCode")
        Me.FundCode = pyDataRow("FundCode")
        Me.IsActive = pyDataRow("IsActive")
    End Sub

End Class
