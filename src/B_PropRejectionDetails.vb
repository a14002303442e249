' Holds one rejection detail row for a parent entry and moves it to and from the
' B_PropRejectionDetails table through the RALNETEC.DataAccess helpers. Callers set the properties
' and call Save to insert a row, or call GetMayDetail to load one row by Id into the same
' properties through Ini_Process. GetRejectionByParentId returns a parent's rows as one table,
' optionally narrowed by comma-separated lists that ToNumberList reduces to integers.
' GetRejectionList splits the same rows into one table per category. Exceptions are logged through
' clsFunctions.ErrorLog and not rethrown.
Imports System.Data
Imports Microsoft.VisualBasic
Imports RALNETEC.DataAccess
Public Class B_PropRejectionDetails
#Region "Class member declarations"
    ''' <summary>
    ''' Row key, filled from the value AddData returns in Save or from the ID column in Ini_Process.
    ''' </summary>
    Private miId As Integer
    Private miParentId As Integer
    Private miReferanceId As Integer
    Private miReferanceType As Integer
    ''' <summary>
    ''' Written to and read from the Category column as the enum's number; GetRejectionList turns
    ''' that number back into the member name.
    ''' </summary>
    Private miCategory As clsEnums.enRejectionCategory
    Private msDescription As String
    Private msRemarks As String
    Private msDiscretionName As String
    Private msRequiredValue As String
    Private msProposedValue As String
#End Region

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Class Property"
    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal pIntValue As Integer)
            miId = pIntValue
        End Set
    End Property
    Public Property ParentId() As Integer
        Get
            Return miParentId
        End Get
        Set(ByVal pIntValue As Integer)
            miParentId = pIntValue
        End Set
    End Property
    Public Property ReferanceId() As Integer
        Get
            Return miReferanceId
        End Get
        Set(ByVal pIntValue As Integer)
            miReferanceId = pIntValue
        End Set
    End Property

    Public Property ReferanceType() As Integer
        Get
            Return miReferanceType
        End Get
        Set(ByVal pIntValue As Integer)
            miReferanceType = pIntValue
        End Set
    End Property
    Public Property Category() As clsEnums.enRejectionCategory
        Get
            Return miCategory
        End Get
        Set(ByVal piCategory As clsEnums.enRejectionCategory)
            miCategory = piCategory
        End Set
    End Property
    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal pStrValue As String)
            msDescription = pStrValue
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal pStrValue As String)
            msRemarks = pStrValue
        End Set
    End Property
    Public Property DiscretionName() As String
        Get
            Return msDiscretionName
        End Get
        Set(ByVal pStrValue As String)
            msDiscretionName = pStrValue
        End Set
    End Property
    Public Property RequiredValue() As String
        Get
            Return msRequiredValue
        End Get
        Set(ByVal pStrValue As String)
            msRequiredValue = pStrValue
        End Set
    End Property
    Public Property ProposedValue() As String
        Get
            Return msProposedValue
        End Get
        Set(ByVal pStrValue As String)
            msProposedValue = pStrValue
        End Set
    End Property
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Id is left out of the column list, and the value AddData returns is kept in miId. Numbers
    ''' are written into the SQL as they are, and text goes through clsFunctions.GetQuote. On an
    ''' exception RollBackTrans is called and the message is logged, and the function returns no
    ''' value in either case.
    ''' </summary>
    Public Function Save()
        Try
            Dim lsSQL As String
            Dim lblnResult As Boolean
            Try
                lsSQL = "Insert Into B_PropRejectionDetails (ParentId, ReferanceId, ReferanceType, Category, Description, Remarks, DiscretionName, RequiredValue,  ProposedValue) " & _
                    vbNewLine & "VALUES (" & _
                    miParentId & "," & _
                    miReferanceId & "," & _
                    miReferanceType & "," & _
                    miCategory & "," & _
                    clsFunctions.GetQuote(msDescription, False) & ", " & _
                    clsFunctions.GetQuote(msRemarks, False) & "," & _
                    clsFunctions.GetQuote(msDiscretionName, False) & "," & _
                    clsFunctions.GetQuote(msRequiredValue, False) & "," & _
                    clsFunctions.GetQuote(msProposedValue, False) & _
                    ")"
                miId = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsSQL.ToString, "B_PropRejectionDetails", "TCDataSource", Nothing)
                lblnResult = True
                RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lblnResult, "DataSource")
            Catch Excep As Exception
                lblnResult = True
                RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lblnResult, "DataSource")
                clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_PropRejectionDetails", "Save", Excep.Message)
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Blank or all-space filter strings add no condition. For example, piParentid 5 with
    ''' psCategory "1, 3" adds " AND Category IN (1,3)" after "ParentId =5". Rows come back ordered
    ''' by ReferanceId, then Category. On an exception the error is logged and Nothing is returned.
    ''' </summary>
    Public Function GetRejectionByParentId(ByVal piParentid As Integer, Optional ByVal psReferanceType As String = "", Optional ByVal psCategory As String = "") As DataTable
        Dim lstrSQL As New Text.StringBuilder
        Dim ldtTable As DataTable
        Try
            lstrSQL.Append(" Select Id, ParentId, ReferanceId, ReferanceType, Category, Description, Remarks, DiscretionName, ").Append( _
                           " RequiredValue, ProposedValue  ").Append( _
                           " From B_PropRejectionDetails ").Append( _
                           " Where  ParentId =").Append(piParentid)
            If Trim(psReferanceType) <> "" Then lstrSQL.Append(" AND ReferanceType In (").Append(ToNumberList(psReferanceType)).Append(")")
            If Trim(psCategory) <> "" Then lstrSQL.Append(" AND Category IN (").Append(ToNumberList(psCategory)).Append(")")
            lstrSQL.Append(" Order By ParentId, ReferanceId, Category Asc")
            ldtTable = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lstrSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return ldtTable
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_PropRejectionDetails", "GetRejectionByParentId", ex.Message)
        Finally
            If ldtTable IsNot Nothing Then ldtTable.Dispose()
            ldtTable = Nothing
            lstrSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Keeps only the items that parse as integers and writes each one back from its parsed value,
    ''' so " 07, x,2" becomes "7,2".
    ''' </summary>
    Private Shared Function ToNumberList(ByVal psList As String) As String
        Dim lcolItems As New List(Of String)
        Dim liValue As Integer
        For Each lsItem As String In psList.Split(","c)
            If Integer.TryParse(Trim(lsItem), liValue) Then lcolItems.Add(liValue.ToString())
        Next
        ' With no usable item the list is "NULL", so the query gets IN (NULL), which matches no
        ' row, rather than an empty IN ().
        If lcolItems.Count = 0 Then Return "NULL"
        Return String.Join(",", lcolItems)
    End Function

    ''' <summary>
    ''' Runs one query for the parent's distinct categories and then one query per category. Each
    ''' category becomes a table named after its enum member, with tables in ascending category
    ''' order and rows ordered by ReferanceType. A parent with no rows gives an empty DataSet, and
    ''' an exception gives Nothing after logging.
    ''' </summary>
    Public Function GetRejectionList(ByVal piParentid As Integer) As DataSet
        Dim lstrSQL As String
        Dim ldsCategory As New DataSet
        Dim ldsTemp As New DataSet
        Dim ldtCategory As New DataTable
        Dim ldtTemp As New DataTable
        Dim ldtDistinct As New DataTable
        Dim lintCounter As Integer, lintCategory As Integer
        Dim lsCategory As String

        Try
            lstrSQL = "Select Distinct Category " & _
                      "From B_PropRejectionDetails " & _
                      "Where  ParentId = " & piParentid & " Order By Category ASC"
            ldsCategory = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lstrSQL, "", Nothing, "TCDataSource", Nothing)
            For lintCounter = 1 To ldsCategory.Tables(0).Rows.Count
                ldtTemp = New DataTable
                lintCategory = ldsCategory.Tables(0).Rows(lintCounter - 1).Item("Category")

                ' The table name lets callers find a category's rows by member name instead of by
                ' number.
                lsCategory = System.Enum.GetName(GetType(clsEnums.enRejectionCategory), CInt(Val(Trim(lintCategory))))

                lstrSQL = " Select Id, ParentId, ReferanceId, ReferanceType, Category, Description, Remarks, DiscretionName, " & _
                    " RequiredValue, ProposedValue  " & _
                    " From B_PropRejectionDetails " & _
                    " Where  ParentId = " & piParentid & " And Category=" & lintCategory & " Order By Category, ReferanceType Asc "

                ' Copy is needed because a DataTable can belong to only one DataSet, and the table
                ' GetData returns already belongs to its own, so adding it directly would throw.
                ldtTemp = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lstrSQL, "", Nothing, "TCDataSource", Nothing).Tables(0).Copy
                ldtTemp.TableName = lsCategory
                ldsTemp.Tables.Add(ldtTemp)
                ldtTemp = Nothing
            Next
            Return ldsTemp
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_PropRejectionDetails", "GetRejectionList", ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' When no row has this Id, the properties keep whatever values they held before the call.
    ''' </summary>
    Public Function GetMayDetail(ByVal piID As Long)
        Dim lstrSQL As String
        Dim ldtTable As DataTable

        Try
            lstrSQL = "SELECT Id, ParentId, ReferanceId, ReferanceType, Category, Description, Remarks, DiscretionName, " & _
                    "RequiredValue, ProposedValue " & _
                    "From B_PropRejectionDetails Where Id= " & piID
            ldtTable = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lstrSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If ldtTable.Rows.Count > 0 Then
                Call Ini_Process(ldtTable.Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_PropRejection", "GetMayDetail", ex.Message)
        Finally
            lstrSQL = Nothing
            ldtTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The row must carry all the columns named here, as every SELECT in this class does. A DBNull
    ''' in any of them makes its assignment throw.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = pyDataRow.Item("ID")
        ParentId = pyDataRow.Item("ParentId")
        ReferanceId = pyDataRow.Item("ReferanceId")
        ReferanceType = pyDataRow.Item("ReferanceType")
        Category = pyDataRow.Item("Category")
        Description = pyDataRow.Item("Description")
        Remarks = pyDataRow.Item("Remarks")
        DiscretionName = pyDataRow.Item("DiscretionName")
        RequiredValue = pyDataRow.Item("RequiredValue")
        ProposedValue = pyDataRow.Item("ProposedValue")
    End Sub
#End Region
End Class
