#Region "Imports"
Imports RALNETEC.DataAccess

#End Region
''' -----------------------------------------------------------------------------
''' Class:      Person_RateCard
''' <summary>
'''     Provide Methods for Managing Person_RateCard Table
''' </summary>
''' -----------------------------------------------------------------------------

Public Class Person_RateCard
#Region "Constructors and Destructors"

#End Region

#Region "Properties"

    Private miId As Integer
    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Private miPersonID As Integer
    Public Property PersonID() As Integer
        Get
            Return miPersonID
        End Get
        Set(ByVal Value As Integer)
            miPersonID = Value
        End Set
    End Property

    Private mdRate As Double
    Public Property Rate() As Double
        Get
            Return mdRate
        End Get
        Set(ByVal Value As Double)
            mdRate = Value
        End Set
    End Property

    Private mdtValidFrom As DateTime
    Public Property ValidFrom() As DateTime
        Get
            Return mdtValidFrom
        End Get
        Set(ByVal Value As DateTime)
            mdtValidFrom = Value
        End Set
    End Property

    Private mdtValidTo As DateTime
    Public Property ValidTo() As DateTime
        Get
            Return mdtValidTo
        End Get
        Set(ByVal Value As DateTime)
            mdtValidTo = Value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Inserts the current field values as a new Person_RateCard row and stores the value returned
    ''' by AddData in Id, which Update later uses as its key. Rate is formatted with the invariant
    ''' culture, so 12.5 is always written as "12.5". A culture that uses a comma would give "12,5",
    ''' which the Values list would read as two separate values. Errors are logged and rethrown.
    ''' </summary>
    Public Function Save()
        Dim lsSql As String
        Try

            lsSql = "Insert Into Person_RateCard " & _
                    "(PersonID, Rate, ValidFrom, ValidTo  ) " & _
                    " Values (" & miPersonID & "," & mdRate.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & clsFunctions.GetQuote(mdtValidFrom, False) & _
                    "," & clsFunctions.GetQuote(mdtValidTo, False) & ")"
            ' Id only reflects the stored row after this call succeeds; if AddData throws, Id
            ' keeps its previous value.
            miId = clsDataAccessFunctions.AddData(lsSql.ToString, "Person_RateCard", "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Person_RateCard", "Save", ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Loads the row with the given Id into this object through Ini_Process. When no row matches,
    ''' every property keeps its previous value. Failures are logged and rethrown.
    ''' </summary>
    Public Function GetMyDetail(ByVal piId As Integer)
        Dim lsSql As String
        Dim lsDs As DataSet
        Try

            lsSql = "Select  Id, PersonID, Rate, ValidFrom, ValidTo " & _
                    " From Person_RateCard Where Id=" & piId

            lsDs = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            If lsDs.Tables(0).Rows.Count > 0 Then
                Ini_Process(lsDs.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Person_Security", "GetMyDetail", ex.Message)
            Throw
        Finally
            lsSql = Nothing
            lsDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies one result row into the properties, so the row must contain all five selected
    ''' columns. Each value is converted implicitly to its property type, so a DBNull in a numeric
    ''' or date column makes the conversion throw.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = pyDataRow("Id")
        PersonID = pyDataRow("PersonID")
        Rate = pyDataRow("Rate")
        ValidFrom = pyDataRow("ValidFrom")
        ValidTo = pyDataRow("ValidTo")
    End Sub

    ''' <summary>
    ''' Returns every rate row for one person as a DataSet. Failures are logged but not rethrown, so
    ''' after an error the caller receives Nothing.
    ''' </summary>
    Public Function GetPerson_RateCard(ByVal piPersonId As Integer) As DataSet
        Dim lsSql As String
        Dim lsDs As DataSet
        Try

            lsSql = "Select Id, PersonID, Rate, ValidFrom, ValidTo " & _
                 "From Person_RateCard Where PersonID=" & piPersonId
            lsSql &= " Order by PersonID "

            lsDs = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            Return (lsDs)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Person_RateCard", "GetPerson_RateCard", ex.Message)
        Finally
            lsSql = Nothing
            lsDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes Rate, ValidFrom and ValidTo back to the row whose key equals Id. Id must therefore be
    ''' set first by Save, GetMyDetail or the property. PersonID is never changed here, and Rate
    ''' uses the invariant culture for the same reason as in Save.
    ''' </summary>
    Public Function Update()
        Dim lsSql As New System.Text.StringBuilder
        Try
            lsSql.Append(" Update Person_RateCard set  ") _
                 .Append(" Rate = ").Append(mdRate.ToString(System.Globalization.CultureInfo.InvariantCulture)).Append(",") _
                 .Append(" ValidFrom = ").Append(clsFunctions.GetQuote(mdtValidFrom, False)).Append(",") _
                 .Append(" ValidTo = ").Append(clsFunctions.GetQuote(mdtValidTo, False)).Append("") _
                 .Append(" Where  Id= ").Append(Id)
            clsDataAccessFunctions.UpdateData(lsSql.ToString, "TCDataSource", Nothing)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Person_RateCard", "Update", ex.Message)
            Throw ex
        Finally
            lsSql = Nothing
        End Try
    End Function

#End Region
End Class
