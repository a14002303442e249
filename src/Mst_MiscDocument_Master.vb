' Maps rows of the miscellaneous-document master table, with the instance's properties mirroring
' one row. Save inserts the properties, Update rewrites the row whose Id is held, and
' GetDetailById fills the properties from a row through Ini_Process. GetDocumentList instead
' returns a filtered, sorted DataSet; before building SQL it checks each text filter through
' ToIntegerList and the sort text against a pattern. Update needs Id set first, either by Save,
' which stores the key AddData returns, or by GetDetailById. Each public data method logs
' exceptions instead of passing them on, so a failure shows up as Nothing or as unchanged
' properties.
Option Explicit On

Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess

Public Class Mst_MiscDocument_Master

    ''' <summary>
    ''' GetDocumentList always filters on category, so passing All (-1) there matches only rows
    ''' stored with CategoryId -1, not every category.
    ''' </summary>
    Public Enum enDocumentCategoty
        All = -1
        Single_Owner = 1
        Single_Owner_Proprietary_Firm = 2
        Partnership_Firm = 3
        Private_Limited_Firm = 4
        Public_Limited_Firm = 5
        Government_Semi_Government_Firms = 6
        Trust = 7
        Joint_Venture_JV = 8
        TDR_Transfer = 20 '[pc]MMS - MTM Documets 
    End Enum

    ''' <summary>
    ''' All (-1), passed as the text "-1", makes GetDocumentList skip its document-type filter;
    ''' Mandatory and Optionals are the DocumentType numbers that get stored.
    ''' </summary>
    Public Enum enDocumentType
        All = -1
        Mandatory = 1
        Optionals = 2
    End Enum
    ' Primary key
    ''''''''''''''''''''''''''''''''
    '''''''''''primary key''''''''''
    ''''''''''''''''''''''''''''''''

    Private miId As Integer
    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    ' Private member variables for columns

    Private msDocumentName As String

    Public Property DocumentName() As String
        Get
            Return msDocumentName
        End Get
        Set(ByVal Value As String)
            msDocumentName = Value
        End Set
    End Property

    Private msDocDescription As String

    Public Property DocDescription() As String
        Get
            Return msDocDescription
        End Get
        Set(ByVal value As String)
            msDocDescription = value
        End Set
    End Property

    Private miCategoryId As Integer

    Public Property CategoryId() As Integer
        Get
            Return miCategoryId
        End Get
        Set(ByVal value As Integer)
            miCategoryId = value
        End Set
    End Property


    ''' <summary>
    ''' Holds the type number as text while the property exposes an Integer: the setter turns 2 into
    ''' "2" and the getter converts it back to 2.
    ''' </summary>
    Private miDocumentType As String

    Public Property DocumentType() As Integer
        Get
            Return CType(miDocumentType, Integer)
        End Get
        Set(ByVal value As Integer)
            miDocumentType = CType(value, String)
        End Set
    End Property

    Private miSortId As Integer

    Public Property SortId() As Integer
        Get
            Return miSortId
        End Get
        Set(ByVal value As Integer)
            miSortId = value
        End Set
    End Property

    Private miStatus As Short

    Public Property Status() As Short
        Get
            Return miStatus
        End Get
        Set(ByVal value As Short)
            miStatus = value
        End Set
    End Property
    ''' <summary>
    ''' Classification codes written by Save and Update; GetDocumentList can use them as exact-match
    ''' filters, where -1 means no filter.
    ''' </summary>
    Private mipcClass As Integer
    Private mipcType As Integer
    Private mipcSubType As Integer

    Public Property pcClass() As Integer
        Get
            Return mipcClass
        End Get
        Set(ByVal Value As Integer)
            mipcClass = Value
        End Set
    End Property

    Public Property pcType() As Integer
        Get
            Return mipcType
        End Get
        Set(ByVal Value As Integer)
            mipcType = Value
        End Set
    End Property
    Public Property pcSubType() As Integer
        Get
            Return mipcSubType
        End Get
        Set(ByVal Value As Integer)
            mipcSubType = Value
        End Set
    End Property

#Region " Data Functions "

    ''' <summary>
    ''' Inserts the current property values as a new row: text columns go through
    ''' clsFunctions.GetQuote, while numbers are concatenated directly. It returns Nothing on every
    ''' path.
    ''' </summary>
    Public Function Save()
        Dim lsSql As String
        Try
            '[pc_170317_PropertyClassification]19/05/2017-Starts 
            lsSql = "INSERT INTO Mst_MiscDocument_Master(" & _
                    "DocumentName, " & _
                    "DocDescription, " & _
                    "CategoryId, " & _
                    "DocumentType, " & _
                    "SortId, " & _
                    "Status,pcClass,pcType,pcSubType "
            '[pc_170317_PropertyClassification]19/05/2017-Ends 
            lsSql = lsSql & ")" & vbCrLf & _
                    "VALUES (" & _
                    clsFunctions.GetQuote(msDocumentName, False) & "," & _
                    clsFunctions.GetQuote(DocDescription, False) & "," & _
                    miCategoryId & "," & _
                    DocumentType & "," & _
                    miSortId & "," & _
                    miStatus & "," & _
                    mipcClass & "," & mipcType & "," & mipcSubType & ")"
            ' The value AddData returns, converted to Integer, becomes Id, so a later Update
            ' targets the inserted row.
            miId = CType(clsDataAccessFunctions.AddData(lsSql, "Mst_MiscDocument_Master", "TCDataSource", Nothing), Integer)
            Return Nothing
        Catch oExp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Mst_MiscDocument_Master", "Save", oExp.Message)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Rewrites every column of the row matching Id, so properties left unset overwrite the stored
    ''' values with empty text or zero.
    ''' </summary>
    Public Function Update()
        Dim lsSql As String
        Dim lbStartedTrans As Boolean
        Try

            lbStartedTrans = clsDataAccessFunctions.BeginTrans("DataSource")

            lsSql = "UPDATE Mst_MiscDocument_Master SET "
            lsSql = lsSql & _
                    " DocumentName =" & "'" & Replace(msDocumentName, "'", "''") & "'," & vbCrLf & _
                    " DocDescription =" & "'" & Replace(msDocDescription, "'", "''") & "'," & vbCrLf & _
                    " CategoryId = " & miCategoryId & "," & vbCrLf & _
                    " DocumentType = " & DocumentType & "," & vbCrLf & _
                    " SortId = " & miSortId & "," & vbCrLf & _
                    " pcClass = " & mipcClass & "," & vbCrLf & _
                    " pcType = " & mipcType & "," & vbCrLf & _
                    " pcSubType = " & mipcSubType & "," & vbCrLf & _
                    " Status = " & miStatus

            lsSql = lsSql & " WHERE ID = " & miId

            clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)

            ' Reached only after UpdateData returns; any exception skips the commit, and the Catch
            ' rolls back instead.
            clsDataAccessFunctions.CommitTrans(True, "DataSource")


        Catch oExp As Exception

            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "Mst_MiscDocument_Master", "Update", oExp.Message)

        Finally
            lsSql = Nothing

        End Try

    End Function

#Region "GetProcessList"
    ''' <summary>
    ''' Builds a SELECT whose category filter always applies and whose other filters apply only when
    ''' they are not -1. Text filters accept comma-separated numbers: for example, msStatus "1, 2"
    ''' becomes Status IN (1,2). Orderby adds ASC or DESC after the whole SortOrder text, so it
    ''' affects only the last column.
    ''' </summary>
    Public Function GetDocumentList(ByVal msCategoryId As String, Optional ByVal msDOcumentType As String = "-1", Optional ByVal msStatus As String = "-1", Optional ByVal SortOrder As String = " SortID ", Optional ByVal Orderby As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending, Optional ByVal pipcClass As Integer = -1, Optional ByVal pipcType As Integer = -1, Optional ByVal pipcSubType As Integer = -1) As DataSet

        Dim lsSQL As String
        Dim lsds As DataSet

        Try

            lsSQL = "Select Id, " & _
                    "DocumentName, " & _
                    "DocDescription, " & _
                    "CategoryId, " & _
                    "DocumentType, " & _
                    "SortId, " & _
                    "Status,pcClass,pcType,pcSubType    From Mst_MiscDocument_Master where "

            ' ToIntegerList rebuilds the list from parsed numbers, so any non-numeric entry throws
            ' here and the query is never sent.
            lsSQL = lsSQL & " CategoryId IN (" & ToIntegerList(msCategoryId) & ")"

            ' Compared after trimming, so " -1 " also turns the filter off; "-1,2" does not, and
            ' it filters on both values.
            If Trim(msDOcumentType) <> "-1" Then
                lsSQL = lsSQL & " AND   DocumentType IN (" & ToIntegerList(msDOcumentType) & ")"
            End If
            If Trim(msStatus) <> "-1" Then
                lsSQL = lsSQL & " AND   Status IN (" & ToIntegerList(msStatus) & ")"
            End If
            If pipcClass <> -1 Then
                lsSQL = lsSQL & " AND pcClass=" & pipcClass
            End If
            If pipcType <> -1 Then
                lsSQL = lsSQL & " AND pcType=" & pipcType
            End If
            If pipcSubType <> -1 Then
                lsSQL = lsSQL & " AND pcSubType=" & pipcSubType
            End If
            ' Accepts comma-separated column names, each optionally followed by ASC or DESC.
            ' "SortId" and "CategoryId, SortId DESC" pass; text with quotes, parentheses or other
            ' words fails.
            If SortOrder Is Nothing OrElse Not Regex.IsMatch(SortOrder, "^\s*[\w\.\[\]]+(\s+(ASC|DESC))?\s*(,\s*[\w\.\[\]]+(\s+(ASC|DESC))?\s*)*$", RegexOptions.IgnoreCase) Then
                ' Thrown inside the Try, so the Catch below logs it and the caller receives
                ' Nothing instead of the exception.
                Throw New ArgumentException("Invalid sort order.", "SortOrder")
            End If
            lsSQL = lsSQL & " order by " & SortOrder
            ' With the defaults, the clause ends "order by  SortID  ASC"; None leaves only the
            ' directions written inside SortOrder.
            Select Case Orderby
                Case System.Windows.Forms.SortOrder.Ascending
                    lsSQL = lsSQL & " ASC "
                Case System.Windows.Forms.SortOrder.Descending
                    lsSQL = lsSQL & " DESC "
                Case System.Windows.Forms.SortOrder.None
                    'do nothing
            End Select
            lsds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lsds

        Catch oExp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Mst_MiscDocument_Master", "GetPropertyList", oExp.Message)
        Finally
            lsSQL = Nothing
            ' Clearing lsds here does not change the DataSet already handed back by Return.
            lsds = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Splits on commas, trims and parses each part as Long, then joins them again: " 3, 04 ,5"
    ''' gives "3,4,5". An empty part or a non-number throws FormatException, and a Nothing list
    ''' fails at Split.
    ''' </summary>
    Private Function ToIntegerList(ByVal psList As String) As String
        Dim lsParts() As String = psList.Split(","c)
        Dim i As Integer
        For i = 0 To lsParts.Length - 1
            lsParts(i) = Long.Parse(Trim(lsParts(i))).ToString()
        Next
        Return String.Join(",", lsParts)
    End Function

#End Region

#Region "public function GetDetailById(ByVal piId as Long)"
    ''' <summary>
    ''' Loads the row with this ID into the properties through Ini_Process; when no row matches, the
    ''' properties keep their previous values. The return value is Nothing, and the result is the
    ''' filled instance.
    ''' </summary>
    Public Function GetDetailById(ByVal piID As Long)
        Dim lsSQL As String
        Dim lsdt As DataTable
        Try
            lsSQL = "Select Id, " & _
                    "DocumentName, " & _
                    "DocDescription, " & _
                    "CategoryId, " & _
                    "DocumentType, " & _
                    "SortId, " & _
                    "Status,pcClass,pcType,pcSubType From Mst_MiscDocument_Master where 1 = 1  "
            lsSQL = lsSQL & " AND   ID = " & piID
            ' If GetData yields Nothing, reading Tables(0) throws here and the Catch logs it.
            lsdt = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If lsdt.Rows.Count > 0 Then
                Ini_Process(lsdt.Rows(0))
            End If
        Catch oExp As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "Mst_MiscDocument_Master", "GetDetailById", oExp.Message)
        Finally
            lsSQL = Nothing
            lsdt = Nothing
        End Try

    End Function
#End Region

    ' new function added to Load all Object Property from Database Table 
#Region "Ini_Process"

    ''' <summary>
    ''' Copies one row into the properties in column order. A DBNull in any column makes its CType
    ''' throw, and the columns before it stay assigned. DocumentType goes through its property, so
    ''' the number is stored again as text.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = CType(pyDataRow.Item("ID"), Integer)
        DocumentName = CType(pyDataRow.Item("DocumentName"), String)
        DocDescription = CType(pyDataRow.Item("DocDescription"), String)
        CategoryId = CType(pyDataRow.Item("CategoryId"), Integer)
        DocumentType = CType(pyDataRow.Item("DocumentType"), Integer)
        SortId = CType(pyDataRow.Item("SortId"), Integer)
        Status = CType(pyDataRow.Item("Status"), Short)
        pcClass = CType(pyDataRow.Item("pcClass"), Integer)
        pcType = CType(pyDataRow.Item("pcType"), Integer)
        pcSubType = CType(pyDataRow.Item("pcSubType"), Integer)

    End Sub

#End Region

#End Region

End Class
