' Maps one row of NT_US19Detail, keyed by ULCOrderID, onto three properties and writes it back
' through clsDataAccessFunctions against the TCDataSource connection. To add a row, a caller sets
' the properties and calls Create. To change or remove one, it loads the properties with
' GetULCUS19ByID and then calls Update or Delete. All three write methods take the key from the
' current ULCOrderID, and each statement is built as literal SQL text from the field values. Write
' failures are logged and raised again, while load failures are only logged.
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.Data
Imports RALNETEC.DataAccess
Public Class ULCUS19DetailCALRERA

    Private mlULCOrderID As Long
    Private miExemptions As Integer
    Private mdArea As Double

    ''' <summary>
    ''' Inserts the current three values as one row. The result is the ULCOrderID already held, not
    ''' anything AddData returns, so the key must be set before the call.
    ''' </summary>
    Public Function Create()
        Dim lsSQL As New StringBuilder

        Try
            lsSQL.Append("Insert Into NT_US19Detail ")
            lsSQL.Append("(ULCOrderID, Exemptions, ")
            lsSQL.Append("Area )  ")
            lsSQL.Append(" Values (")
            lsSQL.Append(mlULCOrderID & ", ")
            lsSQL.Append(miExemptions & ", ")
            lsSQL.Append(mdArea & ")")

            clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_US19Detail", "TCDataSource", Nothing)

            Return Me.ULCOrderID
        Catch lex As Exception
            Create = -1
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS19Detail", "Create", lex.Message)
            ' After logging, the exception reaches the caller, so a failed insert shows up as an
            ' exception rather than as a return value.
            Throw lex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the row for plULCOrderID into this object, using only the first row returned. For 42
    ''' with a matching row, all three properties take that row's values. With no row, ULCOrderID
    ''' becomes 0 while Exemptions and Area keep whatever they held, so a zero ULCOrderID afterwards
    ''' marks a miss.
    ''' </summary>
    Public Function GetULCUS19ByID(ByVal plULCOrderID As Long)
        Dim lsSQL As New StringBuilder
        Dim lds As DataSet

        Try

            lsSQL.Append(" Select ULCOrderID, Exemptions, ")
            lsSQL.Append(" Area  ")
            lsSQL.Append(" From NT_US19Detail where 1 = 1 ")

            lsSQL.Append(" AND ULCOrderID = ").Append(plULCOrderID)
            lds = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)

            If lds.Tables(0).Rows.Count <> 0 Then
                Ini_NTULCUS19(lds.Tables(0).Rows(0))

            Else
                mlULCOrderID = 0
            End If

        Catch lEx As Exception
            ' Errors are logged under the labels NTULC and GetULCList and are not raised again, so
            ' the caller sees no exception and the object keeps its earlier state.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "GetULCList", lEx.Message)

        Finally
            ' lds is still Nothing when GetData threw, hence the check before disposing.
            If lds IsNot Nothing Then lds.Dispose()
            lds = Nothing
            lsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Copies the three columns into the properties. Each column must be present and non-null,
    ''' since converting DBNull to Long, Integer or Double throws.
    ''' </summary>
    Friend Sub Ini_NTULCUS19(ByVal pyDataRow As DataRow)

        ULCOrderID = pyDataRow("ULCOrderID")
        Exemptions = pyDataRow("Exemptions")
        Area = pyDataRow("Area")

    End Sub
    ''' <summary>
    ''' Rewrites Area and Exemptions for the row whose ULCOrderID matches the current one. The key
    ''' itself is never changed here, and with no matching row the statement affects nothing.
    ''' </summary>
    Public Function Update()
        Dim lsSQL As New StringBuilder

        Try
            lsSQL.Append(" UPDate NT_US19Detail set  ")
            lsSQL.Append(" Area = ").Append(Area).Append(",") _
                    .Append(" Exemptions = ").Append(Exemptions)
            lsSQL.Append(" where ULCOrderID = ").Append(ULCOrderID)
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)

        Catch lex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS19Detail", "Update", lex.Message)
            Throw lex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes every NT_US19Detail row that carries the current ULCOrderID.
    ''' </summary>
    Public Function Delete()
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Delete From NT_US19Detail Where ULCOrderID = ").Append(ULCOrderID)
            clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource", Nothing)

        Catch lex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS19Detail", "Delete", lex.Message)
            Throw lex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    Public Property ULCOrderID() As Long
        Get
            Return mlULCOrderID
        End Get
        Set(ByVal Value As Long)
            mlULCOrderID = Value
        End Set
    End Property
    Public Property Exemptions() As Integer
        Get
            Return miExemptions
        End Get
        Set(ByVal Value As Integer)
            miExemptions = Value
        End Set
    End Property
    Public Property Area() As Double
        Get
            Return mdArea
        End Get
        Set(ByVal Value As Double)
            mdArea = Value
        End Set
    End Property
End Class
