''' <summary>
''' Holds one firm-to-developer link and writes it to or clears it from the B_Firm_DeveloperMapping
''' table through the RALNETEC data-access helpers. Callers set FirmId, DeveloperId and Status, then
''' call Save, which inserts a row and puts AddData's return value in Id. Delete takes a firm id as
''' an argument and removes every mapping row for that firm inside a transaction.
''' </summary>
Public Class B_Firm_DeveloperMapping

#Region " Class Member Declarations "
    Private miId, miFirmId, miDeveloperId As Integer
    Private miStatus As Short
#End Region

#Region " Class Property Declarations "


    Public Property Id() As Integer
        Get
            Id = miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property FirmId() As Integer
        Get
            FirmId = miFirmId
        End Get
        Set(ByVal Value As Integer)
            miFirmId = Value
        End Set
    End Property

    Public Property DeveloperId() As Integer
        Get
            DeveloperId = miDeveloperId
        End Get
        Set(ByVal Value As Integer)
            miDeveloperId = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = miStatus
        End Get
        Set(ByVal Value As Integer)
            ' Status is exposed as Integer but stored in a Short field, so the setter narrows the
            ' value.
            miStatus = Value
        End Set
    End Property

#End Region

#Region " Class Method Declarations "
    Public Function Save()
        Try
            Dim lstrSql As String
            ' Field values are concatenated straight into the SQL: FirmId 5, DeveloperId 7 and
            ' Status 1 give Values (5,7,1).
            lstrSql = "Insert Into B_Firm_DeveloperMapping (FirmId, DeveloperId, Status ) " & _
                      " Values (" & miFirmId & "," & miDeveloperId & "," & miStatus & ")"
            miId = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lstrSql.ToString, "B_Firm_DeveloperMapping", "DataSource", Nothing)
        Catch ex As Exception
            DataAccess.clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_Firm_DeveloperMapping", "Save", ex.Message)
            ' The caller still sees the failure because the error is logged first and then raised
            ' again.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function

    Public Function Delete(ByVal miFirmId As Integer)
        Dim lstrSql As String
        Dim lblnBeginTrans As Boolean
        Try
            lblnBeginTrans = RALNETEC.DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")
            ' The parameter shadows the miFirmId field, so the passed value, not FirmId, selects
            ' the rows.
            lstrSql = " Delete From B_Firm_DeveloperMapping Where FirmId = " & miFirmId

            RALNETEC.DataAccess.clsDataAccessFunctions.DeleteData(lstrSql.ToString, "DataSource", Nothing)
            RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lblnBeginTrans, "DataSource")

        Catch ex As Exception
            DataAccess.clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_Firm_DeveloperMapping", "Delete", ex.Message())
            ' The transaction is rolled back, but the error is not raised again, so the caller
            ' gets no sign that the delete failed.
            RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lblnBeginTrans, "DataSource")
        Finally
            lstrSql = Nothing
        End Try
    End Function
#End Region
End Class
