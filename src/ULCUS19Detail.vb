Imports RALNETEC.DataAccess

''' <summary>
''' Maps one NT_US19Detail row keyed by ULCOrderID. The caller supplies the key before Create, and
''' GetULCUS19ByID fills the fields that Update and Delete then use.
''' </summary>
Public Class ULCUS19Detail

    Private mlULCOrderID As Int64
#Region "Properties"

    ' Names of the properties should be same as names of the 
    ' fields in the db table
    Public Property ULCOrderID() As Int64
        Get
            Return mlULCOrderID
        End Get
        Set(ByVal Value As Int64)
            mlULCOrderID = Value
        End Set
    End Property

    Private miExemptions As Integer
    Public Property Exemptions() As Integer
        Get
            Return miExemptions
        End Get
        Set(ByVal Value As Integer)
            miExemptions = Value
        End Set
    End Property

    Private mdArea As Double
    Public Property Area() As Double
        Get
            Return mdArea
        End Get
        Set(ByVal Value As Double)
            mdArea = Value
        End Set
    End Property

#End Region

    Friend Function Create()
        Dim lsSQL As New System.Text.StringBuilder
        Try
            ' Area is converted to text with the current culture here, while Update uses invariant
            ' culture.
            lsSQL.Append("Insert Into NT_US19Detail ").Append("(ULCOrderID, Exemptions, ").Append("Area )  ").Append(" Values (").Append(mlULCOrderID & ", ").Append(miExemptions & ", ").Append(mdArea & ")")
            ' The return value of AddData is ignored. The key is the caller-set ULCOrderID, and
            ' that is what Create returns.
            clsDataAccessFunctions.AddData(lsSQL.ToString(), "NT_US19Detail", "TCDataSource", Nothing)
            Return Me.ULCOrderID
        Catch objExp As Exception
            Create = -1
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS19Detail", "Create", objExp.Message)
            Throw objExp
        Finally
            lsSQL = Nothing
        End Try
    End Function

    Public Function GetULCUS19ByID(ByVal plULCOrderID As Int64)

        Dim lsSQL As New System.Text.StringBuilder

        Dim lds As DataSet

        Try
            ' "1 = 1" lets each filter be appended as an "AND ..." clause without checking whether
            ' it is the first.
            lsSQL.Append(" Select ULCOrderID, Exemptions, ").Append(" Area  ").Append(" From NT_US19Detail where 1 = 1 ")
            lsSQL.Append(" AND ULCOrderID = ").Append(plULCOrderID)

            lds = clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "TCDataSource", Nothing)

            If lds.Tables(0).Rows.Count <> 0 Then
                Ini_NTULCUS19(lds.Tables(0).Rows(0))
            Else
                ' Only the key is reset to 0, and Exemptions and Area keep whatever values they
                ' held before.
                mlULCOrderID = 0
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "GetULCList", ex.Message)
            Throw ex

        Finally

            If Not lds Is Nothing Then
                ' Disposing is done only after Ini_NTULCUS19 has copied the row values into the
                ' fields.
                lds.Dispose()
            End If

            lds = Nothing
            lsSQL = Nothing

        End Try

    End Function


    ''' <summary>
    ''' A DBNull in any of the three columns makes the implicit conversion throw.
    ''' </summary>
    Friend Sub Ini_NTULCUS19(ByVal pyDataRow As DataRow)

        ULCOrderID = pyDataRow.Item("ULCOrderID")
        Exemptions = pyDataRow.Item("Exemptions")
        Area = pyDataRow.Item("Area")

    End Sub

    Public Function Update()
        Dim lsSQL As New System.Text.StringBuilder
        Try
            ' ULCOrderID is set to the same value it is matched on, so this method never changes
            ' the key. InvariantCulture writes 12.5 as "12.5" whatever the thread culture is.
            ' There is no transaction here, unlike TR_AppHead.Update.
            lsSQL.Append(" UPDate NT_US19Detail set  ").Append(" ULCOrderID = ").Append(ULCOrderID).Append(",").Append(" Exemptions = ").Append(Exemptions).Append(",").Append(" Area = ").Append(Area.ToString(System.Globalization.CultureInfo.InvariantCulture))
            lsSQL.Append(" where ULCOrderID = ").Append(ULCOrderID)

            clsDataAccessFunctions.UpdateData(lsSQL.ToString(), "TCDataSource", Nothing)
        Catch objExp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS19Detail", "Update", objExp.Message)
            Throw objExp
        Finally
            lsSQL = Nothing
        End Try
    End Function

    Public Function Delete()

        Dim lsSQL As New System.Text.StringBuilder

        Try
            ' Every row with the current ULCOrderID is removed. When ULCOrderID is 0 after a
            ' failed load, the rows with key 0 are removed.
            lsSQL.Append(" Delete From NT_US19Detail Where ULCOrderID = ").Append(Me.ULCOrderID)

            clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch objExp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS19Detail", "Delete", objExp.Message)
            Throw objExp
        Finally
            lsSQL = Nothing
        End Try

    End Function
End Class
