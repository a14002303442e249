Imports System.Text
Imports System.Collections

''' <summary>
''' A detail row of a section 84 head (ULCUS84HeadCALRERA) in NT_ULCUS84Details, keyed by ULCUS84ID.
''' Delete removes every detail of that head.
''' </summary>
Public Class ULCUS84DetailsCALRERA

#Region " Class Member Declarations "
    ''' <summary>
    ''' Backing fields for the two properties. Both are 0 until set, and every method builds its SQL
    ''' from whatever values they hold when it is called.
    ''' </summary>
    Private mlULCUS84DetailID, mlULCUS84ID As Long
#End Region

#Region " Class Property Declarations "
    Public Property ULCUS84DetailID() As Long
        Get
            ULCUS84DetailID = mlULCUS84DetailID
        End Get
        Set(ByVal Value As Long)
            mlULCUS84DetailID = Value
        End Set
    End Property

    Public Property ULCUS84ID() As Long
        Get
            ULCUS84ID = mlULCUS84ID
        End Get
        Set(ByVal Value As Long)
            mlULCUS84ID = Value
        End Set
    End Property
#End Region

#Region " Methods "
    Public Function Create()
        Try
            ' ULCUS84ID must be set first, because it is the only column inserted. The value
            ' AddData returns is stored as ULCUS84DetailID, so this object then refers to the new
            ' row.
            ULCUS84DetailID = AddData("Insert Into NT_ULCUS84Details (ULCUS84ID) Values (" & ULCUS84ID & ")", "NT_ULCUS84Details", "TCDataSource", Nothing)
            Return ULCUS84DetailID
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84DetailsCALRERA", "Create", ex.Message)
            ' Create, Update and Delete each log the error and then pass it on to the caller.
            Throw ex
        End Try
    End Function

    Public Function Update()
        Try
            ' Both properties must be set. The row is found by ULCUS84DetailID and only its
            ' ULCUS84ID is changed; for example, detail 7 with ULCUS84ID 3 moves that detail under
            ' head 3.
            UpdateData("Update NT_ULCUS84Details Set ULCUS84ID = " & ULCUS84ID & " Where ULCUS84DetailID = " & ULCUS84DetailID, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84DetailsCALRERA", "Update", ex.Message)
            Throw ex
        End Try
    End Function

    Public Function Delete()
        Try
            ' Only ULCUS84ID is read here, so ULCUS84DetailID plays no part.
            DeleteData("Delete From NT_ULCUS84Details Where ULCUS84ID = " & ULCUS84ID, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84DetailsCALRERA", "Delete", ex.Message)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The details of a head as an ArrayList of ULCUS84DetailsCALRERA, or as the DataSet when
    ''' pbAsDataSet is True. -1 for plULCUS84DetailID returns every detail.
    ''' </summary>
    Public Function getUS84Details(ByVal plULCUS84ID As Long, Optional ByVal plULCUS84DetailID As Long = -1, Optional ByVal pbAsDataSet As Boolean = False)
        Dim lobjStr As New StringBuilder
        Dim lobjList As New ArrayList
        Try
            lobjStr.Append("Select ULCUS84DetailID, ULCUS84ID From NT_ULCUS84Details Where ULCUS84ID = ").Append(plULCUS84ID)
            If plULCUS84DetailID <> -1 Then lobjStr.Append(" AND ULCUS84DetailID = ").Append(plULCUS84DetailID)
            ' The query always filters by head, and by detail too when plULCUS84DetailID is not
            ' -1. For example, 5 and 9 give "... Where ULCUS84ID = 5 AND ULCUS84DetailID = 9".
            Dim lobjDataSet As DataSet = GetData(lobjStr.ToString, , , "TCDataSource")
            If pbAsDataSet Then Return lobjDataSet
            For Each lyRow As DataRow In lobjDataSet.Tables(0).Rows
                lobjList.Add(New ULCUS84DetailsCALRERA With {.ULCUS84DetailID = lyRow("ULCUS84DetailID"), .ULCUS84ID = lyRow("ULCUS84ID")})
            Next
        Catch ex As Exception
            ' Errors are logged but not rethrown. The list built so far, empty or partial, is
            ' returned, and it is an ArrayList even when pbAsDataSet is True.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS84DetailsCALRERA", "getUS84Details", ex.Message)
        End Try
        Return lobjList
    End Function
#End Region

End Class
