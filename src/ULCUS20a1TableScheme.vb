' Represents one NT_ULCUS20a1TableScheme row, a child of a ULCUS20a1 header identified by
' ULCUS20a1ID, whose ValueID refers to an entry in NT_US20TableScheme_Master. Create writes rows
' one at a time, but Delete removes them per header; ULCUS20a1 pairs the two to replace a header's
' children. getUS20aTableSchemeDetails reads a header's children either as objects or as a raw
' DataSet. GetTableSchemMaster lists the master entries. All SQL runs on TCDataSource through
' clsDataAccessFunctions, and failures are logged and raised again.
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.Data
Imports RALNETEC.DataAccess
Public Class ULCUS20a1TableScheme
    Private mlULCUS20a1ID As Long = 0
    Private mlValueID As Long = 0
    Private mdNoofTenemets As Double = 0
    Private mdNoofTenemetsToSold As Double = 0

    Public Property ULCUS20a1ID() As Long
        Get
            Return mlULCUS20a1ID
        End Get
        Set(ByVal Value As Long)
            mlULCUS20a1ID = Value
        End Set
    End Property
    Public Property ValueID() As Long
        Get
            Return mlValueID
        End Get
        Set(ByVal Value As Long)
            mlValueID = Value
        End Set
    End Property
    Public Property NoofTenemets() As Double
        Get
            Return mdNoofTenemets
        End Get
        Set(ByVal Value As Double)
            mdNoofTenemets = Value
        End Set
    End Property
    Public Property NoofTenemetsToSold() As Double
        Get
            Return mdNoofTenemetsToSold
        End Get
        Set(ByVal Value As Double)
            mdNoofTenemetsToSold = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts this row and returns its ULCUS20a1ID, which is the parent's identifier and not one
    ''' for this row. The parent identifier must be set before the call.
    ''' </summary>
    Public Function Create()

        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Insert Into NT_ULCUS20a1TableScheme ")
            lsSQL.Append("(ULCUS20a1ID, ValueID, NoofTenemets, NoofTenemetsToSold )")
            lsSQL.Append(" Values (")
            lsSQL.Append(ULCUS20a1ID).Append(",") _
                .Append(ValueID).Append(",") _
                .Append(NoofTenemets).Append(",") _
                .Append(NoofTenemetsToSold) _
                .Append(")")

            clsDataAccessFunctions.AddData(lsSQL.ToString(), "NT_ULCUS20a1TableScheme", "TCDataSource", Nothing)

            Return Me.ULCUS20a1ID
        Catch lex As Exception
            Create = -1
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS20a1TableScheme", "Create", lex.Message)
            Throw lex
        Finally
            lsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Deletes every child of the header in ULCUS20a1ID, not only this row, whatever ValueID holds.
    ''' </summary>
    Public Function Delete()
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Delete From NT_ULCUS20a1TableScheme Where ULCUS20a1ID = ")
            lsSQL.Append(ULCUS20a1ID)
            clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource", Nothing)

        Catch lex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS20a1TableScheme", "Delete", lex.Message)
            Throw lex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' With ReturnDs True the raw DataSet is returned, including TSDesc. Otherwise an ArrayList of
    ''' ULCUS20a1TableScheme comes back, empty when nothing matches. If the query fails, the error
    ''' is logged and raised again.
    ''' </summary>
    Public Function getUS20aTableSchemeDetails(ByVal plULCUS20a1ID As Long, Optional ByVal ReturnDs As Boolean = False)

        Dim lsSQL As New StringBuilder
        Dim lds As New DataSet
        Dim lNewULCUS20a1TableScheme As New ULCUS20a1TableScheme
        Dim larrULCUS20a1TableScheme As New ArrayList
        Dim li As Integer
        Try
            lsSQL.Append(" select ULCUS20a1ID,ValueID,NoofTenemets,NoofTenemetsToSold,") _
                  .Append("  NT_US20TableScheme_Master.Description as TSDesc from NT_ULCUS20a1TableScheme ") _
                  .Append(" Inner join NT_US20TableScheme_Master on NT_ULCUS20a1TableScheme.valueID =  NT_US20TableScheme_Master.id ") _
                  .Append(" where ULCUS20a1ID = ").Append(plULCUS20a1ID)

            ' The inner join drops any child whose ValueID has no master row, so such rows are
            ' neither returned nor reloaded into a parent's list.
            lds = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            If ReturnDs = True Then
                Return lds
            ElseIf (lds.Tables(0).Rows.Count <> 0) Then
                For li = 0 To lds.Tables(0).Rows.Count - 1
                    ' A fresh instance per row keeps the list entries distinct; reusing one object
                    ' would leave every entry pointing at the last row's values.
                    lNewULCUS20a1TableScheme = New ULCUS20a1TableScheme
                    Ini_NTULCUS20aTableScheme(lds.Tables(0).Rows(li), lNewULCUS20a1TableScheme)

                    larrULCUS20a1TableScheme.Add(lNewULCUS20a1TableScheme)
                Next li
            End If

            getUS20aTableSchemeDetails = larrULCUS20a1TableScheme
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS20a1TableScheme", "getUS20aTableSchemeDetails", ex.Message)
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Fills the object passed in, not this one. The parameter carries a reference, so the caller's
    ''' instance is the one changed. All four columns must be non-null.
    ''' </summary>
    Friend Sub Ini_NTULCUS20aTableScheme(ByVal pyDataRow As DataRow, ByVal ayULCUS84Details As ULCUS20a1TableScheme)
        With ayULCUS84Details
            .ULCUS20a1ID = pyDataRow("ULCUS20a1ID")
            .ValueID = pyDataRow("ValueID")
            .NoofTenemets = pyDataRow("NoofTenemets")
            .NoofTenemetsToSold = pyDataRow("NoofTenemetsToSold")
        End With
    End Sub
    ''' <summary>
    ''' A plID of 0 means no ID filter, and a psType of ALL, compared case-insensitively, means no
    ''' type filter. GetTableSchemMaster(0, "x") yields WHERE 1=1 AND Type = 'x', ordered by ID
    ''' ascending. GetTableSchemMaster(3) yields AND ID = 3 across every type. Single quotes in
    ''' psType are doubled before it enters the text.
    ''' </summary>
    Public Function GetTableSchemMaster(Optional ByVal plID As Long = 0, Optional ByVal psType As String = "ALL") As DataSet
        Dim lsSQL As String
        Try
            lsSQL = ""
            ' Columns are aliased TSID, TSDESC and TSTYPE, so readers of the returned DataSet must
            ' use those names.
            lsSQL = "SELECT   ID as TSID ,   Description As TSDESC, Type   As TSTYPE"
            lsSQL = lsSQL & " FROM NT_US20TableScheme_Master  WHERE  1=1 "

            If plID <> 0 Then lsSQL = lsSQL & " AND ID = " & plID
            If UCase(psType) <> "ALL" Then lsSQL = lsSQL & " AND Type  = '" & Replace(psType, "'", "''") & "' "
            lsSQL = lsSQL & " order by  ID  ASC "
            Return clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ULCUS20a1TableScheme", "GetTableSchemMaster", ex.Message)
            Throw
        Finally
        End Try
    End Function
End Class
